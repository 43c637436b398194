''' <summary>
''' The jobs of the program's one window, each through frmMain as it is shown, filled and clicked.
''' </summary>
Public Class frmMainTests
    Implements IDisposable

    ''' <summary>
    ''' Every test table is written in Shift-JIS, and the plain copied file is compared byte for
    ''' byte in it.
    ''' </summary>
    Private Shared ReadOnly ShiftJis As Encoding = Encoding.GetEncoding("Shift-JIS")

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own shown form and two new
    ''' temporary folders, which Dispose removes.
    ''' </summary>
    Private ReadOnly form As New frmMain
    Private ReadOnly source As String = NewFolder(Path.GetTempPath())
    Private ReadOnly output As String = NewFolder(Path.GetTempPath())

    Public Sub New()
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Directory.Delete(source, True)
        Directory.Delete(output, True)
    End Sub

    ''' <summary>Writes a Shift-JIS table of fieldCount fields: a header of names, then the records.</summary>
    Private Shared Sub WriteTable(file As String, fieldCount As Integer)
        IO.File.WriteAllLines(file, Records(fieldCount).Prepend(Table("項目", fieldCount)), ShiftJis)
    End Sub

    ''' <summary>Two records of fieldCount fields: a full one and one whose first field is empty.</summary>
    Private Shared Function Records(fieldCount As Integer) As String()
        ' Substring(3) drops "r1", so for three fields "r1,r2,r3" becomes ",r2,r3": the first
        ' field is empty and the field count stays the same.
        Return {Table("r", fieldCount), "," & Table("r", fieldCount).Substring(3)}
    End Function

    Private Shared Function Table(prefix As String, fieldCount As Integer) As String
        Return String.Join(",", Enumerable.Range(1, fieldCount).Select(Function(i) prefix & i))
    End Function

    ''' <summary>Converts, checks the captions of the message boxes shown and returns their texts.</summary>
    Private Function Convert(sourceText As String, outputText As String, ParamArray captions As String()) As List(Of String)
        form.Controls("txt61Path").Text = sourceText
        form.Controls("txt60Path").Text = outputText
        Dim messages As New List(Of String)
        ' Click returns captions in the order the boxes opened, so a missing, extra or reordered
        ' box fails here; each box's text is read before it is closed.
        Assert.Equal(captions, Click(form, "Btn61to60",
                                     Sub(box)
                                         messages.Add(MessageOf(box))
                                         box.Close()
                                     End Sub))
        Return messages
    End Function

    ''' <summary>The output table keeps the header and the records, each cut to the first fieldCount fields.</summary>
    Private Sub AssertCut(name As String, fieldCount As Integer)
        Dim lines = File.ReadAllLines(Path.Combine(output, name))
        ' Only the header is checked by its width, because header names are numbered from 1 and a
        ' cut keeps the leading ones.
        Assert.Equal(fieldCount, lines(0).Split(","c).Length)
        ' Fields are numbered in order, so Records(82) cut to 79 fields equals Records(79), which
        ' the records must match.
        Assert.Equal(Records(fieldCount), lines.Skip(1))
    End Sub

    <Fact>
    Public Sub StartShowsTheFileVersion()
        Dim version = FileVersionInfo.GetVersionInfo(GetType(frmMain).Assembly.Location)
        ' Only the major, minor and build parts appear in the label.
        Assert.Equal($"Ver. {version.FileMajorPart}.{version.FileMinorPart}.{version.FileBuildPart}", form.Controls("lblVersion").Text)
    End Sub

    <Theory>
    <InlineData("cmdFromFolder", "txt61Path")>
    <InlineData("cmdToFolder", "txt60Path")>
    Public Sub FolderButtonPutsTheChosenFolderInItsField(buttonName As String, fieldName As String)
        ' The folder is made under the Desktop because ChooseFolder looks for it only among the
        ' children of the tree's first node.
        Dim folder = NewFolder(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        Try
            form.Controls(fieldName).Text = "before"
            ' Closing the dialog without a choice acts as a cancel, and the field must keep its
            ' old text.
            Assert.Single(Click(form, buttonName))
            Assert.Equal("before", form.Controls(fieldName).Text)
            Click(form, buttonName, ChooseFolder(folder))
            Assert.Equal(folder, form.Controls(fieldName).Text)
        Finally
            Directory.Delete(folder)
        End Try
    End Sub

    <Fact>
    Public Sub ConvertCutsBothTablesAndCopiesOtherTextFiles()
        ' The record table goes from 52 fields to 49 and the settings table from 82 to 79, while
        ' another .txt file is copied unchanged.
        WriteTable(Path.Combine(source, "大会設定.txt"), 82)
        WriteTable(Path.Combine(source, "記録.txt"), 52)
        Dim other = ShiftJis.GetBytes("自由形,100")
        File.WriteAllBytes(Path.Combine(source, "種目.txt"), other)
        File.WriteAllText(Path.Combine(source, "memo.txt1"), "x")
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(source, "sub")).FullName, "inner.txt"), "x")

        Convert(source, output, "データ変換")

        AssertCut("大会設定.txt", 79)
        AssertCut("記録.txt", 49)
        Assert.Equal(other, File.ReadAllBytes(Path.Combine(output, "種目.txt")))
        ' Only these three names may appear, so neither the .txt1 file nor the subfolder or its
        ' file is carried over.
        Assert.Equal({"大会設定.txt", "種目.txt", "記録.txt"}, Directory.GetFileSystemEntries(output).Select(AddressOf Path.GetFileName).OrderBy(Function(name) name))
    End Sub

    <Theory>
    <InlineData("txt61Path", "Ver.6.1データフォルダを指定してください。")>
    <InlineData("txt60Path", "変換後データ出力先フォルダを指定してください。")>
    Public Sub ConvertWithAnEmptyFieldShowsTheErrorAndWritesNothing(emptyField As String, message As String)
        WriteTable(Path.Combine(source, "記録.txt"), 52)
        ' A field holding only a space counts as empty and gives one error box, and the output
        ' folder must stay empty.
        Assert.Equal({message}, Convert(If(emptyField = "txt61Path", " ", source), If(emptyField = "txt60Path", " ", output), "エラー"))
        Assert.Empty(Directory.GetFileSystemEntries(output))
    End Sub

    <Fact>
    Public Sub ConvertKeepsTheOldRecordFileWhenTheHeaderIsShort()
        ' With 48 header fields the record table gives a format error, the old output file stays
        ' as it was, and the settings table is still converted.
        WriteTable(Path.Combine(source, "記録.txt"), 48)
        WriteTable(Path.Combine(source, "大会設定.txt"), 79)
        File.WriteAllText(Path.Combine(output, "記録.txt"), "old")

        Convert(source, output, "ファイル形式エラー", "データ変換")

        Assert.Equal("old", File.ReadAllText(Path.Combine(output, "記録.txt")))
        AssertCut("大会設定.txt", 79)
    End Sub

    <Fact>
    Public Sub ConvertReadsASourceFileOpenElsewhereAndGoesOnPastALockedOne()
        Dim records = Path.Combine(source, "記録.txt")
        WriteTable(records, 52)
        WriteTable(Path.Combine(source, "大会設定.txt"), 82)
        ' FileShare.Read still lets the conversion open the file for reading, so this run must
        ' succeed.
        Using reader = File.Open(records, FileMode.Open, FileAccess.Read, FileShare.Read)
            Convert(source, output, "データ変換")
        End Using
        AssertCut("記録.txt", 49)

        ' The settings output is deleted so that the check after the locked run proves the
        ' conversion went on and wrote it again.
        File.Delete(Path.Combine(output, "大会設定.txt"))
        ' FileShare.None blocks every other open, so the record file gives a conversion error box
        ' and the run then carries on.
        Using locked = File.Open(records, FileMode.Open, FileAccess.Read, FileShare.None)
            Convert(source, output, "ファイル変換エラー", "データ変換")
        End Using
        AssertCut("大会設定.txt", 79)
    End Sub

    <Fact>
    Public Sub ConvertFromAMissingFolderShowsTheError()
        ' The error text must contain the name of the missing folder.
        Assert.Contains("missing", Convert(Path.Combine(source, "missing"), output, "エラー").Single())
    End Sub

    <Fact>
    Public Sub EndClosesTheWindow()
        Click(form, "cmdEnd")
        Assert.True(form.IsDisposed)
    End Sub

End Class
