' Copies the top-level .txt files from one chosen folder into another, shortening the lines of two
' particular files along the way. The two folder buttons fill the source and destination text
' boxes, and the convert button reads those boxes and walks the source files. "大会設定.txt" and
' "記録.txt" go through EditCopyFile, which reads Shift-JIS lines and writes each one cut down to
' its first 79 or 49 comma-separated items through TrimRecord. Every other file is copied as is,
' overwriting any file of the same name.
Imports System.IO
Imports System.Text

Public Class frmMain

#Region "フォームロード"
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With lblVersion
            .Text = .Text & " " & System.Diagnostics.FileVersionInfo.GetVersionInfo(
            System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart & "." _
                & System.Diagnostics.FileVersionInfo.GetVersionInfo(
            System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart _
            & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(
            System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart
        End With
    End Sub
#End Region

#Region "終了ボタン押下処理"
    Private Sub cmdEnd_Click(sender As Object, e As EventArgs) Handles cmdEnd.Click
        Me.Close()
    End Sub
#End Region

#Region "変換元データフォルダ指定ボタン押下処理"
    Private Sub cmdFromFolder_Click(sender As Object, e As EventArgs) Handles cmdFromFolder.Click

        Dim FLBD As New FolderBrowserDialog

        FLBD.Description = "Ver.6.1のテキストファイルフォルダを指定してください。"
        FLBD.RootFolder = Environment.SpecialFolder.Desktop
        FLBD.ShowNewFolderButton = False

        If FLBD.ShowDialog(Me) = DialogResult.OK Then
            txt61Path.Text = FLBD.SelectedPath
        End If

    End Sub
#End Region

#Region "出力先データフォルダ指定ボタン押下処理"
    Private Sub cmdToFolder_Click(sender As Object, e As EventArgs) Handles cmdToFolder.Click

        Dim FLBD As New FolderBrowserDialog

        FLBD.Description = "Ver.6.0のテキストファイル出力先フォルダを指定してください。"
        FLBD.RootFolder = Environment.SpecialFolder.Desktop
        FLBD.ShowNewFolderButton = True

        If FLBD.ShowDialog(Me) = DialogResult.OK Then
            txt60Path.Text = FLBD.SelectedPath
        End If

    End Sub
#End Region

#Region "変換実行"
    Private Sub Btn61to60_Click(sender As Object, e As EventArgs) Handles Btn61to60.Click

        Const PartsEXT = "*.txt"

        Dim sPath61 As String
        Dim sPath60 As String

        sPath61 = txt61Path.Text.Trim
        sPath60 = txt60Path.Text.Trim

        ''パス設定チェック
        If sPath61 = "" Then
            MsgBox("Ver.6.1データフォルダを指定してください。", MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End If

        If sPath60 = "" Then
            MsgBox("変換後データ出力先フォルダを指定してください。", MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End If

        Try

            Me.Cursor = Cursors.WaitCursor

            '' 変換元フォルダのテキストファイルをすべてコピーする
            Dim sRetPathDir As String()

            Dim sfromname As String
            Dim srcfilepath As String '複製する必要のあるテキストファイル

            ' The source path is trimmed here, matching sPath61.
            sRetPathDir = Directory.GetFiles(Trim(txt61Path.Text), PartsEXT, SearchOption.TopDirectoryOnly)
            For Each srcfilepath In sRetPathDir

                sfromname = IO.Path.GetFileName(srcfilepath)

                'ファイル名で分岐
                Select Case sfromname
                    Case "大会設定.txt"
                        EditCopyFile(srcfilepath, sPath60, 79)
                    Case "記録.txt"
                        EditCopyFile(srcfilepath, sPath60, 49)
                    ' The "*.txt" search pattern can also match longer extensions such as ".txtx",
                    ' so the extension is checked again before the plain copy.
                    Case Else
                        If IO.Path.GetExtension(srcfilepath) = ".txt" Then
                            File.Copy(srcfilepath, sPath60 & "\" & sfromname, True) 'ファイルの上書き
                        End If
                End Select

            Next srcfilepath

            Me.Cursor = Cursors.Default
            MessageBox.Show("データ変換が完了しました。", "データ変換")

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "エラー")
        End Try

    End Sub

#Region "ファイルのコピーと編集処理の呼び出し"
    ''' <summary>
    ''' Errors are reported inside this method and not rethrown, so the caller goes on to the next
    ''' file and still shows the completion message.
    ''' </summary>
    Private Sub EditCopyFile(sFromFile As String, sToPath As String, iItemCnt As Integer)

        Dim fsr As IO.FileStream = Nothing
        Dim srRecord As IO.StreamReader = Nothing
        Dim sRecord As String
        Dim sWriteRecord As String
        Dim sWriteFile As String
        Dim WriteNum As Integer

        Try
            '変換元DBファイルオープン
            fsr = New IO.FileStream(sFromFile, IO.FileMode.Open, IO.FileAccess.Read)
            srRecord = New StreamReader(fsr, Encoding.GetEncoding("Shift-JIS"))

            'ヘッダー行読込み
            sRecord = srRecord.ReadLine

            'ファイルの形式チェック
            If NseLibv9.GetArgc(sRecord, ",") < iItemCnt Then
                MessageBox.Show("ファイルの形式が正しくありません。", "ファイル形式エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            '書き込み先ファイル
            sWriteFile = sToPath & "\" & Path.GetFileName(sFromFile)

            '既存ファイルの削除
            File.Delete(sWriteFile)

            '新規DBファイル作成
            WriteNum = FreeFile()                   '変換先(Out)ファイル用ファイル番号取得

            'ファイルオープン
            'Output Mode(更新用).
            FileOpen(WriteNum, sWriteFile, OpenMode.Output)

            ' The header line is the first record written. An empty line compares equal to
            ' vbNullString, so it ends the loop just like end of file, and the lines after it are
            ' not written.
            While Not sRecord = vbNullString

                'Windowsにメッセージ処理の機会を与えます
                Application.DoEvents()

                '不要な項目をスキップする
                sWriteRecord = TrimRecord(sRecord, iItemCnt)

                'レコード書き出し
                PrintLine(WriteNum, sWriteRecord)
                sRecord = srRecord.ReadLine()
            End While

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ファイル変換エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If WriteNum <> 0 Then
                FileClose(WriteNum)
            End If
            If srRecord IsNot Nothing Then srRecord.Close()
            If fsr IsNot Nothing Then fsr.Close()
        End Try

    End Sub
#End Region

#Region "DBデータ生成処理"
    ''' <summary>
    ''' Joins items 1 to iItemCnt taken from NseLibv9.GetArgv with commas. For example, "a,b,c,d"
    ''' with iItemCnt 3 gives "a,b,c". An iItemCnt of 0 or less returns "".
    ''' </summary>
    Private Function TrimRecord(sRecord As String, iItemCnt As Integer) As String

        Dim i As Integer
        Dim sData As String

        Dim sNewRecord As String = ""

        For i = 1 To iItemCnt
            sData = NseLibv9.GetArgv(sRecord, i, ",")
            If i = 1 Then
                sNewRecord = sData
            Else
                sNewRecord = sNewRecord & "," & sData
            End If
        Next

        Return sNewRecord

    End Function

#End Region

#End Region

End Class
