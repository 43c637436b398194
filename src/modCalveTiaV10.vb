Option Explicit On

Imports System.ComponentModel

Public Module modCalveTiaV10

    ''' <summary>
    ''' ANSI FindWindow from user32; passing Nothing as the class name lets any window class match,
    ''' and the result is 0 when no top-level window has exactly the given title.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer

    Public Const FLAG_ON As Boolean = True
    Public Const FLAG_OFF As Boolean = False
    ''' <summary>
    ''' Width codes written to the ByRef flag of IsWideChar, IsHalfChar and the katakana checks;
    ''' those routines use -1 for "no match" or empty input.
    ''' </summary>
    Public Const CHAR_HALF As Short = 1
    Public Const CHAR_WIDE As Short = 2
    Public Const CHAR_MIX As Short = 3
    Public Const KIND_ROUND_EMPTY As Short = 0      '''丸め空っぽ
    Public Const KIND_ROUND_DOWN As Short = 1       '''切り捨て
    Public Const KIND_ROUND As Short = 2            '''四捨五入
    Public Const KIND_ROUND_UP As Short = 3         '''切り上げ
    ''' <summary>
    ''' Display names paired with the rounding codes above, in the same order.
    ''' </summary>
    Public Const NAME_ROUND_EMPTY As String = ""      ''' "丸め空っぽ"
    Public Const NAME_ROUND_DOWN As String = "切り捨て"
    Public Const NAME_ROUND As String = "四捨五入"
    Public Const NAME_ROUND_UP As String = "切り上げ"

    ''' <summary>
    ''' Starts an executable and returns a window handle for it, or 0 with sErr set on failure;
    ''' iProcessID receives the new process ID. With bWaitFlg True the call blocks until the program
    ''' exits, and the handle returned is the one read right after launch. Otherwise it waits for
    ''' the program to become idle and then searches for its window.
    ''' </summary>
    Public Function ProcessStart(sAppFilePath As String, Optional ByVal sParameter As String = "",
                                 Optional ByVal bWaitFlg As Boolean = False, Optional ByRef sErr As String = "",
                                 Optional ByRef iProcessID As Integer = 0) As Integer


        Dim iRet As Integer = 0
        Dim p As Process = Nothing

        ' Both outputs are reset first, so a caller's earlier sErr text never survives a
        ' successful call.
        sErr = ""
        iRet = 0

        Try
            ''アプリケーションを起動する

            If sAppFilePath Is Nothing OrElse sAppFilePath.Trim() = "" Then
                GoTo Lb_RtnErr
            End If

            ' A bare file name gives an empty directory part, and the name is then joined to the
            ' folder from GetCurrentDirectory: "tool.exe" with startup folder C:\App\ becomes
            ' C:\App\tool.exe.
            Dim sFolder As String = System.IO.Path.GetDirectoryName(sAppFilePath)
            sFolder = sFolder.Trim()
            If sFolder = "" Then
                ''カレントディレクトリから起動する
                Dim sFileName As String = System.IO.Path.GetFileName(sAppFilePath)
                sAppFilePath = SetCurrentPaths(sFileName, sErr)
            End If

            ' The existence check runs after the path is resolved, so a bare name is looked up in
            ' the startup folder and not along the system search path.
            If Not System.IO.File.Exists(sAppFilePath) Then
                sErr = "ファイル「" & sAppFilePath & "」が見つかりません。"
                GoTo Lb_RtnErr
            End If

            ' A blank parameter string uses the one-argument Process.Start overload, so no empty
            ' argument text is passed to the program.
            If sParameter.Trim() = "" Then
                p = Process.Start(sAppFilePath)

            Else
                p = Process.Start(sAppFilePath, sParameter)

            End If

            ' The ID is read at once, so the caller gets it even if a later step throws.
            iProcessID = p.Id

            ' This first handle is often 0 because the window may not exist yet; when bWaitFlg is
            ' True it is the value returned.
            iRet = GetWindowHandleByProcess(p, sErr)

            If bWaitFlg = True Then
                ' Blocks the calling thread until the program exits; no window search follows in
                ' this branch.
                p.WaitForExit()

            Else
                ' Waits until the new program's message loop is idle, which gives its main window
                ' time to appear; for a program with no graphical interface this throws, and the
                ' Catch returns 0 with the message.
                p.WaitForInputIdle()

                Dim iPos As Integer = 0
                ' Case-insensitive test made by upper-casing both sides; when the path contains
                ' that executable name, an extra 3-second wait runs with Flg 1, so no messages are
                ' pumped during it.
                iPos = sAppFilePath.ToUpper().IndexOf("PacketManager.exe".ToUpper(), 0)
                If iPos >= 0 Then
                    Wait(3, 1)

                End If

                ' The ID and handle are read again after the idle wait; if the handle is still not
                ' positive, GetProcessHandle polls up to 10 rounds with 300 ms pauses.
                iProcessID = p.Id
                iRet = GetWindowHandleByProcess(p, sErr)
                If iRet <= 0 Then
                    iRet = GetProcessHandle(p, sErr)
                End If

            End If

            ' Leaving the Try by GoTo still runs the Finally block before the label is reached.
            GoTo Lb_RtnErr      ''' 処理終了

        Catch ex As Exception
            iRet = 0
            sErr = ex.Message
            GoTo Lb_RtnErr

        Finally
            ' Close and Dispose release only this Process object; the launched program keeps
            ' running. Each call is wrapped so the Finally block cannot throw.
            If p IsNot Nothing Then
                Try
                    p.Close()
                Catch ex As Exception
                    ''何もしない
                End Try

                Try
                    p.Dispose()
                Catch ex As Exception
                    ''何もしない
                End Try
            End If
            p = Nothing

        End Try

Lb_RtnErr:

        Return iRet

    End Function

    ''' <summary>
    ''' Polls for the window of an already-started process, up to 10 rounds. Each round tries the
    ''' process's own main window, then any running process with the same executable name, then a
    ''' top-level window whose title equals the one captured before the loop. Returns the first
    ''' positive handle, or 0 when rounds run out or a lookup reports an error in sErr.
    ''' </summary>
    Public Function GetProcessHandle(ByVal p As Process, Optional ByRef sErr As String = "") As Integer

        Dim hwnd As Integer = 0
        Dim iCnt As Int16 = 0

        Dim sFileName As String = ""
        Dim sAppTitle As String = ""

        sErr = ""

        Try
            If p Is Nothing Then
                GoTo Lb_RtnErr

            End If

            Try
                ' Reading MainModule can fail with a Win32Exception, for example when access is
                ' denied; the name then stays "" and the by-name step is skipped in every round.
                sFileName = System.IO.Path.GetFileName(p.MainModule.FileName)

            Catch ex As Win32Exception
                sFileName = ""

            Catch ex As Exception
                sFileName = ""

            End Try


            ' The title is captured once; if the window had no title at this moment, the caption
            ' step never runs even after a title appears.
            sAppTitle = p.MainWindowTitle

            iCnt = 0
            ' With iCnt at 10 the loop exits right after the first step of that round, so round 10
            ' checks only MainWindowHandle; the 300 ms sleep runs 9 times at most, about 2.7
            ' seconds in total.
            While hwnd <= 0 AndAlso iCnt < 10      '' 最大 10回分

                iCnt += 1

                ''ウィンドウハンドルの取得
                hwnd = GetWindowHandleByProcess(p, sErr)
                If hwnd > 0 Then Exit While

                If iCnt >= 10 Then Exit While

                ' An error from any lookup ends the whole search at once and returns the current
                ' hwnd, normally 0.
                If sErr.Trim() <> "" Then
                    ''エラー発生の為、処理終了
                    GoTo Lb_RtnErr
                End If

                ' GetProcessWindowHandle accepts the name with its extension because GetProcess
                ' strips it before searching.
                If sFileName.Trim() <> "" Then
                    ''取得したプロセス名でウィンドウハンドル取得を実施
                    hwnd = GetProcessWindowHandle(sFileName, sErr)
                    If hwnd > 0 Then Exit While

                    If iCnt >= 10 Then Exit While
                    ''エラー発生の為、処理終了
                    If sErr.Trim() <> "" Then
                        GoTo Lb_RtnErr
                    End If

                End If

                If sAppTitle.Trim() <> "" Then
                    ''取得したアプリケーションタイトルでウィンドウハンドル取得を実施
                    hwnd = GetWindowHandle(sAppTitle, sErr)
                    If hwnd > 0 Then Exit While

                    If iCnt >= 10 Then Exit While
                    ''エラー発生の為、処理終了
                    If sErr.Trim() <> "" Then
                        GoTo Lb_RtnErr
                    End If

                End If

                ' Thread.Sleep blocks without pumping messages, so a UI caller stays frozen for
                ' the whole polling time.
                System.Threading.Thread.Sleep(300)
            End While

        Catch ex As Exception
            sErr = ex.Message
        End Try

Lb_RtnErr:
        Return hwnd

    End Function

    ''' <summary>
    ''' Overload that polls by executable name and then by exact window caption, up to 10 rounds
    ''' with 300 ms pauses; as with the other overload, round 10 tries only the name. A blank
    ''' caption makes GetWindowHandle return 0 with no error, so only the name search can succeed.
    ''' </summary>
    Public Function GetProcessHandle(sFileName As String, sAppTitle As String,
                                     Optional ByRef sErr As String = "") As Integer

        ' Starts at -1, but each lookup overwrites it, so an ordinary failed search returns the
        ' last lookup's result, which is 0.
        Dim hwnd As Integer = -1
        Dim iCnt As Int16 = 0

        sErr = ""

        Try

            iCnt = 0
            While hwnd <= 0 AndAlso iCnt < 10      '' 最大 10回分

                iCnt += 1

                ''取得したプロセス名でウィンドウハンドル取得を実施
                hwnd = GetProcessWindowHandle(sFileName, sErr)
                ' Here the error check comes before the handle test, so a lookup that sets sErr
                ' ends the loop through Exit While and returns that lookup's value.
                If sErr.Trim() <> "" Then
                    ''エラー発生の為、処理終了
                    Exit While
                End If
                If hwnd > 0 Then
                    GoTo Lb_RtnErr
                End If

                If iCnt >= 10 Then
                    GoTo Lb_RtnErr
                End If

                ''取得したアプリケーションタイトルでウィンドウハンドル取得を実施
                hwnd = GetWindowHandle(sAppTitle, sErr)
                If sErr.Trim() <> "" Then
                    ''エラー発生の為、処理終了
                    Exit While
                End If
                If hwnd > 0 Then
                    GoTo Lb_RtnErr
                End If

                If iCnt >= 10 Then
                    GoTo Lb_RtnErr
                End If

                System.Threading.Thread.Sleep(300)
            End While

        Catch ex As Exception
            sErr = ex.Message
        End Try

Lb_RtnErr:

        Return hwnd

    End Function


    ''' <summary>
    ''' Finds running processes by executable name (path and extension allowed) and returns the main
    ''' window handle of the first one that has a nonzero handle, or 0 when none does.
    ''' </summary>
    Public Function GetProcessWindowHandle(sAppName As String,
                                           Optional ByRef sErr As String = "") As Integer

        Dim iRet As Integer = 0

        ''現在実行中の指定されたアプリケーションプロセス

        Dim Procs() As System.Diagnostics.Process = Nothing
        ' Errors from GetProcess itself are not seen here, because it gets a literal "" for its
        ' ByRef sErr, which binds to a temporary.
        sErr = ""

        Try

            If sAppName Is Nothing OrElse sAppName.Trim() = "" Then
                GoTo Lb_RtnErr
            End If

            ''起動しているプロセスを取得する
            Procs = GetProcess(sAppName, "")
            ' For an array Length and Count() are the same; either one shows that at least one
            ' matching process exists.
            If Procs IsNot Nothing AndAlso Procs.Length > 0 AndAlso Procs.Count() > 0 Then
                ''アプリケーションウィンドウのハンドル取得
                For Each p As Process In Procs
                    ' sErr is reset by each GetWindowHandleByProcess call, so after the loop it
                    ' holds only the message from the last process examined.
                    iRet = GetWindowHandleByProcess(p, sErr)

                    If iRet > 0 Then Exit For
                Next
            End If

            GoTo Lb_RtnErr

        Catch ex As Exception
            iRet = 0
            sErr = ex.Message
            GoTo Lb_RtnErr

        Finally
            ' The Finally only drops the array reference; it does not dispose the Process objects
            ' in it.
            If Procs IsNot Nothing AndAlso Procs.Length > 0 AndAlso Procs.Count() > 0 Then
                Procs = Nothing
            End If

        End Try

Lb_RtnErr:

        Return iRet

    End Function

    ''' <summary>
    ''' プロセスが存在するか確認する
    ''' </summary>
    ''' <param name="iProcessID"></param>
    ''' <param name="sErr"></param>
    ''' <returns></returns>
    ''' <remarks>True→存在、False→無し</remarks>
    Public Function ActiveProccess(ByVal iProcessID As Integer, Optional ByRef sErr As String = "") As Boolean

        ' Returns True only for a positive ID that GetProcessById can find; an unknown ID makes
        ' GetProcessById throw, and the Catch turns that into False with sErr set. An ID of 0 or
        ' less returns False with no error text.
        sErr = ""
        Dim bRet As Boolean = False
        Dim ps As Process = Nothing

        Try
            If iProcessID > 0 Then
                ps = Process.GetProcessById(iProcessID)
                If ps Is Nothing Then
                    bRet = False
                    GoTo Lb_RtnErr
                Else
                    bRet = True
                End If
            End If

        Catch ex As Exception
            bRet = False
            sErr = ex.Message
            GoTo Lb_RtnErr

        Finally
            If ps IsNot Nothing Then
                ' Disposing releases the handle that GetProcessById opened; the process itself is
                ' left running.
                ps.Dispose()
            End If
            ps = Nothing

        End Try

