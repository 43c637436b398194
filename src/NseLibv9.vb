' Shared helpers for a Windows Forms application: Win32 wrappers that find, raise or pin windows,
' start and wait on processes, read and write INI profiles and read IME composition text; plus
' delimiter field splitting, bit masks, time-string conversion, Shift-JIS byte conversion,
' registry copying, screen lookup, error logging and local IP lookup. The functions share no
' module state and can be called in any order. A few build on each other: Execution takes a
' process name from GetArgv, GetProfile and WriteProfile format their error messages with Sprintf,
' ModifyProfile reads an INI through StripComment and IsSection and writes through WriteProfile,
' and LongToTime lays out digits with FmtTimeStr. Several conversion helpers return 0, "" or False
' on bad input instead of raising.
Imports System.ComponentModel
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Net

Public Module NseLibv9
    ''' <summary>
    ''' Window handles in this module are 32-bit Integers, so callers pass IntPtr values through
    ''' ToInt32; SetWindowPos serves both Execution, to raise a running program, and TopMostWindow.
    ''' </summary>
    Private Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, _
                                            ByVal hWndInsertAfter As Integer, _
                                            ByVal X As Integer, _
                                            ByVal Y As Integer, _
                                            ByVal cx As Integer, _
                                            ByVal cy As Integer, _
                                            ByVal wFlags As Integer) As Integer

    ''' <summary>
    ''' The ANSI profile readers write into a String the caller has already sized to nSize
    ''' characters and return the count copied, which GetProfile uses to cut the buffer.
    ''' </summary>
    Private Declare Function GetProfileString Lib "kernel32" Alias "GetProfileStringA" _
    (ByVal lpAppName As String, _
     ByVal lpKeyName As String, _
     ByVal lpDefault As String, _
     ByVal lpReturnedString As String, _
     ByVal nSize As Integer) As Integer

    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
      (ByVal lpApplicationName As String, _
       ByVal lpKeyName As String, _
       ByVal lpDefault As String, _
       ByVal lpReturnedString As String, _
       ByVal nSize As Integer, _
       ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' The write variants return nonzero on success; WriteProfile hands that Integer back as its
    ''' Boolean result.
    ''' </summary>
    Private Declare Function WriteProfileString Lib "kernel32" Alias "WriteProfileStringA" _
      (ByVal lpszSection As String, _
       ByVal lpszKeyName As String, _
       ByVal lpszString As String) As Integer

    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
      (ByVal lpApplicationName As String, _
       ByVal lpKeyName As String, _
       ByVal lpString As String, _
       ByVal lpFileName As String) As Integer


    ''' <summary>
    ''' GetWindowsDirectory and GetTempPath follow the same pattern: fill a pre-sized buffer and
    ''' return the length written, which the wrappers use to cut off the trailing nulls.
    ''' </summary>
    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" _
    (ByVal lpBuffer As String, _
     ByVal nSize As Integer) As Integer

    ''' <summary>
    ''' GetWindow, GetDesktopWindow and GetWindowText let SearchWindowLow walk the window tree from
    ''' the desktop and read each window's title.
    ''' </summary>
    Private Declare Function GetWindow Lib "user32" (ByVal hwnd As Integer, _
                                                    ByVal wCmd As Integer) As Integer
    Private Declare Function GetDesktopWindow Lib "user32" () As Integer
    Private Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" _
        (ByVal hwnd As Integer, _
         ByVal lpString As String, _
         ByVal cch As Integer) As Integer

    ''' <summary>
    ''' OpenProcess returns 0 when the process cannot be opened; each handle opened in this module
    ''' is passed to CloseHandle afterwards.
    ''' </summary>
    Private Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Integer, _
                                                        ByVal bInheritHandle As Integer, _
                                                        ByVal dwProcessId As Integer) As Integer

    Private Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Integer, _
                                                                ByVal dwMilliseconds As Integer) As Integer


    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' The exit code comes back through the ByRef argument; ActiveProccess compares it with
    ''' STILL_ACTIVE.
    ''' </summary>
    Private Declare Function GetExitCodeProcess Lib "kernel32" _
                       (ByVal hProcess As Integer, _
                        ByRef lpExitCode As Integer) As Integer

    Private Declare Function GetTempPath Lib "kernel32" Alias "GetTempPathA" _
                       (ByVal nBufferLength As Integer, _
                        ByVal lpBuffer As String) As Integer

    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As Integer, _
                            ByRef lpdwProcessId As Integer) As Integer
    'IME制御機能拡張
    'クラス外からフォーム情報を取得する機能を追加
    Private Declare Function ImmGetContext Lib "imm32.dll" Alias "ImmGetContext" _
        (ByVal hwnd As Integer) As Integer
    ''' <summary>
    ''' Each successful ImmGetContext must be paired with ImmReleaseContext on the same window, as
    ''' ImmGetCompStr does.
    ''' </summary>
    Private Declare Function ImmReleaseContext Lib "imm32.dll" Alias "ImmReleaseContext" _
        (ByVal hwnd As Integer, ByVal himc As Integer) As Integer
    'IMECOMPOSITIONを取得する
    Private Declare Function ImmGetCompositionString Lib "imm32.dll" Alias "ImmGetCompositionStringA" _
        (ByVal himc As Integer, ByVal dw As Integer, _
         ByVal lpv As String, ByVal dw2 As Integer) As Integer


    ''' <summary>
    ''' Code page 932 is Shift-JIS; ToAsc, ToUnicode and MidByte all encode or decode through it.
    ''' </summary>
    Private Const SHIFT_JIS_CODE_PAGE As Short = 932
    ''' <summary>
    ''' With SWP_NOMOVE and SWP_NOSIZE, SetWindowPos ignores the X, Y, cx and cy arguments, so only
    ''' the Z-order changes.
    ''' </summary>
    Private Const SWP_NOMOVE As Short = 2
    Private Const SWP_NOSIZE As Short = 1
    ''' <summary>
    ''' GW_CHILD gets a window's first child and GW_HWNDNEXT its next sibling; together they drive
    ''' the depth-first walk in SearchWindowLow.
    ''' </summary>
    Private Const GW_HWNDNEXT As Short = 2
    Private Const GW_CHILD As Short = 5
    ''' <summary>
    ''' The Short -1 widens to an Integer whose bits are all ones, which WaitForSingleObject reads
    ''' as wait without timeout.
    ''' </summary>
    Private Const INFINITE As Short = -1
    ''' <summary>
    ''' Query rights are enough to read an exit code; SYNCHRONIZE is the right needed to wait on a
    ''' process handle.
    ''' </summary>
    Private Const PROCESS_QUERY_INFORMATION As Integer = 1024
    ''' <summary>
    ''' 259 (&amp;H103) is what GetExitCodeProcess reports for a process that has not yet exited.
    ''' </summary>
    Private Const STILL_ACTIVE As Integer = &H103
    Private Const SYNCHRONIZE As Integer = &H100000

    ''' <summary>
    ''' These flags select which IME composition string ImmGetCompStr reads; the result reading
    ''' string is its default.
    ''' </summary>
    Public Const GCS_RESULTREADSTR As Short = &H200
    Public Const GCS_RESULTSTR As Short = &H800
    Public Const GCS_COMPREADSTR As Short = &H1
    Public Const GCS_COMPSTR As Short = &H8


    ''' <summary>
    ''' Opens the process for query, reads its exit code and closes the handle before testing. If
    ''' OpenProcess fails the handle is 0, the exit code read fails and lpExitCode stays 0, so an
    ''' unknown or inaccessible ID gives False.
    ''' </summary>
    Public Function ActiveProccess(ByVal IDProcess As Integer) As Boolean

        Dim lpExitCode As Integer
        Dim hProcess As Integer

        hProcess = OpenProcess(PROCESS_QUERY_INFORMATION, 1, IDProcess)
        GetExitCodeProcess(hProcess, lpExitCode)

        CloseHandle(hProcess)

        If lpExitCode = STILL_ACTIVE Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Builds the mask as 2 raised to Bit and ORs it in. Example: Value 5 (101b), Bit 1 gives mask
    ''' 2 and the result 7 (111b).
    ''' </summary>
    Public Function BitOn(ByVal Value As Long, ByVal Bit As Byte) As Long

        Dim Mask As Long
        Mask = CLng(2 ^ Bit)
        BitOn = Value Or Mask

    End Function

    ''' <summary>
    ''' ANDing first leaves the mask nonzero only if the bit is already set, so the XOR clears it
    ''' and never sets it. Example: Value 7, Bit 1 gives mask 2 and result 5; Value 5, Bit 1 gives
    ''' mask 0 and the value is returned unchanged.
    ''' </summary>
    Public Function BitOff(ByVal Value As Long, ByVal Bit As Byte) As Long
        Dim Mask As Long
        Mask = CLng(2 ^ Bit)
        Mask = Value And Mask
        BitOff = Value Xor Mask
    End Function

    ''' <summary>
    ''' Reads a bit field as an integer. The number is written as binary padded to 16 digits;
    ''' rightstart is the 0-based index, from the right, of the field's highest bit, and len bits
    ''' are taken from there toward bit 0. Example: num 176 is 0000000010110000; rightstart 7, len 4
    ''' starts at string index 16 - 8 = 8 and takes "1011", giving 11.
    ''' </summary>
    Public Function BitToInt(ByVal num As Integer, ByVal rightstart As Integer, ByVal len As Integer) As Integer
        Dim bstr As String
        bstr = Convert.ToString(num, 2).PadLeft(16, "0"c)

        Return Convert.ToInt32(bstr.Substring(bstr.Length - (rightstart + 1), len), 2)
    End Function

    ''' <summary>
    ''' Starts a program unless a process with its base name is already running. A new process is
    ''' started with Shell using window style Md and, when wFlag is True, waited on until it exits;
    ''' an existing one has its main window raised. Returns the Shell process ID, or for a running
    ''' program the value of its Handle property; any exception returns 0.
    ''' </summary>
    Public Function Execution(ByVal file_name As String, ByVal app_name As String, ByVal wFlag As Boolean, Optional ByVal Md As Short = 1) As Integer

        Dim tmp_ap As String
        Dim MyPID As Integer
        Dim hProcess As Integer
        Dim ProcessName As String

        Try
            tmp_ap = Trim(file_name)
            ' GetArgv with "." keeps the text before the first dot, so "notepad.exe" is looked up
            ' as "notepad".
            ProcessName = GetArgv(tmp_ap, 1, ".")

            Dim procs() As Process = Process.GetProcessesByName(ProcessName)
            If procs.Length = 0 Then
                MyPID = Shell(tmp_ap, Md)
                If wFlag Then
                    hProcess = OpenProcess(SYNCHRONIZE, 1, MyPID)
                    If hProcess Then ' 0 means the call failed
                        ' No timeout, so the calling thread blocks until the started program
                        ' exits; when OpenProcess fails the wait is skipped and the ID is returned
                        ' at once.
                        WaitForSingleObject(hProcess, INFINITE)
                        CloseHandle(hProcess)
                    End If
                End If
            Else
                ' Insert-after handle 0 places the window at the top of the Z-order without moving
                ' or sizing it; only the first matching process is used.
                SetWindowPos(procs(0).MainWindowHandle.ToInt32, 0, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
                MyPID = procs(0).Handle.ToInt32
            End If

        Catch
            Return 0
        End Try

        Return MyPID

    End Function

    ''' <summary>
    ''' Matches window titles against the upper-cased search text as a substring, so the search
    ''' ignores case and "NOTE" finds "Untitled - Notepad". Returns the first match's handle, or 0.
    ''' </summary>
    Public Function SearchWindow(ByVal wName As String) As Integer
        SearchWindow = SearchWindowLow(GetDesktopWindow(), UCase(wName))
    End Function
    ''' <summary>
    ''' Depth-first search: each window's children are searched before its own title is tested, so a
    ''' matching descendant is returned ahead of its parent, and siblings are tried in GetWindow
    ''' order.
    ''' </summary>
    Private Function SearchWindowLow(ByVal hWndStart As Integer, ByVal wName As String) As Integer

        Dim tmpStr As String
        Dim cLen As Short
        Dim tmpHwnd As Integer
        Dim hWnd As Integer

        hWnd = GetWindow(hWndStart, GW_CHILD)
        Do Until hWnd = 0
            tmpHwnd = SearchWindowLow(hWnd, wName)
            If tmpHwnd Then Return tmpHwnd

            ' A fresh 256-character buffer is needed for each call because GetWindowText writes
            ' into it; titles longer than the buffer are cut short.
            tmpStr = StrDup(256, vbNullChar)
            cLen = GetWindowText(hWnd, tmpStr, 256)

            If cLen > 0 Then
                ' Only the first cLen characters hold the title; the rest of the buffer is null
                ' padding and must not take part in the match.
                Dim upperText As String = UCase(LeftA(tmpStr, cLen))
                If InStr(upperText, wName) > 0 Then
                    Return hWnd
                End If
            End If

            hWnd = GetWindow(hWnd, GW_HWNDNEXT)
        Loop

        Return 0

    End Function


    ''' <summary>
    ''' Counts fields as delimiters found plus one, searching again just after each hit. Example:
    ''' "a,b,,c" finds commas at 2, 4 and 5 and returns 4; "abc" returns 1 and "" returns 0.
    ''' </summary>
    Public Function GetArgc(ByVal DataString As String, Optional ByVal ch As String = ",") As Short

        Dim tmp As String
        Dim tL As Short
        Dim datNo As Short
        Dim sch As Short

        If Len(DataString) = 0 Then
            GetArgc = 0
        Else
            tmp = DataString
            datNo = 0 : sch = 0
            Do
                tL = InStr(sch + 1, tmp, ch)
                sch = tL
                datNo = datNo + 1
            Loop While sch
            GetArgc = datNo
        End If

    End Function

    ''' <summary>
    ''' Returns the 1-based DataNo-th field. The loop stops at the requested field or at the last
    ''' one, so a DataNo past the end, or below 1, returns the last field. Example: "a,bb,c" with
    ''' DataNo 2 stops with sch 3 and tL 5 and returns Mid(s, 3, 2) = "bb"; DataNo 5 returns "c".
    ''' </summary>
    Public Function GetArgv(ByVal DataString As String, ByVal DataNo As Short, Optional ByVal ch As String = ",") As String

        Dim tmp As String
        Dim tL As Short
        Dim datNo As Short
        Dim sch As Short

        tmp = DataString : datNo = 0 : tL = 0
        Do
            sch = tL + 1
            tL = InStr(sch, DataString, ch)
            datNo = datNo + 1
        Loop Until tL = 0 Or datNo = DataNo

        If tL = 0 Then tL = Len(DataString) + 1
        ' sch sits just after the delimiter's first character, so for a multi-character delimiter
        ' it is moved past the rest. Example: "a::b" with "::" and DataNo 2 gives sch 3, moved to
        ' 4, and returns "b".
        If DataNo > 1 And Len(ch) > 1 Then sch = sch + (Len(ch) - 1)
        GetArgv = Mid(DataString, sch, tL - sch)

    End Function

    ''' <summary>
    ''' Accepts "hh:mm", "h:mm", " h:mm" and the colon-less "hhmm", "hmm", " hmm"; the colon-less
    ''' forms get a colon before the last two digits. The result must parse with CDate; on success
    ''' FrontTime is replaced by the current culture's short time form and True is returned,
    ''' otherwise FrontTime is left unchanged. Example: "930" becomes "9:30"; "2560" becomes
    ''' "25:60", fails CDate and returns False.
    ''' </summary>
    Public Function IsTime(ByRef FrontTime As String) As Boolean

        Dim lcl_time As String

        lcl_time = FrontTime

        If lcl_time Like "##:##" Then
        ElseIf lcl_time Like "#:##" Then
        ElseIf lcl_time Like " #:##" Then

        ElseIf lcl_time Like "####" Then
            lcl_time = Left(lcl_time, 2) & ":" & Right(lcl_time, 2)
        ElseIf lcl_time Like "###" Then
            lcl_time = Left(lcl_time, 1) & ":" & Right(lcl_time, 2)
        ElseIf lcl_time Like " ###" Then
            ' The leading space is kept as part of the two-character left piece, so " 930" becomes
            ' " 9:30"; LTrim removes it before CDate parses.
            lcl_time = Left(lcl_time, 2) & ":" & Right(lcl_time, 2)

        Else
            Return False
        End If

        Try
            lcl_time = FormatDateTime(CDate(LTrim(lcl_time)), DateFormat.ShortTime)

        Catch
            Return False
        End Try

        FrontTime = lcl_time
        Return True

    End Function
    ''' <summary>
    ''' Blank text counts as in range. Bounds are inclusive, so "10" with Min 1 and Max 10 is True;
    ''' text CDec cannot convert raises an exception instead of returning False.
    ''' </summary>
    Public Function IsRange(ByVal Txt As String, ByVal Min As Short, ByVal Max As Short) As Boolean

        Txt = Trim(Txt)
        If Txt = "" Then Return True

        If Min <= CDec(Txt) And CDec(Txt) <= Max Then Return True
        Return False

    End Function

    ''' <summary>
    ''' Collapses runs of backslashes into one, searching from the second character so a leading
    ''' "\\" stays intact. Example: "C:\\dir\\\f" becomes "C:\dir\f", each pass removing one
    ''' backslash.
    ''' </summary>
    Private Function CheckPath(ByVal StrIn As String) As String

        Dim TmpInt As Short
        Do While InStr(2, StrIn, "\\") > 0
            TmpInt = InStr(2, StrIn, "\\")
            If TmpInt > 0 Then
                StrIn = Mid(StrIn, 1, TmpInt - 1) & Mid(StrIn, TmpInt + 1)
            End If
        Loop
        CheckPath = StrIn

    End Function
    '*************************************************************************
    'モジュール名:   Function   ToAnk
    '概要        :   文字列の全角英数字を半角に変換する
    '発生条件    :   tmp.............文字列
    '実行条件    :   arg1：TEXT型
    '戻り値      :   String
    '*************************************************************************
    Public Function ToAnk(ByVal tmp As String) As String
        ' VbStrConv.Narrow turns every wide character that has a narrow form into it, not only
        ' letters and digits.
        Return StrConv(tmp, VbStrConv.Narrow)
    End Function

    ''' <summary>
    ''' The result is still a .NET string with narrow characters made wide; Shift-JIS bytes come
    ''' from ToAsc.
    ''' </summary>
    Public Function ToSjis(ByVal tmp As String) As String
        Return StrConv(tmp, VbStrConv.Wide)
    End Function

    ''' <summary>
    ''' Builds a one-bit mask with BitOn and tests it. Example: Value 6 (110b) gives True for Bit 2
    ''' (mask 4) and False for Bit 0 (mask 1).
    ''' </summary>
    Public Function IsBit(ByVal Value As Long, ByVal Bit As Byte) As Boolean

        Dim Mask As Long
        Mask = 0
        Mask = BitOn(Mask, Bit)

        If (Value And Mask) Then
            IsBit = True
        Else
            IsBit = False
        End If

    End Function
    '*************************************************************************
    'モジュール名:   Function   IsChr
    '概要        :   文字列の先頭よりの漢字やASCIIのマルチバイト判定を行う
    '発生条件    :   Dt.............文字列
    '            :   Pos............判定桁位置
    '実行条件    :   arg1：TEXT型
    '戻り値      :   Short :   1 -> 漢字検出
    '            :             0 -> ASCII文字列
    '            :            -1 -> '  Pos'文字目の検索が途中で終わった場合
    '            :                  なおdt1=" ｱ"で"Pos=1と2"の場合は-1ではなく
    '            :                  0を返し、上位ルーチンでこれを判断する
    '*************************************************************************
    Public Function IsChr(ByVal Dt As String, ByVal Pos As Integer) As Short
        ' Walks the string adding a width of 1 for each character whose Asc code is 0 to 255 and 2
        ' for any other. The result is 0 when Pos falls on a width-1 character, 1 on the second
        ' half of a width-2 character and -1 on its first half. Example: "aあb" gives 0 for Pos 1,
        ' -1 for Pos 2, 1 for Pos 3 and 0 for Pos 4; a Pos past the total width leaves the default
        ' 0.
        Dim ch As Integer, i As Integer

        If LenA(Dt) < Pos Or Pos < 1 Then IsChr = 0

        ch = 0
        For i = 1 To Len(Dt)
            Select Case Asc(Mid$(Dt, i))
                Case 0 To 255   '半角 or Ascii文字列
                    ch = ch + 1
                    If ch = Pos Then
                        IsChr = 0
                        Exit For
                    End If
                Case Else       '全角判定（2Byteであることが条件）
                    ch = ch + 2
                    If ch = Pos Then
                        IsChr = 1
                        Exit For
                    End If
                    If ch > Pos Then
                        IsChr = -1
                        Exit For
                    End If
            End Select
        Next i

    End Function
    '*************************************************************************
    'モジュール名:   Function   IsKanji
    '概要        :   "ＡaＢｂ漢字<漢建>"はTrue
    '            :   "AaBbC漢字<漢建>"はFalse
    '            :   "A1～"はTrue
    '            :   "AaBbC"はFalse
    '発生条件    :   tmp.............文字列
    '実行条件    :   arg1：TEXT型
    '戻り値      :   1             まるっきり英数字のみ
    '            :   0             ASCIIと全角がまじったもの
    '            :  -1             まるっきり漢字のみ
    '*************************************************************************
    Public Function IsKanji(ByVal tmp As String) As Short
        ' Compares Len with LenA: LenA exactly twice Len gives -1, equal gives 1, anything else 0.
        ' Example: "ＡＢ" gives Len 2, LenA 4 and -1; "A漢" gives Len 2, LenA 3 and 0. An empty
        ' string meets the first test and gives -1.
        Dim mL As Integer, mLb As Integer

        mL = Len(tmp)
        mLb = LenA(tmp)

        If (mL * 2) = mLb Then
            IsKanji = -1
        ElseIf mL = mLb Then
            IsKanji = 1
        Else
            IsKanji = 0
        End If
    End Function

    '*************************************************************************
    'モジュール名:   Function   CenterA
    '概要        :   センタリング出力する関数
    '発生条件    :   Dt..............出力対象文字列
    '            :   ln..............センタリングする長さ(Byte)
    '                  省略時は文字列長（byte数）
    '実行条件    :   arg1：TEXT型
    '戻り値      :   String
    '*************************************************************************
    Public Function CenterA(ByVal Dt As String, Optional ByVal ln As Integer = 0) As String
        ' The default width is LenA of the untrimmed text. The trimmed text gets half the spare
        ' width, rounded down, as leading spaces before RightSpace is applied with ln. Example:
        ' "ab" with ln 7 has 5 spare, gets 2 spaces and "  ab" goes to RightSpace with 7; text
        ' wider than ln comes back trimmed but not cut.
        Dim wk As String, mLn As Integer
        Dim Mov As Integer

        If ln = 0 Then
            ln = LenA(Dt)
        End If

        wk = Trim(Dt)
        Mov = ln - LenA(wk)

        If Mov >= 0 Then
            mLn = (ln - LenA(wk)) \ 2
            If mLn = 0 Then
                CenterA = RightSpace(wk, ln)
            Else
                CenterA = RightSpace(Space(mLn) & wk, ln)
            End If
        Else
            CenterA = wk
        End If
    End Function
    '*************************************************************************
    'モジュール名:   Function   FIX_RIGHT_STRING
    '概要        :   文字列を右詰する
    '発生条件    :   sString:対象文字列 iLen 右詰長さ
    '実行条件    :   arg1：TEXT型
    '戻り値      :   String
    '*************************************************************************
    Public Function FIX_RIGHT_STRING(ByVal sString As String, ByVal iLen As Integer) As String

        ' Pads on the left with iLen spaces and keeps the rightmost iLen characters, so "ab", 5
        ' gives "   ab" and an overlong "abcdef", 3 keeps "def".
        FIX_RIGHT_STRING = Right$(Space(iLen) & Trim$(sString), iLen)

    End Function

    ''' <summary>
    ''' Takes a start and end in seconds of the day; an end before the start is read as crossing
    ''' midnight. Example: stime 86000 and etime 400 give 400 + 86400 - 86000 = 800.
    ''' </summary>
    Public Function GetIntervalTime(ByVal stime As Double, ByVal etime As Double) As Double

        Dim tmp As Double
        If etime >= stime Then
            tmp = etime
        Else
            tmp = etime + (60 * 60 * 24)
        End If
        Return (tmp - stime)

    End Function
    '*************************************************************************
    '              本関数はすべての文字列の右側にNULL文字を付ける
    '              必ずwrite する時は文字列の長さ+1をとること
    '*************************************************************************
    Public Function Sprintf(ByVal lpTempl As String, _
                           Optional ByVal lpP1 As Object = Nothing, _
                           Optional ByVal lpP2 As Object = Nothing, _
                           Optional ByVal lpP3 As Object = Nothing, _
                           Optional ByVal lpP4 As Object = Nothing, _
                           Optional ByVal lpP5 As Object = Nothing, _
                           Optional ByVal lpP6 As Object = Nothing, _
                           Optional ByVal lpP7 As Object = Nothing, _
                           Optional ByVal lpP8 As Object = Nothing, _
                           Optional ByVal lpP9 As Object = Nothing, _
                           Optional ByVal lpP10 As Object = Nothing) As String
        ' Copies the template one character at a time, turning "$" into a carriage return and "~"
        ' into a tab. Each "%" is replaced by the next argument, and the rest of the template is
        ' handled by a recursive call with the arguments shifted left, so placeholders take
        ' arguments in order. Example: Sprintf("a%b%", 1, 2) gives "a1b2". Nothing arguments, and
        ' every "%" past the tenth argument, insert "", and there is no way to write a literal
        ' "%".
        Dim i As Short = 1, s As String

        Sprintf = ""
        Do
            s = Mid(lpTempl, i, 1)

            Select Case s
                Case ""     'Null char
                    Return Sprintf
                Case "%"
                    If IsNothing(lpP1) Then lpP1 = ""
                    Return Sprintf & lpP1 & Sprintf(Mid(lpTempl, i + 1), lpP2, lpP3, lpP4, lpP5, lpP6, lpP7, lpP8, lpP9, lpP10)
                Case "$"
                    s = vbCr
                Case "~"
                    s = vbTab
            End Select
            Sprintf = Sprintf & s
            i = i + 1
        Loop
    End Function

    ''' <summary>
    ''' Turns a time string into an integer count. Odd flags read "HH:MM:SS.fff", because nFlag 1
    ''' shifts each field past its separator; even flags read the packed "HHMMSSfff". Hours,
    ''' minutes, seconds and the three-digit fraction are summed in milliseconds. For flags 2 to 9
    ''' the first Select pads the text with zeros and the last divides the sum by 10, 100, 1000 or
    ''' 60000. Example: flag 1 with "12:34:56.789" gives 12*3600000 + 34*60000 + 56*1000 + 789 =
    ''' 45296789; flag 0 with "123456789" gives the same.
    ''' </summary>
    Public Function TimeToLong(ByVal Buffer As String, ByVal flag As Short) As Integer
        Dim tmp As String
        Dim nFlag As Short

        Select Case flag
            Case 2, 3   ''/* %H:%M:%S.%d */
                Buffer = Buffer & StrDup(1, "0")
            Case 4, 5   ''/* %H:%M:%S.%2d */
                Buffer = Buffer & StrDup(2, "0")
            Case 6
                Buffer = Buffer & StrDup(3, "0")
            Case 7
                Buffer = Buffer & StrDup(4, "0")
            Case 8
                Buffer = Buffer & StrDup(5, "0")
            Case 9
                Buffer = Buffer & StrDup(7, "0")
        End Select

        nFlag = flag Mod 2
        tmp = Mid$(Buffer, 1, 2)

        ' Val reads a missing or non-numeric piece as 0, so a short string still produces a value
        ' instead of failing.
        TimeToLong = CInt(3600000 * Val(tmp)) '60*60*1000
        tmp = Mid$(Buffer, 3 + 1 * nFlag, 2)
        TimeToLong = CInt(TimeToLong + 60000 * Val(tmp))    '60*1000
        tmp = Mid$(Buffer, 5 + 2 * nFlag, 2)
        TimeToLong = CInt(TimeToLong + 1000 * Val(tmp))
        tmp = Mid$(Buffer, 7 + 3 * nFlag, 3)
        TimeToLong = CInt(TimeToLong + Val(tmp))

        Select Case flag
            Case 2, 3
                TimeToLong = (TimeToLong \ 10)
            Case 4, 5
                TimeToLong = (TimeToLong \ 100)
            Case 6, 7
                TimeToLong = (TimeToLong \ 1000)
            Case 8, 9
                TimeToLong = (TimeToLong \ 60000)
        End Select

    End Function

    ''' <summary>
    ''' Reads IME composition text from the control's window. The first call passes an empty buffer
    ''' and length 0 to learn the size; the second fills a buffer of that size, and its result
    ''' length cuts the text. Returns "" when the window has no input context or the composition is
    ''' empty; the context is released whenever it was obtained.
    ''' </summary>
    Public Function ImmGetCompStr(ByVal TargetCtrl As Object, Optional ByVal idx As Integer = GCS_RESULTREADSTR) As String

        Dim Str As String, Si As Integer, himem As Integer

        ImmGetCompStr = ""

        Si = 0
        himem = ImmGetContext(TargetCtrl.Handle.ToInt32)
        If himem Then
            'ターゲットのフォームのIME用領域を設定
            Si = ImmGetCompositionString(himem, idx, vbNullString, 0)

            'IMEバッファをコントロールへセット
            Str = StrDup(Si, vbNullChar)
            Si = ImmGetCompositionString(himem, idx, Str, Si)
            If Si > 0 Then
                ImmGetCompStr = Left(Str, Si)
            End If
            Call ImmReleaseContext(TargetCtrl.Handle.ToInt32, himem)
        End If
    End Function

    ''' <summary>
    ''' Dir with vbNormal matches files only, skipping directories and hidden or system files, and
    ''' accepts wildcards, so "*.txt" is True when any such file exists.
    ''' </summary>
    Public Function IsFile(ByVal fname As String) As Boolean

        Dim sFil As String

        sFil = Dir(Trim(fname), vbNormal)
        If sFil = "" Then Return False
        Return True

    End Function
    ''' <summary>
    ''' Asks the user to insert media. OK with an existing Drv path returns -1, OK without one
    ''' returns 0, Cancel returns 2.
    ''' </summary>
    Public Function IsFloppy(ByVal msg As String, ByVal Title As String, Optional ByVal Drv As String = "A:\") As Short
        Dim iRet As Short

        iRet = MsgBox(msg, MsgBoxStyle.Information Or MsgBoxStyle.OkCancel, Title)
        If iRet = MsgBoxResult.Ok Then
            If System.IO.Directory.Exists(Drv) Then
                Return -1
            Else
                Return 0    'Err.
            End If

        Else
            Return 2        'Target No Press
        End If

    End Function

    ''' <summary>
    ''' Returns True only when Chk.txt can be created, closed and deleted in Drv. Drv must end with
    ''' a path separator because the file name is appended directly. File number 1 is fixed, so if
    ''' that number is already open elsewhere FileOpen fails and the result is False.
    ''' </summary>
    Public Function IsWriteProtect(ByVal Drv As String) As Boolean

        Try
            FileOpen(1, Drv & "Chk.txt", OpenMode.Output, OpenAccess.Default)
            FileClose(1)
            Kill(Drv & "Chk.txt")
        Catch
            ' Error 70 is the runtime's permission-denied error; it and every other error give the
            ' same False.
            If Err.Number = 70 Then
                Return False
            End If

            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The API returns the path length, used to cut the null-filled 256-character buffer.
    ''' </summary>
    Public Function GetTempDir() As String

        Dim tmp As String
        Dim ln As Integer

        tmp = StrDup(256, vbNullChar)
        ln = GetTempPath(256, tmp)
        Return LeftA(tmp, ln)
    End Function

    Public Function GetWinDir() As String

        Dim tmp As String
        Dim ln As Integer

        tmp = StrDup(256, vbNullChar)
        ln = GetWindowsDirectory(tmp, 256)
        Return LeftA(tmp, ln)

    End Function
    ''' <summary>
    ''' An empty lpProFile reads from win.ini through GetProfileString, and a missing key gives "".
    ''' A blank section or key shows a message box and returns "". Values are read into a
    ''' 1024-character buffer, so they are cut to 1023 characters.
    ''' </summary>
    Public Function GetProfile(ByVal lpProFile As String, ByVal lpSection As String, ByVal lpKeyName As String) As String

        Dim tmp As String

        If Trim(lpSection) = "" Or Trim(lpKeyName) = "" Then
            tmp = Sprintf("GetProfile(%,%,%)", lpProFile, lpSection, lpKeyName)
            MsgBox(tmp, MsgBoxStyle.Critical, "パラメタ不正検出")
            Return ""
        End If


        Dim lpReturnedString As String
        Dim llen As Integer

        lpReturnedString = StrDup(1024, vbNullChar)

        If lpProFile <> "" Then
            llen = GetPrivateProfileString(lpSection, _
                                           lpKeyName, _
                                           "", _
                                           lpReturnedString, _
                                           1024, _
                                           lpProFile)
        Else
            llen = GetProfileString(lpSection, _
                                    lpKeyName, _
                                    "", _
                                    lpReturnedString, _
                                    1024)
        End If

        ' llen comes from the API and excludes the terminating null, so only the value read is
        ' returned.
        Return LeftA(lpReturnedString, llen)

    End Function
    ''' <summary>
    ''' Rejects a blank section or key with a message box and False. Otherwise writes to the named
    ''' file, or to win.ini when lpProFile is empty, and converts the API's nonzero success value to
    ''' True.
    ''' </summary>
    Public Function WriteProfile(ByVal lpProFile As String, ByVal lpSection As String, ByVal lpKeyName As String, ByVal Dt As String) As Boolean

        Dim tmp As String

        If Trim(lpSection) = "" Or Trim(lpKeyName) = "" Then

            tmp = Sprintf("WriteProfile(%,%,%)", lpProFile, lpSection, lpKeyName)
            MsgBox(tmp, MsgBoxStyle.Critical, "パラメタ不正検出")
            Return False

        End If

        If lpProFile <> "" Then
            Return WritePrivateProfileString(lpSection, lpKeyName, Dt, lpProFile)
        End If

        Return WriteProfileString(lpSection, lpKeyName, Dt)

    End Function

    ''' <summary>
    ''' True when the first "[" is at position 1 and the first "]" is the last character. Example:
    ''' "[Main]" is True, "[a]b]" is False because the first "]" is at 3, and "" is False.
    ''' </summary>
    Public Function IsSection(ByVal StrIn As String) As Boolean
        If InStr(StrIn, "[") = 1 And InStr(StrIn, "]") = Len(StrIn) Then
            Return True
        End If
        Return False
    End Function

    Public Sub TopMostWindow(ByVal hwnd As Integer)
        'フォームを常に最前面に表示する
        ' -1 is HWND_TOPMOST, which keeps the window above all non-topmost windows until the flag
        ' is cleared.
        SetWindowPos(hwnd, _
                        -1, _
                        0, _
                        0, _
                        0, _
                        0, _
                        SWP_NOMOVE Or SWP_NOSIZE)

    End Sub
    ''' <summary>
    ''' InfoName must match one of the FileVersionInfo property names exactly, with case; any other
    ''' name returns "".
    ''' </summary>
    Public Function GetFileInfo(ByVal strFileName As String, ByVal InfoName As String) As String

        Dim tmp As System.Diagnostics.FileVersionInfo
        Dim rTmp As String

        tmp = System.Diagnostics.FileVersionInfo.GetVersionInfo(strFileName)
        rTmp = ""
        Select Case InfoName
            Case "Comments"
                rTmp = tmp.Comments
            Case "CompanyName"
                rTmp = tmp.CompanyName
            Case "FileDescription"
                rTmp = tmp.FileDescription
            Case "FileVersion"
                rTmp = tmp.FileVersion
            Case "InternalName"
                rTmp = tmp.InternalName
            Case "LegalCopyright"
                rTmp = tmp.LegalCopyright
            Case "LegalTrademarks"
                rTmp = tmp.LegalTrademarks
            Case "OriginalFilename"
                rTmp = tmp.OriginalFilename
            Case "PrivateBuild"
                rTmp = tmp.PrivateBuild
            Case "ProductName"
                rTmp = tmp.ProductName
            Case "ProductVersion"
                rTmp = tmp.ProductVersion
            Case "SpecialBuild"
                rTmp = tmp.SpecialBuild
        End Select

        Return rTmp

    End Function

    ''' <summary>
    ''' Non-numeric text gives 0. With a decimal point only the digits before it are converted, so
    ''' the value is cut toward zero: "12.9" gives 12, "-3.7" gives -3, and ".5" gives 0 because its
    ''' integer part is empty.
    ''' </summary>
    Public Function ToLng(ByVal strNum As String) As Long
        Dim sch As Short
        Dim buffer As String

        If IsNumeric(strNum) Then
            sch = InStr(strNum, ".")
            If sch = 0 Then
                ToLng = CLng(strNum)
            Else
                buffer = Mid$(strNum, 1, sch - 1)
                If IsNumeric(buffer) Then
                    ToLng = CLng(buffer)
                Else
                    ToLng = 0
                End If
            End If
        Else
            ToLng = 0
        End If

    End Function

    ''' <summary>
    ''' Text IsNumeric rejects yields 0 instead of an exception; accepted text converts with the
    ''' current culture.
    ''' </summary>
    Public Function ToSng(ByVal strNum As String) As Single

        If IsNumeric(strNum) Then
            ToSng = CSng(strNum)
        Else
            ToSng = 0.0!
        End If

    End Function
    ''' <summary>
    ''' Same rule as ToSng at Double precision.
    ''' </summary>
    Public Function ToDbl(ByVal strNum As String) As Double

        If IsNumeric(strNum) Then
            ToDbl = CDbl(strNum)
        Else
            ToDbl = 0#
        End If

    End Function
    ''' <summary>
    ''' Encodes the string as Shift-JIS bytes into asciiBytes and returns their count. Example: "aあ"
    ''' gives 3 bytes, 1 for the narrow character and 2 for the wide one. An empty string or an
    ''' encoding error returns 0 and leaves asciiBytes as it was.
    ''' </summary>
    Public Function ToAsc(ByVal tmp As String, ByRef asciiBytes() As Byte) As Integer

        Dim sjisEnc As Encoding
        Dim unicodeEnc As Encoding
        Dim byteLen As Integer

        sjisEnc = Encoding.GetEncoding(SHIFT_JIS_CODE_PAGE)
        unicodeEnc = Encoding.Unicode

        ' Nothing compares equal to "" in Visual Basic, so the first test already covers a null
        ' string.
        If tmp = "" Or IsNothing(tmp) Then
            Return 0
        End If


        Try

            ' 文字列をASCIIバイト配列に変換
            Dim unicodeBytes As Byte() = unicodeEnc.GetBytes(tmp)
            ' Converting the UTF-16 bytes to code page 932 gives the same bytes as encoding the
            ' string with Shift-JIS directly.
            asciiBytes = Encoding.Convert(unicodeEnc, sjisEnc, unicodeBytes)

            byteLen = UBound(asciiBytes, 1) + 1

        Catch
            Return 0
        End Try

        Return byteLen

    End Function
    ''' <summary>
    ''' Decodes the whole array as Shift-JIS; a decoding failure, such as a Nothing array, returns
    ''' "".
    ''' </summary>
    Public Function ToUnicode(ByVal asciiBytes() As Byte) As String

        Dim sjisEnc As Encoding

        sjisEnc = Encoding.GetEncoding(SHIFT_JIS_CODE_PAGE)

        Try
            ToUnicode = sjisEnc.GetString(asciiBytes)
        Catch
            ToUnicode = ""
            Return ToUnicode
        End Try

    End Function
    ''' <summary>
    ''' st is a 1-based byte offset and Ln a byte count, so the slice follows Shift-JIS byte
    ''' positions, not characters. Example: for "aあb" encoded as 4 bytes, MidByte(bytes, 2, 2) gives
    ''' "あ". A range outside the array returns "".
    ''' </summary>
    Public Function MidByte(ByVal asciiBytes() As Byte, ByVal st As Short, ByVal Ln As Short) As String

        Dim sjisEnc As Encoding

        sjisEnc = Encoding.GetEncoding(SHIFT_JIS_CODE_PAGE)

        Try
            MidByte = sjisEnc.GetString(asciiBytes, st - 1, Ln)
        Catch
            MidByte = ""
            Return MidByte
        End Try

    End Function
    ''' <summary>
    ''' Writes the trimmed text plus ch to the open file fno as one 16-bit value per UTF-16
    ''' character, in order, with nothing written before or after.
    ''' </summary>
    Public Sub WriteUnicode(ByVal fno As Integer, ByVal Dt As String, Optional ByVal ch As String = "")
        Dim tmp As String, i As Short

        tmp = Trim(Dt) & ch
        For i = 1 To Len(tmp)
            FilePut(fno, CType(AscW(Mid(tmp, i, 1)), Short))
        Next

    End Sub
    ''' <summary>
    ''' Breaks a millisecond count into nine digits "HHMMSSfff": three fraction digits, then base-10
    ''' and base-6 steps for seconds and minutes, then two hour digits. Flags 3 to 14 first scale
    ''' the input from tenths, hundredths, seconds or minutes up to milliseconds. flag Mod 3 picks
    ''' raw digits, FmtTimeStr layout, or layout with leading zeros blanked, and the last Select
    ''' drops trailing digits below the flag's unit. Example: 45296789 with flag 1 gives
    ''' "12:34:56.789".
    ''' </summary>
    Public Function LongToTime(ByVal ltime As Integer, ByVal flag As Short, Optional ByVal Fmt As String = "") As String
        Dim tmp As String
        Dim ch(8) As String

        If Fmt = "" Then
            Fmt = "@@:@@:@@.@@@"
        End If

        Select Case flag
            Case 3, 4, 5
                ltime = ltime * 10
            Case 6, 7, 8
                ltime = ltime * 100
            Case 9, 10, 11
                ltime = ltime * 1000
            Case 12, 13, 14
                ltime = ltime * 60000
            Case Else
        End Select

        ' Each digit is peeled from the low end; the Mod 6 steps make the tens of seconds and of
        ' minutes roll over at 60. Example: 45296789 yields "789", then seconds 45296 give 6 and
        ' 5, minutes 754 give 4 and 3, hours 12 give "12". Hours of 100 or more lose their highest
        ' digit.
        ch(8) = Chr(ltime Mod 10 + Asc("0"c))
        ltime = ltime \ 10
        ch(7) = Chr(ltime Mod 10 + Asc("0"c))
        ltime = ltime \ 10
        ch(6) = Chr(ltime Mod 10 + Asc("0"c))
        ltime = ltime \ 10
        ch(5) = Chr(ltime Mod 10 + Asc("0"c))
        ltime = ltime \ 10
        ch(4) = Chr(ltime Mod 6 + Asc("0"c))
        ltime = ltime \ 6
        ch(3) = Chr(ltime Mod 10 + Asc("0"c))
        ltime = ltime \ 10
        ch(2) = Chr(ltime Mod 6 + Asc("0"c))
        ltime = ltime \ 6
        ch(1) = Chr(ltime Mod 10 + Asc("0"c))
        ltime = ltime \ 10
        ch(0) = Chr(ltime Mod 10 + Asc("0"c))

        tmp = ch(0) & ch(1) & ch(2) & ch(3) & ch(4) & ch(5) & ch(6) & ch(7) & ch(8)

        Select Case flag Mod 3
            Case 0
                LongToTime = tmp
            Case 1
                LongToTime = FmtTimeStr(tmp, Fmt)
            Case 2
                LongToTime = FmtTimeStr(tmp, Fmt)
                ' Blanks leading zeros together with the separator that follows them. Example:
                ' "01:28:16.789" becomes " 1:28:16.789", and "00:05:16.789" becomes "
                ' 5:16.789".
                If Mid(LongToTime, 1, 1) = "0" Then
                    Mid(LongToTime, 1, 1) = Chr(32)
                    If Mid(LongToTime, 2, 1) = "0" Then
                        Mid(LongToTime, 2, 1) = Chr(32)
                        Mid(LongToTime, 3, 1) = Chr(32)
                        If Mid(LongToTime, 4, 1) = "0" Then
                            Mid(LongToTime, 4, 1) = Chr(32)
                            If Mid(LongToTime, 5, 1) = "0" Then
                                Mid(LongToTime, 5, 1) = Chr(32)
                                Mid(LongToTime, 6, 1) = Chr(32)
                                If Mid(LongToTime, 7, 1) = "0" Then
                                    Mid(LongToTime, 7, 1) = Chr(32)
                                End If
                            End If
                        End If
                    End If
                End If
        End Select

        ' Cuts trailing characters to the flag's unit. Example: flag 10 with 45296 seconds scales
        ' to 45296000, formats as "12:34:56.000" and drops 4 characters to "12:34:56".
        Select Case flag
            Case 3, 4, 5
                LongToTime = Left$(LongToTime, Len(LongToTime) - 1)
            Case 6, 7, 8
                LongToTime = Left$(LongToTime, Len(LongToTime) - 2)
            Case 9
                LongToTime = Left$(LongToTime, Len(LongToTime) - 3)
            Case 10, 11
                LongToTime = Left$(LongToTime, Len(LongToTime) - 4)
            Case 12
                LongToTime = Left$(LongToTime, Len(LongToTime) - 5)
            Case 13, 14
                LongToTime = Left$(LongToTime, Len(LongToTime) - 7)
            Case Else
        End Select

    End Function
    ''' <summary>
    ''' Walks Fmt from right to left, filling each "@" with the next digit from the end of tmp and
    ''' copying any other character. When tmp runs out the loop stops and the rest of Fmt on the
    ''' left is dropped. Example: "123456789" with "@@:@@:@@.@@@" gives "12:34:56.789"; "789" with
    ''' "@@:@@" gives "7:89".
    ''' </summary>
    Public Function FmtTimeStr(ByVal tmp As String, ByVal Fmt As String) As String
        Dim tL As Integer, StrL As Integer
        Dim tmp2 As String

        tmp2 = ""
        StrL = Len(tmp)

        For tL = Len(Fmt) To 1 Step -1
            If Mid(Fmt, tL, 1) = "@" Then
                If StrL <= 0 Then
                    Exit For
                Else
                    tmp2 = Mid(tmp, StrL, 1) & tmp2
                    StrL = StrL - 1
                End If
            Else
                tmp2 = Mid(Fmt, tL, 1) & tmp2
            End If
        Next

        FmtTimeStr = tmp2

    End Function

    ''' <summary>
    ''' Applies overrides from OrgINI to MyINI. Lines before the first line that begins with
    ''' ";Modify" are skipped; after it every remaining line is read by the inner loop, which also
    ''' ends the outer one. Comments are stripped, "[name]" sets the current section and "key=value"
    ''' is written with WriteProfile. A key line before any section has an empty section, so
    ''' WriteProfile shows its message and skips it.
    ''' </summary>
    Public Sub ModifyProfile(ByVal MyINI As String, ByVal OrgINI As String, _
                                Optional ByVal FdDrive As String = "A:\")
        Dim FreeNo As Integer
        Dim tmp As String
        Dim curKey As String, curSection As String
        Dim ch As Short
        Dim tmp2 As String

        curSection = "" : curKey = "" : tmp2 = ""

        FreeNo = FreeFile()
        FileOpen(FreeNo, OrgINI, OpenMode.Input, OpenAccess.Default, OpenShare.Default)

        Do Until EOF(FreeNo)

            tmp = LineInput(FreeNo)

            If InStr(tmp, ";Modify") = 1 Then

                Do Until EOF(FreeNo)
                    tmp = LineInput(FreeNo)
                    tmp = StripComment(tmp)

                    If tmp <> "" Then

                        If IsSection(tmp) Then
                            curSection = Mid$(tmp, 2, Len(tmp) - 2)
                        Else
                            ' A non-blank line without "=" gives ch 0, and Mid with length -1 then
                            ' raises an exception.
                            ch = InStr(tmp, "=")
                            curKey = Trim$(Mid$(tmp, 1, ch - 1))
                            tmp2 = Trim$(Mid$(tmp, ch + 1, Len(tmp)))

                            ' The "%FD%" value is replaced by FdDrive, so a drive chosen at run
                            ' time can be stored in the target INI.
                            If tmp2 = "%FD%" Then
                                tmp2 = FdDrive
                            End If

                            WriteProfile(MyINI, curSection, curKey, tmp2)

                        End If

                    End If

                Loop

            End If

        Loop
        FileClose(FreeNo)

    End Sub
    ''' <summary>
    ''' Cuts from the first ";" and trims, so "key = v ; note" gives "key = v" and a line starting
    ''' with ";" gives "". A ";" inside a value is cut as well.
    ''' </summary>
    Public Function StripComment(ByVal StrIn As String) As String
        Dim TmpInt As Short
        TmpInt = InStr(StrIn, ";")
        If TmpInt = 1 Then
            Return ""
        ElseIf TmpInt > 1 Then
            StrIn = Left(StrIn, TmpInt - 1)
        End If
        StripComment = Trim(StrIn)
    End Function

    '本関数はアプリケーションの起動しているパス名を返す
    '例えば、起動パス名が  c:\aaa\bbb.exeの場合、関数は"c:\aaa"を返す
    Public Function GetAppPath() As String


        Dim tmp As String, pos As Integer
        Dim asm As Reflection.Assembly

        asm = System.Reflection.Assembly.GetExecutingAssembly()

        ' Location is the file of the assembly that holds this module, which is a library rather
        ' than the executable if the module is built into one.
        tmp = asm.Location
        pos = InStrRev(tmp, "\")
        If pos > 0 Then
            GetAppPath = Left$(tmp, pos - 1)
        Else
            GetAppPath = tmp
        End If

    End Function

    '本関数はレジストリ情報をコピーする
    Public Function CopyRegist(ByVal Des As Microsoft.Win32.RegistryKey, _
                               ByVal Org As Microsoft.Win32.RegistryKey) As Boolean

        ' Copies every value of Org into Des with its registry kind, then creates each subkey in
        ' Des and copies into it recursively. Returns False when a subkey cannot be opened or
        ' created, or when a nested copy fails; the loop then stops and DeleteSubKeyTree is called
        ' on Des with an empty name. Des must be open for writing.
        Dim ValName As String

        Dim RegList() As String
        Dim RootKey As Microsoft.Win32.RegistryKey
        Dim AddKey As Microsoft.Win32.RegistryKey

        CopyRegist = True


        'Loop1.レジストリキーのコピー
        RegList = Org.GetValueNames()

        For Each ValName In RegList
            ' DoNotExpandEnvironmentNames keeps "%VAR%" text as stored, so an expandable string is
            ' copied unchanged along with its kind.
            Des.SetValue(ValName, Org.GetValue(ValName, Nothing, Microsoft.Win32.RegistryValueOptions.DoNotExpandEnvironmentNames), Org.GetValueKind(ValName))
        Next


        'Loop2. SubKeyのコピー
        RegList = Org.GetSubKeyNames()

        For Each SubKey As String In RegList

            '新しくルートとなるキーを取得
            RootKey = Org.OpenSubKey(SubKey, False)

            If RootKey Is Nothing Then
                Return False
            End If

            'サブキーを作成する
            AddKey = Des.CreateSubKey(SubKey)

            If AddKey Is Nothing Then
                RootKey.Close()
                Return False
            End If

            'Recursion.サブキーのコピー
            CopyRegist = CopyRegist(AddKey, RootKey)

            RootKey.Close()
            AddKey.Close()

            ' A failed nested copy ends this level too, so the False result propagates up to the
            ' first caller.
            If CopyRegist = False Then
                Exit For
            End If

        Next

        If CopyRegist = False Then
            '失敗したらサブキーごと消そう
            Des.DeleteSubKeyTree("")
        End If

    End Function


    '本関数はデュアルディスプレイが有効であるか否かを返す
    '戻り値 True  : 有効 False : 無効
    Public Function IsSecondlyScreen() As Boolean

        ' True only when Windows Forms reports more than one screen.
        Dim tmp As Boolean
        Dim ScreenN As Integer

        tmp = False
        ScreenN = Screen.AllScreens.Length
        If ScreenN > 1 Then tmp = True

        Return tmp

    End Function

    '指定インデックスのスクリーンを返す機能
    '指定したスクリーンがない場合 はnothingが返ってくる
    Public Function GetScreen(ByVal index As Integer) As Screen

        ' index is 0-based into Screen.AllScreens; an index at or past the count returns Nothing,
        ' while a negative index passes the check and the array access raises an exception.
        Dim tmp As Screen
        Dim ScreenN As Integer

        tmp = Nothing
        ScreenN = Screen.AllScreens.Length

        If ScreenN > index Then
            tmp = Screen.AllScreens(index)
        End If

        Return tmp

    End Function

    ''' <summary>
    ''' Appends one block to ApplicationError.log in the startup folder: a zero-padded timestamp,
    ''' the message, the comment, the exception type and the stack trace. Returns False and shows a
    ''' message box if the file cannot be opened or written.
    ''' </summary>
    Public Function WriteApplicationErrLog(ByVal e As Exception, ByVal comment As String) As Boolean
        '例外をApplicationError.logに書く処理
        '実行ファイルがあるディレクトリに問題の発生
        '履歴を書き込む

        Dim LogFileNumber As Integer
        Dim LogPath As String
        Dim Y As String
        Dim M As String
        Dim D As String
        Dim h As String
        Dim Mi As String
        Dim s As String
        Dim dt As DateTime

        WriteApplicationErrLog = True

        dt = Now
        Y = dt.Year
        M = Format(dt.Month, "00")
        D = Format(dt.Day, "00")
        h = Format(dt.Hour, "00")
        Mi = Format(dt.Minute, "00")
        s = Format(dt.Second, "00")

        LogPath = Application.StartupPath & "\ApplicationError.log"

        ' Locks on the ProductName string so that writers in this process holding the same object
        ' do not interleave their blocks in the log.
        SyncLock Application.ProductName

            'ファイルを書き込みモードでオープンする
            Try
                LogFileNumber = FreeFile()
                FileOpen(LogFileNumber, LogPath, OpenMode.Append, OpenAccess.Default, OpenShare.Shared)

                ' The block is assembled in a StringWriter and written with a single Print, so it
                ' reaches the file in one call; its WriteLine calls supply the line endings Print
                ' does not add.
                Dim sw As New System.IO.StringWriter()

                'ログを書き込む
                sw.WriteLine("*********** Time " & Y & "/" & M & "/" & D & " " & h & ":" & Mi & ":" & s & "*************")
                sw.WriteLine(e.Message)
                sw.WriteLine("")
                sw.WriteLine("Description:" + comment)
                sw.WriteLine("")
                sw.WriteLine("Exception Type:")
                sw.WriteLine(e.GetType().ToString())
                sw.WriteLine("")
                sw.WriteLine("Stack Trace:")
                sw.WriteLine(e.StackTrace)
                sw.WriteLine("")
                Print(LogFileNumber, sw.ToString())

                'ログファイルを閉じる
                FileClose(LogFileNumber)

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "ｱﾌﾟﾘｹｰｼｮﾝ ｴﾗｰﾛｸﾞ書込み失敗")
                WriteApplicationErrLog = False
            End Try

        End SyncLock

    End Function

    ''' <summary>
    ''' Returns the first address listed for the local host name, which may be IPv6. Any failure
    ''' returns "", including an empty address list, whose index then raises an exception that is
    ''' caught.
    ''' </summary>
    Public Function GetIpAddress() As String

        Dim strIpAddress As String = ""
        Try

            Dim strHostName As String = System.Net.Dns.GetHostName()

            Dim iphostentry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(strHostName)
            Dim ipaddress As System.Net.IPAddress = iphostentry.AddressList(0)

            strIpAddress = ipaddress.ToString

        Catch ex As Exception

        End Try

        Return strIpAddress

    End Function

    ''' <summary>
    ''' Returns the first IPv4 address of the local host, or "" when none exists or the lookup
    ''' fails.
    ''' </summary>
    Public Function Getv4IPAddress() As String

        Dim strIpAddress As String = ""
        Dim address As System.Net.IPAddress
        Dim iphostentry As System.Net.IPHostEntry
        Dim strHostName As String
        Try

            strHostName = System.Net.Dns.GetHostName()

            iphostentry = System.Net.Dns.GetHostEntry(strHostName)
            For Each address In iphostentry.AddressList
                'InterNetWorkV6はIPV6なので
                'InterNetWorkV6を指定した場合Ipv6のアドレスを返す
                'IPv4の場合は「InterNetwork」２が返ってくる
                If address.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                    strIpAddress = address.ToString
                    Exit For
                End If
            Next


        Catch ex As Exception

        End Try

        Return strIpAddress

    End Function

    ''' <summary>
    ''' Normalizes numeric text to exactly dotnum decimals and supplies a decimal point when none
    ''' was typed. Extra dots are removed, keeping the position of the first one. A leading "0" or
    ''' "." gets "0." form. A whole number no greater than Fix(maxpoint) gets "." appended; a longer
    ''' one has the point placed dotnum digits from the right, or for short input moved left until
    ''' the integer part fits maxpoint. Zeros then pad the decimals; extra decimals are kept, not
    ''' rounded.
    ''' </summary>
    Public Function FormatString(ByVal point As String, ByVal maxpoint As Double, ByVal dotnum As Integer) As String

        Dim spointPos As Integer

        point = Trim(point)
        spointPos = point.IndexOf(".")
        ' Example: "1.2.3" has its first dot at 1, becomes "123" and then "1.23".
        If spointPos > -1 Then
            point = point.Replace(".", "")
            point = point.Substring(0, spointPos) + "." + point.Substring(spointPos)
        End If

        If point <> "" Then
            Dim decimalCount As Integer
            ' A leading zero without a point is read as "0." plus the rest, so "05" becomes "0.5".
            If point(0) = "0" AndAlso point.IndexOf(".") = -1 Then
                point = point.Insert(1, ".")
            ElseIf point(0) = "." Then
                point = point.Insert(0, "0")
            ElseIf point.IndexOf(".") = -1 Then
                Dim holdpoint As Integer
                ' Example: maxpoint 99.9, dotnum 1: "5" is at most 99, so it becomes "5." and is
                ' padded to "5.0".
                If Val(point) <= CInt(Fix(maxpoint)) Then
                    point = point + "."
                ElseIf point.Length <= dotnum Then
                    '小数点の位置が最大値以下の場合、小数点を割り当てる
                    Dim count As Integer = 0
                    ' Each pass strips the point and reinserts it count digits from the right
                    ' until the integer part fits maxpoint; once count passes dotnum the text is
                    ' prefixed with "0.". Example: "45" with maxpoint 9.99 and dotnum 2 becomes
                    ' "4.5" on the first pass, since 4 fits, and is padded to "4.50".
                    Do
                        count += 1

                        If dotnum >= count Then
                            '入力された文字の小数点以下の文字数が許容数し内にあるとき
                            point = point.Replace(".", "")

                            holdpoint = point.Length - count

                            point = point.Insert(holdpoint, ".")

                        Else
                            point = "0." + point
                            Exit Do
                        End If

                    Loop While CInt(Fix(point)) > CInt(Fix(maxpoint))

                Else
                    '小数点の位置が最大値以下の場合、小数点を割り当てる
                    point = point.Insert(point.Length - dotnum, ".")
                End If
            End If

            ' The number of digits after the point sets the padding; when it already reaches
            ' dotnum, PadRight gets a width no greater than the length and leaves the text
            ' unchanged, so "1.234" with dotnum 2 stays "1.234".
            decimalCount = point.Length - point.IndexOf(".") - 1

            point = point.PadRight(point.Length + dotnum - decimalCount, "0"c)
        End If


        Return point

    End Function

End Module