Lb_RtnErr:
        Return bRet

    End Function
    ''' <summary>
    ''' Path-or-name overload; the check is by executable base name, so any running process with
    ''' that name counts, whatever folder it runs from.
    ''' </summary>
    Public Function ActiveProccess(ByVal sFilePath As String, Optional ByRef sErr As String = "") As Boolean

        sErr = ""
        Return ProcessExists(sFilePath, sErr)

    End Function

    ''' <summary>
    ''' Kills every running process whose name matches the base name of sProcess. A blank name, a
    ''' lookup error or no match returns quietly, with sErr carrying only a GetProcess error. Kill
    ''' asks for termination and does not wait for the process to exit.
    ''' </summary>
    Public Sub ProcessClose(ByVal sProcess As String, Optional ByRef sErr As String = "")

        sErr = ""
        Dim ps() As Process = Nothing

        Try
            If sProcess Is Nothing OrElse sProcess.Trim() = "" Then
                Return
            End If

            ' Each Return below leaves through the Finally block, which clears the array
            ' reference.
            ps = GetProcess(sProcess, sErr)
            If sErr.Trim() = "" Then
                If ps Is Nothing Then
                    Return
                End If

                If ps.Length <= 0 Then
                    Return
                End If

                If ps.Count() <= 0 Then
                    Return
                End If
            Else
                Return
            End If

            For Each p As Process In ps
                ' A failure on one process is swallowed so the remaining processes are still
                ' killed.
                Try
                    p.Kill()
                    p.Close()
                    p.Dispose()
                Catch ex As Exception
                    ''Nothing
                End Try

            Next

        Catch ex As Exception
            sErr = ex.Message

        Finally
            ps = Nothing

        End Try

    End Sub


    ''' <summary>
    ''' Returns every running process whose name equals the base name of sProcess:
    ''' "C:\Tools\app.exe" becomes "app", because GetProcessesByName expects the name without folder
    ''' or extension. A blank input returns Nothing, and no match returns an empty array; callers
    ''' test for both.
    ''' </summary>
    Public Function GetProcess(sProcess As String,
                               Optional ByRef sErr As String = "") As System.Diagnostics.Process()

        sErr = ""
        Dim Processes() As System.Diagnostics.Process = Nothing

        Try
            If sProcess Is Nothing OrElse sProcess.Trim = "" Then
                Exit Try
            End If

            ''現在実行中の指定されたアプリケーションプロセス
            sProcess = System.IO.Path.GetFileNameWithoutExtension(sProcess)
            If sProcess Is Nothing OrElse sProcess.Trim = "" Then
                Exit Try
            End If

            Processes = System.Diagnostics.Process.GetProcessesByName(sProcess)

        Catch ex As Exception
            Processes = Nothing
            sErr = ex.Message

        End Try

        Return Processes

    End Function

    ''' <summary>
    ''' 指定アプリケーションプロセスの起動状態確認
    ''' </summary>
    ''' <param name="sProcess">アプリケーションプロセス名</param>
    ''' <param name="sErr">エラー有り→エラーテキスト</param>
    ''' <returns>true→起動済× false→未</returns>
    Public Function ProcessExists(sProcess As String,
                                  Optional ByRef sErr As String = "") As Boolean
        ' True only when GetProcess ran without error and found at least one process; blank input
        ' returns False with no error text.
        sErr = ""
        Dim bRet As Boolean = False
        Dim Processes() As System.Diagnostics.Process = Nothing

        Try
            If sProcess Is Nothing OrElse sProcess.Trim = "" Then
                Exit Try
            End If

            ''現在実行中の指定されたアプリケーションプロセス
            Processes = GetProcess(sProcess, sErr)

            If sErr.Trim() = "" AndAlso Processes IsNot Nothing _
                AndAlso Processes.Length > 0 AndAlso Processes.Count() > 0 Then
                bRet = True
            Else
                bRet = False
            End If

        Catch ex As Exception
            bRet = False
            sErr = ex.Message

        Finally
            Processes = Nothing

        End Try

        Return bRet

    End Function

    ''' <summary>
    ''' プロセスからアプリケーションのウィンドウハンドルを取得
    ''' </summary>
    ''' <param name="p">あらかじめ取得済みのプロセスオブジェクト</param>
    ''' <param name="sErr">エラー有り→エラーテキスト</param>
    ''' <returns>ウィンドウハンドル</returns>
    Public Function GetWindowHandleByProcess(p As Process,
                                             Optional ByRef sErr As String = "") As Integer
        ' MainWindowHandle is 0 while the process has no visible main window, so a 0 result is
        ' normal for a starting or windowless program and is not an error. A failure while reading
        ' it, such as for an exited process, returns 0 and fills sErr.
        sErr = ""
        Dim iRet As Integer = 0
        Try
            ''プロセスが無い場合は0（ゼロ）を返却
            If p Is Nothing Then
                iRet = 0
                Exit Try
            End If

            ''あらかじめ取得済みのプロセスからウィンドウハンドルを取得
            iRet = p.MainWindowHandle.ToInt32

        Catch ex As Exception
            iRet = 0
            sErr = ex.Message

        End Try

        Return iRet

    End Function

    ''' <summary>
    ''' Finds a top-level window by its whole title, after trimming the caption; a null or blank
    ''' caption returns 0 without calling FindWindow.
    ''' </summary>
    Public Function GetWindowHandle(sCaption As String,
                                    Optional ByRef sErr As String = "") As Integer
        ''キャプション(=アプリケーションタイトル）からウィンドウハンドルの取得
        sErr = ""
        Dim iRet As Integer = 0

        Try
            If sCaption Is Nothing Then
                sCaption = ""
            End If
            sCaption = sCaption.Trim
            If Not sCaption = "" Then
                iRet = FindWindow(Nothing, sCaption)
            End If

        Catch ex As Exception
            iRet = 0
            sErr = ex.Message

        End Try

        Return iRet

    End Function

    ''' <summary>
    ''' Returns the ID of the first running process with a positive ID whose name matches sAppName's
    ''' base name, or 0. Only sAppName takes part in the search.
    ''' </summary>
    Public Function GetProcessID(sAppName As String, sCaption As String, Optional sErr As String = "") As Integer

        Dim iRet As Integer = 0
        Dim Procs() As System.Diagnostics.Process = Nothing

        Try

            ''現在実行中の指定されたアプリケーションプロセス
            Procs = GetProcess(sAppName)
            If Procs IsNot Nothing AndAlso Procs.Length > 0 Then
                For Each p As Process In Procs
                    If p.Id > 0 Then
                        iRet = p.Id
                        Exit For
                    End If
                Next p

            End If

        Catch ex As Exception
            sErr = ex.Message
            iRet = 0
        End Try

        Return iRet
    End Function

    ''' <summary>
    ''' Joins the startup folder from GetCurrentDirectory with a file name, such as C:\App\ plus
    ''' a.exe giving C:\App\a.exe. If that folder does not exist, the bare file name is returned and
    ''' sErr is set.
    ''' </summary>
    Public Function SetCurrentPaths(sFile As String,
                                    Optional ByRef sErr As String = "") As String

        sErr = ""
        Dim sRtn As String = ""

        ''カレントデレクトリPATHの取得
        Dim sPath As String = GetCurrentDirectory()
        ' GetCurrentDirectory already ends with a backslash through SetPath, and
        ' SetDirectorySeparator keeps the path unchanged in that case, so no doubled separator
        ' appears.
        sPath = SetDirectorySeparator(sPath)

        If System.IO.Directory.Exists(sPath) Then
            ''カレントデレクトリが存在する
            sRtn = sPath & sFile
            sErr = ""
        Else
            ''カレントデレクトリがNULL
            sRtn = sFile
            sErr = "カレントデレィクトリ（スタートアップフォルダ）が見つからない。"
        End If

        Return sRtn

    End Function

    ''' <summary>
    ''' Thin wrapper over File.Exists; it gives False for a null or blank name or for a folder path.
    ''' </summary>
    Public Function IsFile(fname As String) As Boolean

        Return System.IO.File.Exists(fname)

    End Function

    ''' <summary>
    ''' ディレクトリの最後にセパレータ（バックスラッシュ)を追加するための処理
    ''' </summary>
    ''' <param name="sDirectory"></param>
    ''' <returns></returns>
    Public Function SetDirectorySeparator(sDirectory As String) As String

        ' Null or blank input returns "". Other input is trimmed and gets exactly one trailing
        ' separator: "C:\Data " becomes "C:\Data\", and "C:\Data\" stays as it is.
        Dim sRtn As String = ""

        ''ディレクトリの最後がバックスラッシュでない場合、バックスラッシュを追加する

        If sDirectory Is Nothing OrElse sDirectory.Trim() = "" Then
            GoTo Lb_RtnErr
        End If

        sDirectory = sDirectory.Trim()

        If sDirectory.EndsWith("\") OrElse sDirectory.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            sRtn = sDirectory
        Else
            sRtn = sDirectory & System.IO.Path.DirectorySeparatorChar
        End If

Lb_RtnErr:
        Return sRtn

    End Function

    ''' <summary>
    ''' Collapses runs of backslashes after the first character and makes sure the result ends in
    ''' "\". The existing comment speaks of adding one at the start, but the code adds one only at
    ''' the end. Keeping the first character apart lets a UNC prefix survive: "\\srv\\share" becomes
    ''' "\\srv\share\". An empty string becomes "\", and "C" becomes "C\".
    ''' </summary>
    Public Function SetPath(pt As String) As String

        ''文字列の最初と最後に"\"を追加する
        Dim sPath As String
        If pt.Length > 1 Then
            sPath = pt.Substring(1)
            ' The loop is needed because Replace works on pairs that do not overlap: "\\\" becomes
            ' "\\" after one pass and "\" after the second.
            While sPath.IndexOf("\\") >= 0
                sPath = sPath.Replace("\\", "\")

            End While
            sPath = pt.Substring(0, 1) & sPath

        Else
            sPath = pt
        End If

        If sPath.Length > 0 Then
            If Not sPath.Substring(sPath.Length - 1, 1) = "\" Then
                Return sPath & "\"

            Else
                Return sPath

            End If

        Else
            Return "\"

        End If

    End Function

    ''' <summary>
    ''' Takes the first character as a drive letter, compares it case-insensitively with the first
    ''' character of each drive name, and on a match returns True if the folder exists or can be
    ''' created. It returns False when no drive letter matches, which includes UNC paths starting
    ''' with "\", and when creation fails.
    ''' </summary>
    Public Function CreateFolderPath(sFolderPath As String, Optional ByRef sErr As String = "") As Boolean

        sErr = ""
        Dim bRet As Boolean = False

        ''ドライブ一覧を取得
        Dim Drives() As String

        ' ドライブ名(ドライブ文字)の部分だけ取得する
        Dim drv As String = sFolderPath(0)
        drv = drv.ToUpper
        Drives = GetDrives()
        If Drives Is Nothing OrElse Drives.Length <= 0 Then
            bRet = False
            GoTo Lb_RtnErr
        End If

        For i As Integer = Drives.GetLowerBound(0) To Drives.GetUpperBound(0)

            ''ドライブ一覧をループ
            Dim dp As String = Drives(i)
            dp = dp.ToUpper
            ' Indexing gives a Char that is assigned back to the String, so dp is reduced to the
            ' drive letter alone, like "C" from "C:\".
            dp = dp(0)

            If dp = drv Then
                bRet = System.IO.Directory.Exists(sFolderPath)

                If Not bRet Then
                    ''ドライブ上にフォルダが無い場合にフォルダを作成
                    sErr = CreateDir(sFolderPath)

                    If sErr.Trim() = "" Then
                        bRet = True

                    Else
                        bRet = False
                        Exit For

                    End If
                End If
            End If
        Next i

Lb_RtnErr:
        Return bRet

    End Function

    ''' <summary>
    ''' Creates the folder and any missing parent folders; an existing folder is not an error. It
    ''' returns "" on success or the exception message, which each of the three handlers returns the
    ''' same way.
    ''' </summary>
    Public Function CreateDir(sDir As String) As String

        Dim sRtn As String = ""

        Try
            ''フォルダーの作成
            System.IO.Directory.CreateDirectory(sDir)

        Catch ex As System.UnauthorizedAccessException
            sRtn = ex.Message

        Catch ex As System.IO.IOException
            sRtn = ex.Message

        Catch ex As Exception
            sRtn = ex.Message

        End Try

        Return sRtn

    End Function


    Public Function GetMeFullPath() As String

        ' Location of the entry assembly, which is the running program's file, not the file of the
        ' library this module is in.
        Return System.Reflection.Assembly.GetEntryAssembly().Location
    End Function


    ''' <summary>
    ''' Collects the version text of every file that matches any of the patterns in sDir (blank
    ''' means the startup folder) and returns the highest one by System.Version comparison, or ""
    ''' when none parses. An error while collecting stops the search and returns "" with sErr set.
    ''' </summary>
    Public Function GetFilesMaxVersion(sDir As String, arysSearchPattern() As String,
                                       Optional ByRef sErr As String = "") As String

        Dim sRtnVer As String = ""
        Dim ary() As String
        Dim Exists As Boolean
        Dim i As Integer
        Dim sSearchPattern As String
        Dim sVer As String
        Dim v As System.Version
        Dim v2 As System.Version

        sErr = ""

        Try
            If arysSearchPattern Is Nothing OrElse arysSearchPattern.Length <= 0 Then
                Exit Try
            End If

            sDir = sDir.Trim()
            If sDir = "" Then
                sDir = GetCurrentDirectory()
            End If

            Exists = False
            Exists = System.IO.Directory.Exists(sDir)
            If Not Exists Then
                Exit Try
            End If

            ary = Nothing
            ' A zero-length array lets GetFolderAllFileVer append to it with ReDim Preserve on
            ' every pattern.
            ReDim ary(-1)

            For i = arysSearchPattern.GetLowerBound(0) To arysSearchPattern.GetUpperBound(0)
                sSearchPattern = arysSearchPattern(i).Trim()
                If sSearchPattern = "" Then
                    Continue For
                End If
                ' ary is passed ByRef, so entries from all patterns build up in one list; a file
                ' matched by two patterns simply appears twice, which does not change the maximum.
                GetFolderAllFileVer(sDir, sSearchPattern, ary, sErr)
                sErr = sErr.Trim()
                If Not sErr = "" Then
                    Exit Try
                End If
            Next

            If ary Is Nothing OrElse ary.Length <= 0 Then
                Exit Try

            End If

            For i = ary.GetLowerBound(0) To ary.GetUpperBound(0)
                sVer = ary(i)
                sVer = sVer.Trim()
                If sVer = "" Then
                    Continue For

                End If

                v = Nothing
                ' System.Version needs two to four numeric parts, so text such as "1" or "1.0
                ' beta" is skipped instead of compared.
                Exists = System.Version.TryParse(sVer, v)
                If Not Exists Then
                    Continue For

                Else
                    If sRtnVer = "" Then
                        sRtnVer = sVer

                    End If

                    v2 = Nothing
                    Exists = System.Version.TryParse(sRtnVer, v2)
                    If Not Exists Then
                        sRtnVer = ""
                        Continue For

                    Else
                        If v2 <= v Then
                            sRtnVer = sVer

                        End If

                    End If

                End If

            Next

        Catch ex As Exception
            sErr = ex.Message

        End Try

        Return sRtnVer

    End Function

    ''' <summary>
    ''' Appends the version text of each file matching the pattern in sDir (top level only) to
    ''' aryVer, skipping names that contain ".vshost.exe" and files whose version text is blank. On
    ''' an error it stops, and entries added so far stay in the array.
    ''' </summary>
    Public Sub GetFolderAllFileVer(sDir As String, sSearchPattern As String, ByRef aryVer() As String,
                                   Optional ByRef sErr As String = "")

        Dim iPos As Integer
        Dim sFile As String
        Dim sVer As String

        Try
            sErr = ""
            If aryVer Is Nothing Then
                ReDim aryVer(-1)

            End If

            For Each sFile In System.IO.Directory.GetFiles(sDir, sSearchPattern)
                ' IndexOf with a string argument is case-sensitive, so only that exact lower-case
                ' spelling is skipped.
                iPos = sFile.IndexOf(".vshost.exe", 0)
                If iPos < 0 Then
                    sVer = GetFileVer(sFile, sErr)

                    sErr = sErr.Trim()
                    If Not sErr = "" Then
                        Exit Sub

                    End If

                    If sVer.Trim() = "" Then
                        Continue For

                    End If

                    iPos = aryVer.Length
                    ' The array grows by one element per file, and ReDim Preserve copies the array
                    ' each time.
                    ReDim Preserve aryVer(iPos)
                    aryVer(iPos) = sVer

                End If

            Next sFile

        Catch ex As Exception
            sErr = ex.Message

        End Try


    End Sub

    ''' <summary>
    ''' Returns "" for a missing file without setting sErr. When the FileVersion text is empty,
    ''' builds the number from the numeric parts in the order Major.Minor.Build.Private.
    ''' </summary>
    Public Function GetFileVer(sFile As String,
                               Optional ByRef sErr As String = "") As String

        ' The FileVersion text is returned exactly as stored, so any text it carries beyond the
        ' numbers makes Version.TryParse in GetFilesMaxVersion skip it.
        Dim sRtn As String = ""

        Try
            ''ファイルが存在しない場合
            Dim bRet As Boolean = System.IO.File.Exists(sFile)
            If Not bRet Then
                Exit Try
            End If

            ''バージョン取得

            Dim v As System.Diagnostics.FileVersionInfo
            v = System.Diagnostics.FileVersionInfo.GetVersionInfo(sFile)

            sRtn = v.FileVersion

            If sRtn IsNot Nothing AndAlso sRtn.Trim() <> "" Then
                Exit Try

            End If

            sRtn = v.FileMajorPart
            sRtn = sRtn & "."
            sRtn = sRtn & v.FileMinorPart
            sRtn = sRtn & "."
            sRtn = sRtn & v.FileBuildPart
            sRtn = sRtn & "."
            sRtn = sRtn & v.FilePrivatePart

        Catch ex As Exception
            sErr = ex.Message

        End Try

        Return sRtn

    End Function

    ''' <summary>
    ''' OSのインストールフォルダを返す
    ''' </summary>
    ''' <returns>OSのインストールフォルダ</returns>
    Public Function GetWinDir() As String

        ' SystemRoot is read only when WinDir holds blank text after trimming.
        Dim sRtn As String
        sRtn = System.Environment.GetEnvironmentVariable("WinDir").ToString()
        If sRtn.Trim() = "" Then
            sRtn = System.Environment.GetEnvironmentVariable("SystemRoot").ToString()

        End If

        Return sRtn

    End Function

    ''' <summary>
    ''' システムドライブを返す
    ''' </summary>
    ''' <returns></returns>
    Public Function GetSystemDrive() As String

        Dim sRtn As String
        sRtn = System.Environment.GetEnvironmentVariable("SystemDrive").ToString()

        Return sRtn

    End Function

    ''' <summary>
    ''' Tries four sources in order (the application startup path, the application info directory,
    ''' and the process working directory read two ways) and returns the first that exists after
    ''' SetPath adds a trailing backslash. The executable's folder is preferred over the working
    ''' directory. If none exists, the last non-blank candidate tried is returned, or "" when the
    ''' fourth source is blank.
    ''' </summary>
    Public Function GetCurrentDirectory() As String
        ''カレントデレィクトリパスの取得
        ''（アプリケーションの開始位置の取得）

        Dim sRtn As String = ""
        Dim bExists As Boolean

        For iCnt As Integer = 1 To 4

            sRtn = ""

            Select Case iCnt

                Case 1
                    sRtn = Application.StartupPath

                Case 2
                    sRtn = My.Application.Info.DirectoryPath

                Case 3
                    sRtn = System.IO.Directory.GetCurrentDirectory()

                Case 4
                    sRtn = System.Environment.CurrentDirectory

                Case Else
                    sRtn = ""

            End Select

            ' Null is turned into "" before Trim, and blank sources are skipped without being
            ' checked on disk.
            sRtn = If(sRtn Is Nothing, "", sRtn.Trim)

            If sRtn = "" Then
                Continue For
            End If

            sRtn = SetPath(sRtn)

            bExists = System.IO.Directory.Exists(sRtn)
            If bExists Then
                Exit For

            End If

        Next

        Return sRtn

    End Function

    ''' <summary>
    ''' Creates sDir when it does not exist and its text contains one of the drive names, such as
    ''' "C:\". A blank or existing path does nothing, and the result of the creation is not checked.
    ''' </summary>
    Public Sub FolderCheckAndCreate(sDir As String)

        Dim aryDrives() As String
        Dim iPos As Integer

        If sDir Is Nothing Then
            sDir = ""
        End If
        sDir = sDir.Trim
        If sDir = "" Then
            Exit Sub
        End If

        If System.IO.Directory.Exists(sDir) Then
            Exit Sub

        End If

        aryDrives = GetDrives()
        If aryDrives Is Nothing OrElse aryDrives.Length <= 0 Then
            Exit Sub
        End If

        For i As Integer = aryDrives.GetLowerBound(0) To aryDrives.GetUpperBound(0)
            Dim sDrv As String = aryDrives(i)

            ' The match is a case-sensitive search anywhere in the path, so "c:\work" does not
            ' match the drive name "C:\", and a UNC path never matches.
            iPos = sDir.IndexOf(sDrv, 0)
            If iPos >= 0 Then
                CreateDir(sDir)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns the names of all drives the system reports, such as "C:\", including drives that are
    ''' not ready; when there are none it returns Nothing, not an empty array.
    ''' </summary>
    Public Function GetDrives() As String()
        ''ドライブ一覧を取得する

        Dim aryDrives() As String = Nothing
        Dim iPos As Integer

        For Each d As System.IO.DriveInfo In System.IO.DriveInfo.GetDrives()
            Dim tmp As String = d.Name.Trim()
            If Not tmp = "" Then

                If aryDrives Is Nothing OrElse aryDrives.Length <= 0 Then
                    iPos = 0

                Else
                    iPos = aryDrives.Length

                End If

                ' Grows the array by one each time; iPos is always the current length, so the new
                ' name goes at the end.
                ReDim Preserve aryDrives(iPos)
                aryDrives(iPos) = tmp

            End If

        Next

        Return aryDrives

    End Function

    ''' <summary>
    ''' ログオンユーザー名(ドメイン名を除く)を返す
    ''' </summary>
    ''' <returns>ログオンユーザー名</returns>
    Public Function GetLogonUserName() As String

        Return System.Environment.UserName

    End Function

    ''' <summary>
    ''' コンピュータ名を返す
    ''' </summary>
    ''' <returns>コンピュータ名</returns>
    Public Function GetPCName() As String

        Return System.Environment.MachineName

    End Function

    ''' <summary>
    ''' Returns the first IPv4 address listed for the local host name, in the order DNS gives them,
    ''' or "" when there is none; any lookup error is swallowed and also gives "".
    ''' </summary>
    Public Function GetIPv4() As String
        ''自PCのIPアドレスを取得
        Dim sRtn As String = ""
        Dim hostName As String
        Dim ipEntry As System.Net.IPHostEntry

        Dim ipa As System.Net.IPAddress
        Try
            'ホスト名の取得()
            hostName = System.Net.Dns.GetHostName()

            ''自PCのIPアドレスを取得
            ipEntry = System.Net.Dns.GetHostEntry(hostName)

            For Each ipa In ipEntry.AddressList

                If ipa.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then

                    sRtn = ipa.ToString()

                    ' Exit Try leaves both the loop and the Try as soon as the first match is
                    ' found.
                    Exit Try

                End If

            Next

        Catch ex As Exception

        End Try

        Return sRtn

    End Function

    ''' <summary>
    ''' Same search as GetIPv4 for the first IPv6 address listed, which may be any kind of IPv6
    ''' address the host reports.
    ''' </summary>
    Public Function GetIPv6() As String
        ''自PCのIPアドレスを取得
        Dim sRtn As String = ""
        Dim hostName As String
        Dim ipEntry As System.Net.IPHostEntry

        Dim ipa As System.Net.IPAddress
        Try
            'ホスト名の取得()
            hostName = System.Net.Dns.GetHostName()

            ''自PCのIPアドレスを取得
            ipEntry = System.Net.Dns.GetHostEntry(hostName)

            For Each ipa In ipEntry.AddressList

                If ipa.AddressFamily = System.Net.Sockets.AddressFamily.InterNetworkV6 Then

                    sRtn = ipa.ToString()

                    Exit Try

                End If

            Next

        Catch ex As Exception

        End Try

        Return sRtn

    End Function

    ''' <summary>
    ''' Inside this module this name hides the Visual Basic Len function; a null string gives 0
    ''' instead of an error, and the count is in UTF-16 code units.
    ''' </summary>
    Public Function Len(sValue As String) As Integer

        Dim iRet As Integer = 0

        If sValue IsNot Nothing Then
            iRet = sValue.Length
        End If

        Return iRet

    End Function

    ''' <summary>
    ''' Display-width count where narrow characters count 1 and wide ones 2. Katakana is measured
    ''' with Shift_JIS, so half-width katakana counts 1 even though UTF-8 would use 3 bytes; any
    ''' other character counts 2 if its UTF-8 form has more than one byte. For example "Aあｱ" counts
    ''' 1 + 2 + 1 = 4.
    ''' </summary>
    Public Function LenB(sValue As String) As Integer

        Dim iLen As Integer = 0

        Dim sText As String = ""
        Dim iLength As Integer = 0
        For i As Integer = 0 To sValue.Length - 1
            sText = sValue.Substring(i, 1)

            ' Katakana goes through Shift_JIS because in UTF-8 both widths use three bytes, and
            ' only Shift_JIS separates them as 1 and 2.
            If IsKatakana(sText) Then
                iLength = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(sText)
                If iLength > 0 Then
                    iLen = iLen + iLength
                End If
            Else
                iLength = System.Text.Encoding.GetEncoding("UTF-8").GetByteCount(sText)

                Select Case iLength
                    Case Is > 1
                        iLen = iLen + 2
                    Case 1
                        iLen = iLen + 1
                    Case Else
                        ''Nothing

                End Select
            End If

        Next

        LenB = iLen

    End Function

    ''' <summary>
    ''' Compares the character count with the width count: equal gives CHAR_HALF, double gives
    ''' CHAR_WIDE, anything else gives CHAR_MIX. It returns True only for all-wide text. "ab" gives
    ''' 2 and 2 (half), "あい" gives 2 and 4 (wide), and "aあ" gives 2 and 3 (mixed). Empty text leaves
    ''' the flag at -1 and returns False.
    ''' </summary>
    Public Function IsWideChar(sText As String, Optional ByRef shCharFlg As Short = -1) As Boolean

        ''シングルバイト：1、ダブルバイト：2、ミックス:3

        shCharFlg = -1
        Dim b As Boolean = False
        Dim iLen As Integer
        Dim ilenB As Integer

        If sText Is Nothing OrElse sText = "" Then
            GoTo Lb_RtnErr
        End If

        iLen = Len(sText)
        ilenB = LenB(sText)

        ' Both tests could hold only for a length of 0, which was ruled out above, so the order of
        ' the two checks does not change the flag.
        If ilenB = (iLen * 2) Then
            shCharFlg = CHAR_WIDE

            b = True

        Else
            If ilenB = iLen Then
                shCharFlg = CHAR_HALF

                b = False

            Else
                shCharFlg = CHAR_MIX

                b = False

            End If

        End If

Lb_RtnErr:

        Return b

    End Function

    ''' <summary>
    ''' Mirror of IsWideChar that returns True only when every character counts 1. LenA and MidA
    ''' call it one character at a time to decide whether a character takes one column or two.
    ''' </summary>
    Public Function IsHalfChar(sText As String, Optional ByRef shCharFlg As Short = -1) As Boolean

        '''　シングルバイト：1、ダブルバイト：2、ミックス:3

        shCharFlg = -1
        Dim b As Boolean = False
        Dim iLen As Integer
        Dim ilenB As Integer

        If sText Is Nothing OrElse sText = "" Then
            GoTo Lb_RtnErr
        End If

        iLen = Len(sText)
        ilenB = LenB(sText)

        If ilenB = iLen Then
            shCharFlg = CHAR_HALF

            b = True

        Else
            If ilenB = (iLen * 2) Then
                shCharFlg = CHAR_WIDE

                b = False

            Else
                shCharFlg = CHAR_MIX

                b = False

            End If

        End If

Lb_RtnErr:

        Return b

    End Function

    ''' <summary>
    ''' True when every character is katakana of either width; the flag tells which widths were
    ''' seen: "アｱ" gives CHAR_MIX, "ｱｲ" gives CHAR_HALF and "アイ" gives CHAR_WIDE. The first other
    ''' character clears both flags and ends the scan with False. Text that is null, empty or only
    ''' spaces returns False with the flag at -1.
    ''' </summary>
    Public Function IsKatakana(sText As String, Optional ByRef shKanaFlg As Short = -1) As Boolean

        ''全角 : カタカナ半角＋全角との（検証） True→半角： shKanaFlg = 1 半角 norIsnot 全角 ： shKanaFlg = 2 半角 and 全角 ： shKanaFlg =3 該当無し： shKanaFlg = -1 False ""
        shKanaFlg = -1
        Dim b As Boolean = False

        Dim iHalfFlg As Short = -1
        Dim iWideFlg As Short = -1

        Dim sWrk As String = ""

        If sText Is Nothing OrElse sText.Trim() = "" Then
            GoTo Lb_RtnErr
        End If

        ' This preset is always replaced by the final branch below, so callers see only the flag
        ' set after the scan.
        shKanaFlg = CHAR_HALF
        For i As Integer = 0 To sText.Length - 1

            sWrk = sText.Substring(i, 1)

            Dim rflg As Boolean = False

            rflg = IsKatakanaWide(sWrk)    'カタカナワイドマッチ
            If rflg = True Then
                iWideFlg = CHAR_WIDE

            Else
                rflg = IsKatakanaHalf(sWrk)    '全カタカナハーフマッチ
                If rflg = True Then
                    iHalfFlg = CHAR_HALF

                Else
                    ' Both flags are cleared so that wide or half characters seen earlier cannot
                    ' make the mixed text look valid.
                    iHalfFlg = -1
                    iWideFlg = -1
                    Exit For

                End If

            End If

        Next

        If iHalfFlg = CHAR_HALF AndAlso iWideFlg = CHAR_WIDE Then
            shKanaFlg = CHAR_MIX
            b = True

        Else
            If iHalfFlg = CHAR_HALF Then
                shKanaFlg = CHAR_HALF
                b = True

            ElseIf iWideFlg = CHAR_WIDE Then
                shKanaFlg = CHAR_WIDE
                b = True

            Else
                shKanaFlg = -1
                b = False

            End If


        End If

Lb_RtnErr:

        Return b

    End Function

    ''' <summary>
    ''' True when every character lies in the full-width katakana block (which also holds the long
    ''' vowel mark and the middle dot), its phonetic extension block, or the voiced sound marks.
    ''' Null, empty or space-only text returns False.
    ''' </summary>
    Public Function IsKatakanaWide(sText As String, Optional ByRef shKanaFlg As Short = -1) As Boolean

        ''全角カタカナ
        Dim b As Boolean = False
        shKanaFlg = -1

        If sText Is Nothing OrElse sText.Trim() = "" Then
            GoTo Lb_RtnErr
        End If

        shKanaFlg = CHAR_WIDE
        b = True

        Dim sWrk As String = ""

        For i As Integer = 0 To sText.Length - 1
            sWrk = sText.Substring(i, 1)

            Select Case sWrk
                Case "゠" To "ヿ"       '全角カタカナ、記号、その他
                    ''Nothing
                Case "ㇰ" To "ㇿ"       '全角カタカナ、記号、その他　（拡張2）
                    ''Nothing
                Case "゙" To "゜"       '半角濁点、半濁点
                    ''Nothing

                Case Else
                    shKanaFlg = -1
                    b = False
                    Exit For

            End Select

        Next

Lb_RtnErr:

        Return b

    End Function

    ''' <summary>
    ''' True when every character lies in the half-width katakana range listed, which includes the
    ''' half-width middle dot and the voiced sound marks; null or space-only text returns False.
    ''' </summary>
    Public Function IsKatakanaHalf(sText As String, Optional ByRef shKanaFlg As Short = -1) As Boolean

        ''半角カタカナ
        Dim b As Boolean = False
        shKanaFlg = -1

        If sText Is Nothing OrElse sText.Trim() = "" Then
            GoTo Lb_RtnErr
        End If

        shKanaFlg = CHAR_HALF
        b = True

        Dim sWrk As String = ""

        For i As Integer = 0 To sText.Length - 1
            sWrk = sText.Substring(i, 1)

            Select Case sWrk
                ''半角カタカナ、半角記号、濁点、半濁点
                Case "･" To "ﾟ"
                    ''Nothing

                Case Else
                    shKanaFlg = -1
                    b = False
                    Exit For

            End Select

        Next

Lb_RtnErr:

        Return b

    End Function

    ''' <summary>
    ''' True when every character is in the hiragana block, which includes its sound marks, or is
    ''' the long vowel mark "ー" or "゠". A space anywhere returns False, as does null or space-only
    ''' text.
    ''' </summary>
    Public Function IsHiragana(sText As String) As Boolean
        ''平仮名
        ''ひらがな(ー)半角スペース含まず

        Dim b As Boolean = False
        If sText Is Nothing OrElse sText.Trim() = "" Then
            GoTo Lb_RtnErr
        End If

        b = True

        Dim sWrk As String = ""
        For i As Integer = 0 To sText.Length - 1
            sWrk = sText.Substring(i, 1)

            Select Case sWrk
                Case "ぁ" To "ゟ"
                    ''Nothing

                Case "ー"
                    ''Nothing
                Case "゠"   'ひらがな＋カタカナその他（拡張1）
                    ''Nothing
                Case Else
                    b = False
                    Exit For

            End Select

        Next

Lb_RtnErr:

        Return b

    End Function

    ''' <summary>
    ''' True when the width count differs from the character count, meaning at least one character
    ''' counts 2; blank or space-only text returns False.
    ''' </summary>
    Public Function IsExistsDoubleByte(sValue As String) As Boolean

        ''ダブルバイトが存在する?
        Dim b As Boolean = False

        Dim i1 As Integer
        Dim i2 As Integer

        If sValue Is Nothing OrElse sValue.Trim() = "" Then
            GoTo Lb_RtnErr
        End If

        i1 = LenB(sValue)
        i2 = Len(sValue)

        If i1 = i2 Then
            b = False

        Else
            b = True

        End If

Lb_RtnErr:

        Return b

    End Function

    ''' <summary>
    ''' Returns the longest prefix whose width fits in iByteLength. A wide character that would
    ''' cross the limit is dropped, and the scan stops there instead of trying later narrow
    ''' characters: "aあb" with a limit of 2 gives "a". A limit of 0 or less gives "".
    ''' </summary>
    Public Function StringCutByte(sValue As String, iByteLength As Integer) As String

        If sValue = "" Then
            Return ""
        End If
        Dim i As Integer
        Dim iB As Integer = 0
        Dim iC As Integer = 0

        For i = 0 To sValue.Length - 1
            iB = iB + LenB(sValue.Substring(i, 1))
            If iB > iByteLength Then
                Exit For

            End If
            iC = iC + 1
        Next

        If iC = 0 Then
            Return ""

        Else
            Return sValue.Substring(0, iC)

        End If

    End Function

    ''' <summary>
    ''' Cuts the text to the width and pads with spaces on the left to exactly that width, giving
    ''' right-aligned text: "aあb" with width 2 is cut to "a" and returned as " a".
    ''' </summary>
    Public Function LeftSpaceB(sValue As String, iByteLength As Integer) As String

        If LenB(sValue) > iByteLength Then
            sValue = StringCutByte(sValue, iByteLength)

        End If

        Dim iB As Integer = LenB(sValue)
        If iB < iByteLength Then
            Return Space(iByteLength - iB) & sValue

        Else
            Return sValue

        End If

    End Function

    ''' <summary>
    ''' Same cut as LeftSpaceB, but the spaces go on the right, giving left-aligned text of exactly
    ''' iByteLength columns when the cut fits.
    ''' </summary>
    Public Function RightSpaceB(sValue As String, iByteLength As Integer) As String

        If LenB(sValue) > iByteLength Then
            sValue = StringCutByte(sValue, iByteLength)

        End If

        Dim iB As Integer = LenB(sValue)
        If iB < iByteLength Then
            Return sValue & Space(iByteLength - iB)

        Else
            Return sValue

        End If

    End Function

    Public Function ToWideChar(sValue As String) As String
        '''　全角文字へ
        Return StrConv(sValue, vbWide, 0)

    End Function

    Public Function ToNarrowChar(sValue As String) As String
        ''半角文字へ
        Return StrConv(sValue, vbNarrow, 0)

    End Function


    ''' <summary>
    ''' Substring by width with a zero-based start. If the start falls inside a wide character, that
    ''' character is skipped and one space stands in for its second half. "あい" from 1 for 2 gives "
    ''' " (the leading space plus nothing, since "い" needs 2), while "abあ" from 2 for 2 gives "あ".
    ''' </summary>
    Public Function SubStringB(sValue As String, iByteStartIndex As Integer, iByteLength As Integer) As String

        ' A start at or beyond the full width, or a length of 0 or less, returns "".
        If LenB(sValue) <= iByteStartIndex OrElse iByteLength <= 0 Then
            Return ""
        End If

        Dim i As Integer
        Dim iB As Integer = 0
        Dim iC As Integer = 0
        Dim b As Boolean = False

        If iByteStartIndex > 0 Then
            For i = 0 To sValue.Length - 1
                iC = iC + 1
                iB = iB + LenB(sValue.Substring(i, 1))

                ' The loop stops at the first character whose cumulative width reaches the start;
                ' iC is then the number of characters to skip.
                If iB >= iByteStartIndex Then
                    Exit For

                End If

            Next

            ' Overshooting the start by one means a wide character was split, so the result starts
            ' with a space and one column less is taken from the rest.
            If iB > iByteStartIndex Then
                b = True
            End If

        End If

        Dim s As String = sValue.Substring(iC)

        If b Then
            Dim sb As String = " "
            If iByteLength > 1 Then
                sb = sb & StringCutByte(s, iByteLength - 1)
            End If
            Return sb

        Else
            Return StringCutByte(s, iByteLength)
        End If

    End Function

    ''' <summary>
    ''' Turns any value into text: Nothing or DBNull gives "". Otherwise it tries Convert.ToString,
    ''' then CStr, then ToString, moving to the next only if the one before throws, and gives "" if
    ''' all three fail.
    ''' </summary>
    Public Function NVL(oValue As Object) As String

        Dim sRtn As String
        Dim sTmp As String = ""

        If oValue Is Nothing OrElse oValue Is DBNull.Value OrElse IsDBNull(oValue) Then
            sTmp = ""
            Return sTmp
        End If

        Try
            sTmp = Convert.ToString(oValue)
            sRtn = sTmp
        Catch ex As Exception
            ' Jumping from a Catch to a label after the Try is allowed and moves on to the next
            ' conversion attempt.
            GoTo Lb_RtnErr_2
        End Try

        Return sRtn

Lb_RtnErr_2:
        Try
            sTmp = CStr(oValue)
            sRtn = sTmp
        Catch ex As Exception
            GoTo Lb_RtnErr_3
        End Try

        Return sRtn

Lb_RtnErr_3:
        Try
            sTmp = oValue.ToString()
        Catch ex As Exception
            sTmp = ""
        End Try

        Return sTmp

    End Function

    ''' <summary>
    ''' Converts with CShort first, which accepts numbers and numeric strings and rounds fractions
    ''' to the nearest even value, so 2.5 gives 2 and 3.5 gives 4. If that throws, the value's text
    ''' goes through ToShort with truncation. For example, 40000 overflows CShort, and "40000" then
    ''' fails in ToShort as well, so the result is 0.
    ''' </summary>
    Public Function ObjToShort(oValue As Object) As Short

        Dim iRet As Short = 0

        If oValue Is Nothing OrElse oValue Is DBNull.Value Then
            iRet = 0

        Else
            Try
                iRet = CShort(oValue)

            Catch ex As Exception
                iRet = 0
                Dim sTmp As String = ""
                sTmp = NVL(oValue)
                If sTmp.Trim() <> "" Then
                    iRet = ToShort(sTmp, 0, KIND_ROUND_DOWN)

                End If

            End Try

        End If

        Return iRet

    End Function

    ''' <summary>
    ''' Text without a "." is parsed directly as Int16. Text with a "." goes through ToDec, whose
    ''' default of -1 digits leaves the value unrounded, and then through DecToShort, which applies
    ''' the rounding kind at 0 digits. "12.7" gives 12 by truncation or 13 with KIND_ROUND, and
    ''' "-12.7" truncates toward zero to -12.
    ''' </summary>
    Public Function ToShort(sNum As String, Optional shRetVal As Short = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Short

        Dim sRtn As Short = shRetVal
        Dim bRet As Boolean

        Try
            If sNum Is Nothing OrElse sNum.Trim() = "" Then
                Exit Try
            End If

            sNum = sNum.Trim()

            Dim iNum As Integer

            iNum = sNum.IndexOf(".")

            If iNum < 0 Then
                ' TryParse writes 0 into sRtn when it fails, so the fallback path has to put
                ' shRetVal back if Convert.ToInt16 also throws.
                bRet = Int16.TryParse(sNum, sRtn)
                If bRet Then
                    Exit Try

                Else
                    Try
                        sRtn = System.Convert.ToInt16(sNum)

                    Catch ex As Exception
                        sRtn = shRetVal

                    End Try

                    Exit Try

                End If

            Else
                Dim dcRet As Decimal = ToDec(sNum, , shRoundKind)
                ' DecToShort is given 0 as its fallback, so a decimal string outside the Int16
                ' range, such as "40000.5", gives 0 and not shRetVal.
                sRtn = DecToShort(dcRet, 0, shRoundKind)

                Exit Try

            End If

        Catch ex As Exception
            sRtn = shRetVal

        Finally

        End Try

        Return sRtn

    End Function

    ''' <summary>
    ''' Same flow as ToShort for Int32: text without a "." is parsed directly, and text with a "."
    ''' is truncated or rounded through ToDec and DecToInt, with 0 as the fallback on overflow.
    ''' </summary>
    Public Function ToInt(sNum As String, Optional iRetVal As Integer = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Integer

        Dim sRtn As Integer = iRetVal
        Dim bRet As Boolean

        Try
            If sNum Is Nothing OrElse sNum.Trim() = "" Then
                Exit Try
            End If

            sNum = sNum.Trim()

            Dim iNum As Integer

            iNum = sNum.IndexOf(".")

            If iNum < 0 Then
                bRet = Int32.TryParse(sNum, sRtn)
                If bRet Then
                    Exit Try

                Else
                    Try
                        sRtn = System.Convert.ToInt32(sNum)

                    Catch ex As Exception
                        sRtn = iRetVal

                    End Try

                    Exit Try

                End If

            Else
                Dim dcRet As Decimal = ToDec(sNum, , shRoundKind)
                sRtn = DecToInt(dcRet, 0, shRoundKind)

                Exit Try

            End If

        Catch ex As Exception
            sRtn = iRetVal

        Finally

        End Try

        Return sRtn

    End Function

    ''' <summary>
    ''' Same flow as ToShort for Int64, going through ToDec and DecToLng for text with a "."; a
    ''' failed direct parse returns lRetVal.
    ''' </summary>
    Public Function ToLng(sNum As String, Optional lRetVal As Long = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Long

        Dim sRtn As Long = lRetVal
        Dim bRet As Boolean

        Try
            If sNum Is Nothing OrElse sNum.Trim() = "" Then
                Exit Try
            End If

            sNum = sNum.Trim()

            Dim iNum As Integer

            iNum = sNum.IndexOf(".")

            If iNum < 0 Then
                bRet = Int64.TryParse(sNum, sRtn)
                If bRet Then
                    Exit Try

                Else
                    Try
                        sRtn = System.Convert.ToInt64(sNum)

                    Catch ex As Exception
                        sRtn = lRetVal

                    End Try

                    Exit Try

                End If

            Else
                Dim dcRet As Decimal = ToDec(sNum, , shRoundKind)
                sRtn = DecToLng(dcRet, 0, shRoundKind)

                Exit Try

            End If

        Catch ex As Exception
            sRtn = lRetVal

        Finally

        End Try

        Return sRtn

    End Function

    ''' <summary>
    ''' Parses text to Decimal with three attempts: Decimal.TryParse, then Convert.ToDecimal, then
    ''' Integer.TryParse. Text none of them accepts, such as "abc", ends as 0 instead of dcRetVal,
    ''' because 0 flows on to the rounding step; only null or blank text returns dcRetVal. Rounding
    ''' uses shDigits decimal places, and the default of -1 leaves the value as parsed:
    ''' ToDec("2.345", , KIND_ROUND, 2) gives 2.35.
    ''' </summary>
    Public Function ToDec(sNum As String, Optional dcRetVal As Decimal = 0, Optional shRoundKind As Short = KIND_ROUND_EMPTY,
                          Optional shDigits As Short = -1) As Decimal

        Dim sRet As Decimal = dcRetVal
        Dim bOK As Boolean
        Dim dcWrk As Decimal

        Try
            If sNum Is Nothing OrElse sNum.Trim() = "" Then
                Exit Try
            End If

            sNum = sNum.Trim()
            dcWrk = 0
            bOK = Decimal.TryParse(sNum, dcWrk)
            If Not bOK Then
                dcWrk = 0
                Try
                    dcWrk = System.Convert.ToDecimal(sNum)
                Catch ex As Exception
                    dcWrk = 0
                    Try
                        Dim iWrk As Integer = 0
                        bOK = Integer.TryParse(sNum, iWrk)
                        If Not bOK Then
                            iWrk = 0
                        End If
                        dcWrk = System.Convert.ToDecimal(iWrk.ToString())
                    Catch ex2 As Exception
                        sRet = dcRetVal
                    End Try
                End Try
            End If

            ' The ToRound* helpers return their input unchanged for negative digits, so the
            ' rounding kind has an effect here only when shDigits is 0 or more.
            Select Case shRoundKind
                Case KIND_ROUND
                    sRet = ToRoundDec(dcWrk, shDigits)

                Case KIND_ROUND_UP
                    sRet = ToRoundDecUp(dcWrk, shDigits)

                Case KIND_ROUND_DOWN
                    sRet = ToRoundDecDown(dcWrk, shDigits)

                Case Else
                    sRet = dcWrk

                    ''Nothing

            End Select

        Catch ex As Exception
            sRet = dcRetVal

        Finally

        End Try

        Return sRet

    End Function

    ''' <summary>
    ''' Double version of ToDec. When both parses fail, dcWrk keeps the 0 that TryParse wrote, and
    ''' the rounding step then replaces sRet with that 0, so bad text gives 0 instead of dbRetVal.
    ''' </summary>
    Public Function ToDbl(sNum As String, Optional dbRetVal As Double = 0, Optional shRoundKind As Short = KIND_ROUND_EMPTY,
                          Optional shDigits As Short = -1) As Double

        Dim sRet As Double = dbRetVal
        Dim bOK As Boolean

        Try
            If sNum Is Nothing OrElse sNum.Trim() = "" Then
                Exit Try
            End If

            sNum = sNum.Trim()

            Dim dcWrk As Double = 0
            bOK = Double.TryParse(sNum, dcWrk)

            If Not bOK Then
                Try
                    dcWrk = System.Convert.ToDouble(sNum)
                Catch ex As Exception
                    sRet = dbRetVal
                End Try
            End If

            Select Case shRoundKind
                Case KIND_ROUND
                    sRet = ToRoundDbl(dcWrk, shDigits)

                Case KIND_ROUND_UP
                    sRet = ToRoundDblUp(dcWrk, shDigits)

                Case KIND_ROUND_DOWN
                    sRet = ToRoundDblDown(dcWrk, shDigits)

                Case Else
                    sRet = dcWrk

                    ''Nothing

            End Select

        Catch ex As Exception
            sRet = dbRetVal

        Finally

        End Try

        Return sRet

    End Function

    ''' <summary>
    ''' Single version of ToDec with the same flow; rounding goes through SingleRound by way of the
    ''' ToRoundSng* wrappers.
    ''' </summary>
    Public Function ToSng(sNum As String, Optional sgRetVal As Single = 0, Optional shRoundKind As Short = KIND_ROUND_EMPTY,
                          Optional shDigits As Short = -1) As Single

        Dim sRet As Single = sgRetVal
        Dim bOK As Boolean

        Try
            If sNum Is Nothing OrElse sNum.Trim() = "" Then
                Exit Try
            End If

            Dim dbWrk As Single = 0

            sNum = sNum.Trim()

            bOK = Single.TryParse(sNum, dbWrk)

            If Not bOK Then
                Try
                    dbWrk = System.Convert.ToSingle(sNum)
                Catch ex As Exception
                    sRet = sgRetVal
                End Try
            End If

            Select Case shRoundKind
                Case KIND_ROUND
                    sRet = ToRoundSng(dbWrk, shDigits)

                Case KIND_ROUND_UP
                    sRet = ToRoundSngUp(dbWrk, shDigits)

                Case KIND_ROUND_DOWN
                    sRet = ToRoundSngDown(dbWrk, shDigits)

                Case Else
                    sRet = dbWrk

                    ''Nothing
            End Select

        Catch ex As Exception
            sRet = sgRetVal

        Finally

        End Try

        Return sRet

    End Function

    ''' <summary>
    ''' Byte.TryParse rejects negative and out-of-range text, so "-1" or "300" returns btRetVal.
    ''' Text with a "." goes through DecToByte, whose fallback is its default 0, so "-1.5" gives 0.
    ''' </summary>
    Public Function ToByte(sNum As String, Optional btRetVal As Byte = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Byte

        Dim sRtn As Byte = btRetVal
        Dim bRet As Boolean

        Try
            If sNum Is Nothing OrElse sNum.Trim() = "" Then
                Exit Try
            End If

            sNum = sNum.Trim()

            Dim iNum As Integer

            iNum = sNum.IndexOf(".")

            If iNum < 0 Then
                bRet = Byte.TryParse(sNum, sRtn)
                If bRet Then
                    Exit Try

                Else
                    Try
                        sRtn = System.Convert.ToByte(sNum)

                    Catch ex As Exception
                        sRtn = btRetVal

                    End Try

                    Exit Try

                End If

            Else
                Dim dcRet As Decimal = ToDec(sNum, , shRoundKind)
                sRtn = DecToByte(dcRet, , shRoundKind)

                Exit Try

            End If

        Catch ex As Exception
            sRtn = btRetVal

        Finally

        End Try

        Return sRtn

    End Function

    ''' <summary>
    ''' Rounds with the chosen kind at 0 digits and then converts; Decimal.ToInt16 itself truncates
    ''' toward zero, so KIND_ROUND_EMPTY turns 7.9 into 7. A zero input returns 0 at once, whatever
    ''' shRetVal is. Values outside the Int16 range fail all three conversions and return shRetVal:
    ''' 32767.6 with KIND_ROUND becomes 32768, which returns shRetVal.
    ''' </summary>
    Public Function DecToShort(dcValue As Decimal, Optional shRetVal As Short = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Short

        Dim iRtn As Short = 0
        If dcValue = 0 Then
            Return iRtn

        End If

        Dim dc As Decimal = 0
        Select Case shRoundKind
            Case KIND_ROUND
                dc = ToRoundDec(dcValue, 0)
            Case KIND_ROUND_UP
                dc = ToRoundDecUp(dcValue, 0)
            Case KIND_ROUND_DOWN
                dc = ToRoundDecDown(dcValue, 0)
            Case Else
                dc = dcValue
        End Select

        Try
            iRtn = Decimal.ToInt16(dc)

        Catch ex As Exception
            Try
                iRtn = Convert.ToInt16(dc)
            Catch ex2 As Exception
                Try

                    If Not Short.TryParse(dc.ToString, iRtn) Then
                        iRtn = shRetVal
                    End If
                Catch ex3 As Exception
                    iRtn = shRetVal
                End Try
            End Try
        End Try

        Return iRtn

    End Function

    ''' <summary>
    ''' Int32 version of DecToShort: round at 0 digits, convert, and return iRetVal when the value
    ''' is outside the Int32 range.
    ''' </summary>
    Public Function DecToInt(dcValue As Decimal, Optional iRetVal As Integer = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Integer

        Dim iRtn As Integer = 0

        If dcValue = 0 Then
            Return iRtn
        End If

        Dim dc As Decimal = 0
        Select Case shRoundKind
            Case KIND_ROUND
                dc = ToRoundDec(dcValue, 0)
            Case KIND_ROUND_UP
                dc = ToRoundDecUp(dcValue, 0)
            Case KIND_ROUND_DOWN
                dc = ToRoundDecDown(dcValue, 0)
            Case Else
                dc = dcValue
        End Select

        Try
            iRtn = Decimal.ToInt32(dc)

        Catch ex As Exception
            Try
                iRtn = Convert.ToInt32(dc)
            Catch ex2 As Exception
                Try
                    If Not Int32.TryParse(dc.ToString, iRtn) Then
                        iRtn = iRetVal
                    End If
                Catch ex3 As Exception
                    iRtn = iRetVal
                End Try
            End Try
        End Try

        Return iRtn

    End Function

    ''' <summary>
    ''' Int64 version of DecToShort: same rounding and fallback chain, ending in lRetVal on
    ''' overflow.
    ''' </summary>
    Public Function DecToLng(dcValue As Decimal, Optional lRetVal As Long = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Long

        Dim iRtn As Long = 0

        If dcValue = 0 Then
            Return iRtn
        End If

        Dim dc As Decimal = 0
        Select Case shRoundKind
            Case KIND_ROUND
                dc = ToRoundDec(dcValue, 0)
            Case KIND_ROUND_UP
                dc = ToRoundDecUp(dcValue, 0)
            Case KIND_ROUND_DOWN
                dc = ToRoundDecDown(dcValue, 0)
            Case Else
                dc = dcValue
        End Select

        Try
            iRtn = Decimal.ToInt64(dc)

        Catch ex As Exception
            Try
                iRtn = Convert.ToInt64(dc)
            Catch ex2 As Exception
                Try

                    If Not Int64.TryParse(dc.ToString, iRtn) Then
                        iRtn = lRetVal
                    End If
                Catch ex3 As Exception
                    iRtn = lRetVal
                End Try
            End Try
        End Try

        Return iRtn

    End Function

    ''' <summary>
    ''' Byte version of DecToShort; negative values or values above 255 after rounding fail every
    ''' conversion and return btRetVal.
    ''' </summary>
    Public Function DecToByte(dcValue As Decimal, Optional btRetVal As Byte = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Byte

        Dim btRtn As Byte = 0

        If dcValue = 0 Then
            Return btRtn
        End If

        Dim dc As Decimal = 0
        Select Case shRoundKind
            Case KIND_ROUND
                dc = ToRoundDec(dcValue, 0)
            Case KIND_ROUND_UP
                dc = ToRoundDecUp(dcValue, 0)
            Case KIND_ROUND_DOWN
                dc = ToRoundDecDown(dcValue, 0)
            Case Else
                dc = dcValue
        End Select

        Try
            btRtn = Decimal.ToByte(dc)

        Catch ex As Exception
            Try
                btRtn = Convert.ToByte(dc)
            Catch ex2 As Exception
                Try
                    If Not Byte.TryParse(dc.ToString, btRtn) Then
                        btRtn = btRetVal
                    End If
                Catch ex3 As Exception
                    btRtn = btRetVal
                End Try
            End Try
        End Try

        Return btRtn

    End Function

    ''' <summary>
    ''' double→short
    ''' </summary>
    ''' <param name="dbValue"></param>
    ''' <param name="shRetVal"></param>
    ''' <param name="shRoundKind"></param>
    ''' <returns></returns>
    Public Function DblToShort(dbValue As Double, Optional shRetVal As Short = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Short

        ' Convert.ToInt16 on a Double rounds to the nearest even value, so with KIND_ROUND_EMPTY
        ' 2.5 gives 2. An out-of-range value goes to ToShort on its text, which has no "." for
        ' whole values like "40000" and returns 0, and this 0 is what comes back instead of
        ' shRetVal.
        Dim iRtn As Short = 0
        If dbValue = 0 Then
            Return iRtn
        End If

        Dim dc As Double = 0

        Select Case shRoundKind
            Case KIND_ROUND
                dc = ToRoundDbl(dbValue, 0)
            Case KIND_ROUND_UP
                dc = ToRoundDblUp(dbValue, 0)
            Case KIND_ROUND_DOWN
                dc = ToRoundDblDown(dbValue, 0)
            Case Else
                dc = dbValue
        End Select

        Try
            iRtn = Convert.ToInt16(dc)

        Catch ex As Exception
            Try
                iRtn = ToShort(dc.ToString, 0)
            Catch ex2 As Exception
                iRtn = shRetVal
            End Try
        End Try

        Return iRtn

    End Function

    ''' <summary>
    ''' double→int
    ''' </summary>
    ''' <param name="dbValue"></param>
    ''' <param name="iRetVal"></param>
    ''' <param name="shRoundKind"></param>
    ''' <returns></returns>
    Public Function DblToInt(dbValue As Double, Optional iRetVal As Integer = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Integer

        ' Int32 version of DblToShort: rounded by kind, then converted with banker's rounding;
        ' overflow falls back to ToInt on the value's text.
        Dim iRtn As Integer = 0
        If dbValue = 0 Then
            Return iRtn
        End If

        Dim dc As Double = 0

        Select Case shRoundKind
            Case KIND_ROUND
                dc = ToRoundDbl(dbValue, 0)
            Case KIND_ROUND_UP
                dc = ToRoundDblUp(dbValue, 0)
            Case KIND_ROUND_DOWN
                dc = ToRoundDblDown(dbValue, 0)
            Case Else
                dc = dbValue
        End Select

        Try
            iRtn = Convert.ToInt32(dc)

        Catch ex As Exception
            Try

                iRtn = ToInt(dc.ToString, 0)
            Catch ex2 As Exception
                iRtn = iRetVal
            End Try
        End Try

        Return iRtn

    End Function

    ''' <summary>
    ''' double→long
    ''' </summary>
    ''' <param name="dbValue"></param>
    ''' <param name="lRetVal"></param>
    ''' <param name="shRoundKind"></param>
    ''' <returns></returns>
    Public Function DblToLng(dbValue As Double, Optional lRetVal As Long = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Long

        ' Int64 version of DblToShort, with ToLng on the value's text as the fallback.
        Dim iRtn As Long = 0
        If dbValue = 0 Then
            Return iRtn
        End If

        Dim dc As Double = 0

        Select Case shRoundKind
            Case KIND_ROUND
                dc = ToRoundDbl(dbValue, 0)
            Case KIND_ROUND_UP
                dc = ToRoundDblUp(dbValue, 0)
            Case KIND_ROUND_DOWN
                dc = ToRoundDblDown(dbValue, 0)
            Case Else
                dc = dbValue
        End Select

        Try
            iRtn = Convert.ToInt64(dc)

        Catch ex As Exception
            Try
                iRtn = ToLng(dc.ToString, 0)
            Catch ex2 As Exception
                iRtn = lRetVal
            End Try
        End Try

        Return iRtn

    End Function

    ''' <summary>
    ''' single→short
    ''' </summary>
    ''' <param name="sgValue"></param>
    ''' <param name="shRetVal"></param>
    ''' <param name="shRoundKind"></param>
    ''' <returns></returns>
    Public Function SngToShort(sgValue As Single, Optional shRetVal As Short = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Short

        ' Single version of DblToShort; rounding goes through SingleRound, which works in Double,
        ' before Convert.ToInt16.
        Dim iRtn As Short = 0
        If sgValue = 0 Then
            Return iRtn
        End If

        Dim dc As Single = 0

        Select Case shRoundKind
            Case KIND_ROUND
                dc = ToRoundSng(sgValue, 0)
            Case KIND_ROUND_UP
                dc = ToRoundSngUp(sgValue, 0)
            Case KIND_ROUND_DOWN
                dc = ToRoundSngDown(sgValue, 0)
            Case Else
                dc = sgValue
        End Select

        Try
            iRtn = Convert.ToInt16(dc)

        Catch ex As Exception
            Try
                iRtn = ToShort(dc.ToString, 0)
            Catch ex2 As Exception
                iRtn = shRetVal
            End Try
        End Try

        Return iRtn

    End Function

    ''' <summary>
    ''' single→int
    ''' </summary>
    ''' <param name="sgValue"></param>
    ''' <param name="iRetVal"></param>
    ''' <param name="shRoundKind"></param>
    ''' <returns></returns>
    Public Function SngToInt(sgValue As Single, Optional iRetVal As Integer = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Integer

        ' Single to Int32 along the same path as SngToShort, with ToInt on the text as the
        ' fallback.
        Dim iRtn As Integer = 0
        If sgValue = 0 Then
            Return iRtn
        End If

        Dim dc As Single = 0

        Select Case shRoundKind
            Case KIND_ROUND
                dc = ToRoundSng(sgValue, 0)
            Case KIND_ROUND_UP
                dc = ToRoundSngUp(sgValue, 0)
            Case KIND_ROUND_DOWN
                dc = ToRoundSngDown(sgValue, 0)
            Case Else
                dc = sgValue
        End Select

        Try
            iRtn = Convert.ToInt32(dc)

        Catch ex As Exception
            Try

                iRtn = ToInt(dc.ToString, 0)
            Catch ex2 As Exception
                iRtn = iRetVal
            End Try
        End Try

        Return iRtn

    End Function

    ''' <summary>
    ''' single→long
    ''' </summary>
    ''' <param name="sgValue"></param>
    ''' <param name="lRetVal"></param>
    ''' <param name="shRoundKind"></param>
    ''' <returns></returns>
    Public Function SngToLng(sgValue As Single, Optional lRetVal As Long = 0, Optional shRoundKind As Short = KIND_ROUND_DOWN) As Long

        ' Single to Int64 along the same path as SngToShort, with ToLng on the text as the
        ' fallback.
        Dim iRtn As Long = 0
        If sgValue = 0 Then
            Return iRtn
        End If

        Dim dc As Single = 0

        Select Case shRoundKind
            Case KIND_ROUND
                dc = ToRoundSng(sgValue, 0)
            Case KIND_ROUND_UP
                dc = ToRoundSngUp(sgValue, 0)
            Case KIND_ROUND_DOWN
                dc = ToRoundSngDown(sgValue, 0)
            Case Else
                dc = sgValue
        End Select

        Try
            iRtn = Convert.ToInt64(dc)

        Catch ex As Exception
            Try
                iRtn = ToLng(dc.ToString, 0)
            Catch ex2 As Exception
                iRtn = lRetVal
            End Try
        End Try

        Return iRtn

    End Function


    ''' <summary>
    ''' Rounds half away from zero at shDigits places: it scales by 10^shDigits in Decimal, then
    ''' takes floor(x + 0.5) for positive values or ceiling(x - 0.5) otherwise, working in Double.
    ''' Because the scaling is done in Decimal, 1.005 at 2 digits becomes exactly 100.5, which
    ''' rounds to 101, giving 1.01. Negative digits return the value unchanged, and -2.5 at 0 digits
    ''' gives -3.
    ''' </summary>
    Public Function ToRoundDec(dcValue As Decimal, Optional shDigits As Short = 0) As Decimal

        Dim dcRtn As Decimal
        If shDigits >= 0 Then
            Dim dSJouCnt As Decimal
            dSJouCnt = New Decimal(System.Math.Pow(10, shDigits))
            If dcValue > 0 Then
                ' The Decimal result is built from a Double, so it keeps only about 15 significant
                ' digits.
                dcRtn = New Decimal(System.Math.Floor((CDbl((dcValue * dSJouCnt))) + 0.5) / CDbl(dSJouCnt))
            Else
                dcRtn = New Decimal(System.Math.Ceiling((CDbl((dcValue * dSJouCnt))) - 0.5) / CDbl(dSJouCnt))
            End If
        Else
            dcRtn = dcValue
        End If
        Return dcRtn

    End Function

    ''' <summary>
    ''' Rounds away from zero: ceiling for positive values and floor otherwise, all in Decimal, so
    ''' 1.21 at 1 digit gives 1.3 and -1.21 gives -1.3.
    ''' </summary>
    Public Function ToRoundDecUp(dcValue As Decimal, Optional shDigits As Short = 0) As Decimal

        Dim dcRtn As Decimal = 0D
        If shDigits >= 0 Then
            Dim dSJouCnt As Decimal
            dSJouCnt = New Decimal(System.Math.Pow(10, shDigits))
            If (dcValue > 0) Then
                dcRtn = (System.Math.Ceiling((dcValue * dSJouCnt)) / dSJouCnt)
            Else
                dcRtn = (System.Math.Floor((dcValue * dSJouCnt)) / dSJouCnt)
            End If
        Else
            dcRtn = dcValue
        End If

        Return dcRtn

    End Function

    ''' <summary>
    ''' Truncates toward zero: floor for positive values and ceiling otherwise, so 1.29 at 1 digit
    ''' gives 1.2 and -1.29 gives -1.2.
    ''' </summary>
    Public Function ToRoundDecDown(dcValue As Decimal, Optional shDigits As Short = 0) As Decimal

        Dim dcRtn As Decimal = 0D
        If shDigits >= 0 Then
            Dim dSJouCnt As Decimal
            dSJouCnt = New Decimal(System.Math.Pow(10, shDigits))
            If (dcValue > 0) Then
                dcRtn = (System.Math.Floor((dcValue * dSJouCnt)) / dSJouCnt)
            Else
                dcRtn = (System.Math.Ceiling((dcValue * dSJouCnt)) / dSJouCnt)
            End If
        Else
            dcRtn = dcValue
        End If

        Return dcRtn

    End Function


    ''' <summary>
    ''' Same half-away-from-zero rule as ToRoundDec, but the scaling is done in Double: 1.005 * 100
    ''' is 100.49999999999999 in binary, so 1.005 at 2 digits gives 1.0 here, while ToRoundDec gives
    ''' 1.01.
    ''' </summary>
    Public Function ToRoundDbl(dbValue As Double, Optional shDigits As Short = 0) As Double

        Dim dbRtn As Double
        If shDigits >= 0 Then
            Dim dSJouCnt As Double
            dSJouCnt = System.Math.Pow(10, shDigits)
            If (dbValue > 0) Then
                dbRtn = System.Math.Floor(((dbValue * dSJouCnt) + 0.5)) / dSJouCnt
            Else
                dbRtn = System.Math.Ceiling(((dbValue * dSJouCnt) - 0.5)) / dSJouCnt
            End If
        Else
            dbRtn = dbValue
        End If
        Return dbRtn

    End Function

    ''' <summary>
    ''' Away-from-zero rounding in Double; binary error in the scaled value can push it up one step,
    ''' for example when a value a little above a whole number is stored just above it.
    ''' </summary>
    Public Function ToRoundDblUp(dbValue As Double, Optional shDigits As Short = 0) As Double

        Dim dbRtn As Double = 0.0R
        If shDigits >= 0 Then
            Dim dSJouCnt As Double
            dSJouCnt = System.Math.Pow(10, shDigits)
            If (dbValue > 0) Then
                dbRtn = (System.Math.Ceiling((dbValue * dSJouCnt)) / dSJouCnt)
            Else
                dbRtn = (System.Math.Floor((dbValue * dSJouCnt)) / dSJouCnt)
            End If
        Else
            dbRtn = dbValue
        End If

        Return dbRtn

    End Function

    ''' <summary>
    ''' Truncation toward zero in Double, where binary error shows up: 0.29 * 100 is
    ''' 28.999999999999996, so 0.29 at 2 digits gives 0.28.
    ''' </summary>
    Public Function ToRoundDblDown(dbValue As Double, Optional shDigits As Short = 0) As Double

        Dim dbRtn As Double = 0.0R

        If shDigits >= 0 Then
            Dim dSJouCnt As Double
            dSJouCnt = System.Math.Pow(10, shDigits)
            If (dbValue > 0) Then
                dbRtn = (System.Math.Floor((dbValue * dSJouCnt)) / dSJouCnt)
            Else
                dbRtn = (System.Math.Ceiling((dbValue * dSJouCnt)) / dSJouCnt)
            End If
        Else
            dbRtn = dbValue
        End If

        Return dbRtn

    End Function

    ''' <summary>
    ''' Single rounding done through SingleRound in Double, as are the next two wrappers.
    ''' </summary>
    Public Function ToRoundSng(sgValue As Single, Optional shDigits As Short = 0) As Single

        Return SingleRound(sgValue, shDigits, KIND_ROUND)

    End Function

    Public Function ToRoundSngUp(sgValue As Single, Optional shDigits As Short = 0) As Single

        Return SingleRound(sgValue, shDigits, KIND_ROUND_UP)

    End Function

    ''' <summary>
    ''' The parameter is Double, and it is narrowed to Single when passed to SingleRound.
    ''' </summary>
    Public Function ToRoundSngDown(sgValue As Double, Optional shDigits As Short = 0) As Single

        Return SingleRound(sgValue, shDigits, KIND_ROUND_DOWN)

    End Function

    ''' <summary>
    ''' Widens the Single to Double, rounds with the Double helper for the chosen kind, and narrows
    ''' the result back. Widening keeps the Single's binary error: 2.675F is 2.67499995231628 as a
    ''' Double, so KIND_ROUND at 2 digits gives 2.67.
    ''' </summary>
    Private Function SingleRound(sgValue As Single, shDigits As Short, Optional shKindRound As Short = KIND_ROUND_EMPTY) As Single

        ''四捨五入・単精度用
        Dim sgRtn As Single = 0
        Dim dbVal As Double = 0

        Try
            dbVal = CDbl(sgValue)
        Catch ex As Exception
            Try
                dbVal = sgValue
            Catch ex2 As Exception
                sgRtn = sgValue
            End Try
        End Try

        Dim dbRet As Double = 0
        Select Case shKindRound
            Case KIND_ROUND
                dbRet = ToRoundDbl(dbVal, shDigits)

            Case KIND_ROUND_UP
                dbRet = ToRoundDblUp(dbVal, shDigits)

            Case KIND_ROUND_DOWN
                dbRet = ToRoundDblDown(dbVal, shDigits)

            Case Else
                dbRet = dbVal

        End Select

        Try
            ' The same narrowing is attempted twice, and the original value is returned if both
            ' attempts throw.
            sgRtn = CSng(dbRet)
        Catch ex As Exception
            Try
                sgRtn = CSng(dbRet)
            Catch ex2 As Exception
                sgRtn = sgValue
            End Try
        End Try

        Return sgRtn

    End Function

    ''' <summary>
    ''' Reads a value named Name from HKEY_CURRENT_USER\Software\SubKeyName, opened read-only;
    ''' SubKeyName may hold a nested path such as "A\B". A missing key, a missing value or any error
    ''' returns Nothing.
    ''' </summary>
    Public Function GetRegist(SubKeyName As String, Name As String) As Object
        Dim cuKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software")
        Dim reg As Microsoft.Win32.RegistryKey
        Try
            ''キーを開く
            reg = cuKey.OpenSubKey(SubKeyName)
            If reg IsNot Nothing Then

                ''読み込む
                Dim val As Object
                val = reg.GetValue(Name)

                ''閉じる
                Return val
            Else
                Return Nothing

            End If

        Catch ex As Exception
            Return Nothing

        Finally
            ' Finally runs after each Return in the Try, so both keys are closed on every path
            ' through the Try.
            If reg IsNot Nothing Then
                reg.Close()

            End If
            If cuKey IsNot Nothing Then
                cuKey.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Writes Value under HKEY_CURRENT_USER\Software\SubKeyName, creating any missing keys;
    ''' SetValue picks the registry type from the object's type, such as text or a 32-bit number. It
    ''' returns True after the write, or False on any error.
    ''' </summary>
    Public Function SetRegist(SubKeyName As String, Name As String, Value As Object) As Boolean

        Dim cuKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software")
        Dim reg As Microsoft.Win32.RegistryKey
        Try
            ''キーを開く
            reg = cuKey.CreateSubKey(SubKeyName)
            If reg IsNot Nothing Then

                ''値を書き込む
                reg.SetValue(Name, Value)

                ''閉じる
                Return True
            Else
                Return False

            End If

        Catch ex As Exception
            Return False

        Finally
            If reg IsNot Nothing Then
                reg.Close()

            End If
            If cuKey IsNot Nothing Then
                cuKey.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Recursively copies all values, with their registry types, and all subkeys from Org into Des;
    ''' Des must be writable. Environment-variable names in expandable strings are copied as stored,
    ''' not expanded. It returns False when a source subkey cannot be opened or a destination subkey
    ''' cannot be created.
    ''' </summary>
    Public Function CopyRegist(Des As Microsoft.Win32.RegistryKey, Org As Microsoft.Win32.RegistryKey) As Boolean
        Dim bOK As Boolean = True

        ''Valueをコピー
        For Each valName As String In Org.GetValueNames()
            Des.SetValue(valName, Org.GetValue(valName, Nothing, Microsoft.Win32.RegistryValueOptions.DoNotExpandEnvironmentNames), Org.GetValueKind(valName))
        Next
        ''再帰的にコピー
        For Each keyName As String In Org.GetSubKeyNames()
            ' Each source subkey is opened read-only and closed after its copy, so open handles
            ' grow only with the nesting depth.
            Dim orgKey As Microsoft.Win32.RegistryKey = Org.OpenSubKey(keyName, False)
            If orgKey Is Nothing Then
                Return False
            End If

            Dim desKey As Microsoft.Win32.RegistryKey = Des.CreateSubKey(keyName)
            If desKey Is Nothing Then
                orgKey.Close()
                Return False
            End If

            ' The recursive call copies the whole subtree before this level moves on to the next
            ' sibling key.
            bOK = modCalveTiaV10.CopyRegist(desKey, orgKey)
            orgKey.Close()
            desKey.Close()

            If Not bOK Then
                Exit For
            End If
        Next
        ''失敗したらコピー先を削除する
        If Not bOK Then
            ' After a failed child copy, the loop has stopped and Des gets DeleteSubKeyTree with
            ' an empty name; the two early Return False paths do not reach this step.
            Des.DeleteSubKeyTree("")
        End If
        'すべて正常にコピーできた
        Return bOK
    End Function


    ''' <summary>
    ''' Busy-waits until WaitSeconds have passed on the wall clock. With Flg 0 it pumps window
    ''' messages on every pass, which keeps the UI responsive but lets event handlers run again in
    ''' the middle of the caller's code; any other Flg spins without pumping and keeps a CPU core
    ''' busy.
    ''' </summary>
    Public Sub Wait(WaitSeconds As Double, Optional Flg As Short = 0)
        ''指定する秒数待機する
        Dim first As DateTime = DateTime.Now
        Dim sec As Double = 0
        While sec < WaitSeconds
            Dim second As DateTime = DateTime.Now
            sec = (second - first).TotalSeconds
            If Flg = 0 Then
                Application.DoEvents()
            End If
        End While

    End Sub

    ''' <summary>
    ''' Replaces every single quote with Md, which by default doubles it for a SQL string literal:
    ''' "O'Brien" becomes "O''Brien". Null returns Nothing.
    ''' </summary>
    Public Function GetStrSql(Dt As String, Optional Md As String = "''") As String
        ''SQL文作成時のメタ文字の処理

        If Dt Is Nothing Then Return Nothing
        Return Dt.Replace("'", Md)

    End Function

    ''' <summary>
    ''' Substring by display columns with a 1-based start, where a character counts 2 when
    ''' IsHalfChar is False for it. Half of a wide character at either edge becomes a space: "aあb"
    ''' from 2 for 2 gives "あ", "あb" from 2 for 2 gives " b", and "aあ" from 1 for 2 gives "a ".
    ''' </summary>
    Public Function MidA(Dt As String, SPos As Integer, Optional ln As Integer = -1) As String
        ''Mid関数（文字列の取り出し）全角半角混在対応

        Dim LpIdx As Integer          ''ループ変数
        Dim Rtn As String           ''戻り値格納域
        Dim bFlg As Boolean         ''全角判定フラグ

        ' A length of -1 means up to the end; longer lengths are clamped to the columns left after
        ' SPos.
        If ln = -1 Then ln = LenA(Dt) - SPos + 1                                   ''長さ省略時は末尾まで
        If ln > LenA(Dt) - SPos + 1 Then ln = LenA(Dt) - SPos + 1                  ''指定長さが文字列長より長い場合は、末尾に合わせる
        ' A start past the last column or below 1, or a length of 0, returns "".
        If LenA(Dt) < SPos Or SPos < 1 Or ln = 0 Then Return ""     '取得文字数がない場合は空文字列を返す

        Dim ibCnt As Integer      ''バイト数でカウント用
        Dim lpB As Integer          '取得文字のバイト数

        Rtn = ""
        ibCnt = 1
        lpB = 0
        For LpIdx = 1 To Dt.Length
            If IsHalfChar(Dt.Substring(LpIdx - 1, 1)) Then bFlg = False Else bFlg = True
            ' ibCnt passing SPos while nothing has been taken means the start fell on the second
            ' half of a wide character, so a space fills that column.
            If Rtn = "" And ibCnt > SPos Then Rtn = " " : lpB = lpB + 1      '半角・全角の関係で、スタート位置が文字列途中になった場合
            If ibCnt >= SPos And ibCnt <= SPos + ln - 1 Then
                ' A wide character that starts on the last wanted column would spill one column
                ' past the range, so a space is taken in its place.
                If bFlg And ibCnt + 2 = SPos + ln + 1 Then
                    '                       全角かつBの場合次が2バイト⇒空白追加
                    Rtn += " " : lpB += 1
                Else
                    Rtn = Rtn + Dt.Substring(LpIdx - 1, 1) : lpB = lpB + IIf(bFlg, 2, 1)
                End If
            End If                      ' 指定位置から指定長の範囲内ならバッファに取得文字を追加
            ' ibCnt is the column where the next character starts, moving by 2 for wide characters
            ' and 1 for narrow ones.
            If bFlg = False Then ibCnt = ibCnt + 1 Else ibCnt = ibCnt + 2
            '             2バイトチェック（全角なら２バイト進める）
        Next
        ' Adds a single space when the columns taken fall short of ln.
        If lpB < ln Then Rtn += " "             ''半角･全角の関係で取得バイト数不足
        Return Rtn

    End Function

    ''' <summary>
    ''' Counts display columns by calling IsHalfChar on each character: 1 for narrow and 2
    ''' otherwise, so "aあ" gives 3.
    ''' </summary>
    Public Function LenA(tmp As String) As Integer
        ''文字列長を取得（全角半角混在）

        LenA = 0
        For i As Integer = 1 To tmp.Length
            Select Case IsHalfChar(tmp.Substring(i - 1, 1))
                Case True : LenA = LenA + 1
                Case False : LenA = LenA + 2
            End Select
        Next
    End Function

    ''' <summary>
    ''' First n display columns, with the same edge handling as MidA.
    ''' </summary>
    Public Function LeftA(Dt As String, n As Integer) As String
        ''左側切り出し（指定数の左側文字列を返す）
        Return MidA(Dt, 1, n)

    End Function

    ''' <summary>
    ''' Appends ln spaces and keeps the first ln columns, so the text is left-aligned and padded or
    ''' cut to width: "ab" with 4 gives "ab  ".
    ''' </summary>
    Public Function RightSpace(st As String, ln As Integer) As String
        '''右側に半角スペース埋め
        Return LeftA(st & "".PadLeft(ln), ln)

    End Function

    ''' <summary>
    ''' Prepends ln spaces and keeps the last ln columns, so the text is right-aligned: "ab" with 4
    ''' gives "  ab".
    ''' </summary>
    Public Function LeftSpace(st As String, ln As Integer) As String
        '''左側に半角スペース埋め
        Return RightA("".PadLeft(ln) & st, ln)

    End Function

    Public Function RightA(Dt As String, n As Integer) As String
        ''右側切り出し（指定数の右側文字列を返す）

        Dim SPos As Integer               ''開始位置

        ' The start column is the width minus n plus 1: "abcd" with n 2 starts at 3 and gives
        ' "cd". When n is the full width or more, the whole string is returned.
        SPos = LenA(Dt) - n + 1
        If SPos > 0 Then Return MidA(Dt, SPos, n) Else Return Dt

    End Function

    Public Function GetTempDir() As String
        '一時ディレクトリのパスを取得する
        Return System.IO.Path.GetTempPath()

    End Function

    ''' <summary>
    ''' Null or blank text counts as in range. Otherwise the trimmed text is converted with CDec and
    ''' checked against inclusive bounds, so " 5 " with 1 to 10 is True and "11" is False.
    ''' Non-numeric text makes CDec throw, and nothing here catches it.
    ''' </summary>
    Public Function IsRange(Txt As String, Min As Short, Max As Short) As Boolean
        ''文字列の数値がMax以下Min〜なら真

        If Txt Is Nothing Then Txt = "" Else Txt = Txt.Trim
        If Txt = "" Then Return True
        If Min <= CDec(Txt) And CDec(Txt) <= Max Then Return True
        Return False

    End Function

    ''' <summary>
    ''' Accepts "H:MM", "HH:MM", " H:MM" and three- or four-digit forms with no colon, where Like
    ''' "#" matches one digit, and on success rewrites FrontTime as two-digit "mm:ss" text: "905"
    ''' becomes "09:05" and "7:30" becomes "07:30". FrontTime is changed only when the result is
    ''' True.
    ''' </summary>
    Public Function IsTime(ByRef FrontTime As String) As Boolean
        ''時刻を正規化する FrontTimeの００文字目が空白の場合0に置き換える 時刻でない場合Flase 時刻の場合正規化して並び替え値を返す True

        Dim TestTime As String = FrontTime      '
        If TestTime Like "##:##" Then
        ElseIf TestTime Like "#:##" Then
        ElseIf TestTime Like " #:##" Then
        ElseIf TestTime Like "####" Then
            ' Four digits split as two and two ("1234" gives "12:34"); three digits put the first
            ' one alone before the colon ("905" gives "9:05").
            TestTime = TestTime.Substring(0, 2) + ":" + TestTime.Substring(2, 2)
        ElseIf TestTime Like "###" Then
            TestTime = TestTime.Substring(0, 1) + ":" + TestTime.Substring(1, 2)
        ElseIf TestTime Like " ###" Then
            TestTime = TestTime.Substring(0, 2) + ":" + TestTime.Substring(2, 2)
        Else
            Return False
        End If
        Try
            ' Prefixing "00:" makes the parser read the two fields as minutes and seconds, so the
            ' first field may go up to 59: "25:00" returns True as "25:00", while "60:00" fails to
            ' parse and returns False.
            TestTime = DateTime.Parse("00:" + TestTime.Trim).ToString("mm:ss")
        Catch
            Return False
        End Try
        FrontTime = TestTime
        Return True     '時刻である、FrontTimeを並び替え用時刻にして真を返す
    End Function

    Public Function ToSjis(tmp As String) As String

        ' Widens narrow characters with StrConv in the same way as ToWideChar; no change of byte
        ' encoding takes place.
        Return StrConv(tmp, VbStrConv.Wide)

    End Function

End Module
