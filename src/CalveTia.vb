' Collects the program's shared helpers: Win32 wrappers for starting or raising processes, finding
' windows by title, reading IME text, INI profile access and z-order changes, plus string, time,
' number, encoding, registry and screen utilities. The module keeps no mutable state, so its
' functions can be called in any order. They lean on each other: LenA and MidA define a width in
' which characters whose Asc value lies outside 0 to 255 count as two columns, and LeftA, RightA,
' CenterA, the padding helpers and the API buffer readers all trim through them. Execution takes
' the process name from GetArgv. ModifyProfile feeds each line through StripComment and IsSection
' into WriteProfile.
Imports Microsoft.Win32

Module CalveTia
    ''' <summary>
    ''' ToAsc, ToUnicode and MidByte all build their encoder from this code page, so their byte
    ''' counts and offsets are Shift-JIS bytes, not characters.
    ''' </summary>
    Private Const SHIFT_JIS_CODE_PAGE As Short = 932 'Shift-JISのコードページ
#Region "Windows API"
    ''' <summary>
    ''' Window handles are declared as 32-bit Integers. Callers pass SWP_NOMOVE Or SWP_NOSIZE, so
    ''' only the z-order changes; hWndInsertAfter 0 is HWND_TOP and -1 is HWND_TOPMOST.
    ''' </summary>
    Private Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, _
                                                        ByVal hWndInsertAfter As Integer, _
                                                        ByVal X As Integer, _
                                                        ByVal Y As Integer, _
                                                        ByVal cx As Integer, _
                                                        ByVal cy As Integer, _
                                                        ByVal wFlags As Integer) As Integer
    ''' <summary>
    ''' Combined with Or these two flags make SetWindowPos ignore the position and size arguments,
    ''' which is why callers pass zeros for them.
    ''' </summary>
    Private Const SWP_NOMOVE As Short = 2
    Private Const SWP_NOSIZE As Short = 1
    ''' <summary>
    ''' GetWindow commands used by SearchWindowLow: GW_CHILD gets a window's first child and
    ''' GW_HWNDNEXT its next sibling.
    ''' </summary>
    Private Const GW_HWNDNEXT As Short = 2
    Private Const GW_CHILD As Short = 5
    'タイマの無限時間
    Private Const INFINITE As Short = -1

    ''' <summary>
    ''' ANSI profile calls. Callers pre-fill lpReturnedString with null characters to the length
    ''' passed as nSize, and the return value is the count of characters copied.
    ''' </summary>
    Private Declare Function GetProfileString Lib "kernel32" Alias "GetProfileStringA" (ByVal lpAppName As String, _
                                                                                        ByVal lpKeyName As String, _
                                                                                        ByVal lpDefault As String, _
                                                                                        ByVal lpReturnedString As String, _
                                                                                        ByVal nSize As Integer) As Integer
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, _
                                                                                                      ByVal lpKeyName As String, _
                                                                                                      ByVal lpDefault As String, _
                                                                                                      ByVal lpReturnedString As String, _
                                                                                                      ByVal nSize As Integer, _
                                                                                                      ByVal lpFileName As String) As Integer
    Private Declare Function WriteProfileString Lib "kernel32" Alias "WriteProfileStringA" (ByVal lpszSection As String, _
                                                                                            ByVal lpszKeyName As String, _
                                                                                            ByVal lpszString As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, _
                                                                                                          ByVal lpKeyName As String, _
                                                                                                          ByVal lpString As String, _
                                                                                                          ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Takes the buffer first and the size second, the reverse of GetTempPath below; GetWinDir
    ''' passes them in this order.
    ''' </summary>
    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, _
                                                                                              ByVal nSize As Integer) As Integer

    ''' <summary>
    ''' Used only with the GW_* constants above to walk the window tree from the desktop down.
    ''' </summary>
    Private Declare Function GetWindow Lib "user32" (ByVal hwnd As Integer, _
                                                    ByVal wCmd As Integer) As Integer
    Private Declare Function GetDesktopWindow Lib "user32" () As Integer
    Private Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, _
                                                                               ByVal lpString As String, _
                                                                               ByVal cch As Integer) As Integer
    'プロセスへのハンドルを返す
    Private Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Integer, _
                                                         ByVal bInheritHandle As Integer, _
                                                         ByVal dwProcessId As Integer) As Integer
    ''' <summary>
    ''' Execution calls this with INFINITE; the Short -1 widens to the Integer -1, which the API
    ''' reads as no timeout.
    ''' </summary>
    Private Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Integer, _
                                                                 ByVal dwMilliseconds As Integer) As Integer
    Private Declare Function CloseHandle Lib "kernel32" Alias "CloseHandle" (ByVal hObject As Integer) As Integer
    Private Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Integer, _
                                                                ByRef lpExitCode As Integer) As Integer

    ''' <summary>
    ''' Unlike GetWindowsDirectory, the size comes first and the buffer second.
    ''' </summary>
    Private Declare Function GetTempPath Lib "kernel32" Alias "GetTempPathA" (ByVal nBufferLength As Integer, _
                                                                             ByVal lpBuffer As String) As Integer
    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As Integer, _
                                                                    ByRef lpdwProcessId As Integer) As Integer
    ''' <summary>
    ''' Enough access for GetExitCodeProcess, which is all ActiveProccess asks of the handle.
    ''' </summary>
    Private Const PROCESS_QUERY_INFORMATION As Integer = &H400
    ''' <summary>
    ''' GetExitCodeProcess reports this code for a process that is still running.
    ''' </summary>
    Private Const STILL_ACTIVE As Integer = 259
    Private Const SYNCHRONIZE As Integer = &H100000

    'IMM32.dll用定義
    Private Declare Function ImmGetContext Lib "imm32.dll" (ByVal hwnd As Integer) As Integer
    Private Declare Function ImmReleaseContext Lib "imm32.dll" (ByVal hwnd As Integer, _
                                                                ByVal himc As Integer) As Integer

    Private Declare Function ImmGetCompositionString Lib "imm32.dll" Alias "ImmGetCompositionStringA" (ByVal himc As Integer, _
                                                                                                       ByVal dw As Integer, _
                                                                                                       ByVal lpv As String, _
                                                                                                       ByVal dw2 As Integer) As Integer
    ''' <summary>
    ''' IME string selectors for ImmGetCompStr; GCS_RESULTREADSTR is its default.
    ''' </summary>
    Public Const GCS_RESULTREADSTR As Short = &H200S
    Public Const GCS_RESULTSTR As Short = &H800S
    Public Const GCS_COMPREADSTR As Short = &H1S
    Public Const GCS_COMPSTR As Short = &H8S
#End Region
    'プロセスがアクティブか否かを調べる
    Public Function ActiveProccess(ByVal IDProcess As Integer) As Boolean
        ' Ret starts at 0, which is not STILL_ACTIVE, so the function answers False unless
        ' GetExitCodeProcess writes 259 into it.
        Dim Ret As Integer

        ' The handle is opened only to read the exit code and is closed again before the
        ' comparison.
        Dim hProc As Integer = OpenProcess(PROCESS_QUERY_INFORMATION, 1, IDProcess)
        'プロセスの終了コードを取得する
        GetExitCodeProcess(hProc, Ret)
        'ハンドルを閉じる
        CloseHandle(hProc)

        ' True only when the exit code equals STILL_ACTIVE.
        If Ret = STILL_ACTIVE Then
            Return True
        Else
            Return False
        End If
    End Function
    '************************************************************
    '   BitOn
    '   機能：ビットを ON にする
    '************************************************************
    Public Function BitOn(ByVal Value As Long, _
                          ByVal Bit As Byte) As Long
        Dim hData As Long, nData As Long

        ' The mask is built through a Double power and then CLng. Bit 3 gives 8, and 5 Or 8 = 13.
        ' Bit 63 or higher overflows CLng and throws.
        nData = CLng(2 ^ Bit)
        hData = Value Or nData

        BitOn = hData
    End Function
    '************************************************************
    '   BitOff
    '   機能：ビットを OFF にする
    '************************************************************
    Public Function BitOff(ByVal Value As Long, _
                           ByVal Bit As Byte) As Long
        Dim hData As Long, nData As Long

        nData = CLng(2 ^ Bit)
        ' Isolates the bit; XOR with the isolated bit then clears it. For 13 and Bit 2 the mask is
        ' 4, 13 And 4 = 4, and 13 Xor 4 = 9. A bit that is already clear gives 0 here, so Value
        ' comes back unchanged.
        hData = Value And nData
        BitOff = Value Xor hData
    End Function

    ''' <summary>
    ''' Reads len bits, starting at bit number rightstart (0 is the rightmost bit) and going toward
    ''' bit 0. For num = &amp;HB4 (binary 10110100), rightstart 5 and len 3 read bits 5, 4 and 3,
    ''' "110", and return 6.
    ''' </summary>
    Public Function BitToInt(num As Integer, rightstart As Integer, len As Integer) As Integer
        Dim str As String = Convert.ToString(num, 2).PadLeft(16, "0"c)
        ' The start index counts from the left of the padded string. len larger than rightstart +
        ' 1 runs past the end and makes Substring throw. Negative numbers give 32 binary digits,
        ' but counting from the right still works.
        Dim result As Integer = Convert.ToInt32(str.Substring(str.Length - (rightstart + 1), len), 2)
        Return result
    End Function


    '************************************************************
    '   Execution
    '   機能：プログラムの実行／既存プロセスへフォーカスを移す
    '        （マルチプロセスの制御禁止等に使用します）
    '   戻り：起動したプロセス番号／失敗＝0
    '   引数：
    '   file_name   実行するプログラムのファイル名
    '   app_name    起動したプロセスのメインウインドウ名またはプロセス名
    '   wFlag       ｛TRUE:終了を待つ FALSE:起動時点で復帰する｝
    '   Md          実行時のウインドウスタイル（省略すると通常ウインドウ）
    '************************************************************
    Public Function Execution(ByVal file_name As String, _
                              ByVal app_name As String, _
                              ByVal wFlag As Boolean, _
                              Optional ByVal Md As Short = 1) As Integer
        ' Returns a process id when it starts the program, the first matching process's Handle
        ' value when one is already running, and 0 on any exception.
        Dim fn As String
        Dim nRet As Integer
        Dim hProc As Integer

        Try
            fn = Trim$(file_name)
            ' The process name is the text before the first "." of the trimmed file name, so
            ' "notepad.exe" looks for processes named "notepad".
            Dim procs() As System.Diagnostics.Process = _
            System.Diagnostics.Process.GetProcessesByName(GetArgv(fn, 1, "."))
            If procs.Length = 0 Then
                'プロセスの起動
                nRet = Shell(fn, Md, False)
                If wFlag Then
                    ' Waiting needs only SYNCHRONIZE access. If OpenProcess fails, hProc is 0, the
                    ' If is false, and the call returns at once without waiting.
                    hProc = OpenProcess(SYNCHRONIZE, 1, nRet)
                    If hProc Then
                        Call WaitForSingleObject(hProc, INFINITE)
                        Call CloseHandle(hProc)
                    End If
                End If
                Return nRet
            Else
                'フォーカスの移行
                SetWindowPos(procs(0).MainWindowHandle.ToInt32, 0, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
                Return procs(0).Handle.ToInt32
            End If
        Catch
            'アプリケーションが存在しない
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' The match ignores case because both the wanted name and every title are upper-cased before
    ''' InStr compares them.
    ''' </summary>
    Public Function SearchWindow(ByVal wName As String) As Integer
        Dim uWname As String

        uWname = UCase$(wName)

        SearchWindow = SearchWindowLow(GetDesktopWindow, uWname)
    End Function
    ''' <summary>
    ''' Depth-first search: each child's own subtree is searched before the child's title is tested,
    ''' then the next sibling follows. The first handle whose title contains wName wins, and 0 means
    ''' no match.
    ''' </summary>
    Private Function SearchWindowLow(ByVal hWndStart As Integer, ByVal wName As String) As Integer
        Dim hwnd As Integer
        Dim sLen As Short
        Dim titleStr As String
        Dim uTitle As String

        hwnd = GetWindow(hWndStart, GW_CHILD)
        Do While hwnd

            ' A nonzero result from the recursion is already a match, so it is returned without
            ' looking at further siblings.
            SearchWindowLow = SearchWindowLow(hwnd, wName)
            If SearchWindowLow Then Exit Function

            ' The title buffer holds 256 characters, so longer titles are cut, and LeftA trims the
            ' buffer to the length the API reports.
            titleStr = StrDup(256, vbNullChar)
            sLen = GetWindowText(hwnd, titleStr, 256)
            If sLen > 0 Then
                uTitle = UCase$(LeftA(titleStr, sLen))
                ' InStr finds an empty wName at position 1 in any non-empty title, so an empty
                ' name matches the first titled window reached.
                If InStr(uTitle, wName) > 0 Then
                    SearchWindowLow = hwnd
                    Exit Function
                End If
            End If
            hwnd = GetWindow(hwnd, GW_HWNDNEXT)
        Loop
        SearchWindowLow = 0
    End Function
    ''' <summary>
    ''' Returns the number of fields: one more than the number of delimiters. "a,b,,c" gives 4 and
    ''' "a,b," gives 3; only an empty string gives 0.
    ''' </summary>
    Public Function GetArgc(ByVal DataString As String, Optional ByVal ch As String = ",") As Short
        Dim Wk As String
        Dim n1, n2 As Short
        'カンマデータの切り分け関数
        '戻り値　：　データの数
        If Len(DataString) = 0 Then
            GetArgc = 0
            Exit Function
        End If

        Wk = DataString
        'データ数の計数
        n1 = 0 : n2 = 0
        ' Each pass finds the next delimiter after the previous one and counts one field; the pass
        ' that finds none still counts the final field.
        Do
            'カンマの検索
            n2 = InStr(n1 + 1, Wk, ch)
            '検索結果をポイントに移し、データ数をカウントする
            n1 = n2 : GetArgc = GetArgc + 1
        Loop While n2
    End Function

    ''' <summary>
    ''' Returns field DataNo (counting from 1). If DataNo is larger than the number of fields, or is
    ''' 0 or negative, the loop stops at the last delimiter and the last field comes back, so "a,b"
    ''' with DataNo 5 gives "b".
    ''' </summary>
    Public Function GetArgv(ByVal DataString As String, ByVal DataNo As Short, Optional ByVal ch As String = ",") As String
        Dim n1, n2, Cnt As Short
        'カンマデータの切り分け関数
        '戻り値　：指定データ番号のデータ内容
        '引数　　：データ番号（１～）

        'データ数の計数
        Cnt = 0 : n2 = 0
        ' n1 is the first character of the current field and n2 is the delimiter that ends it; the
        ' loop stops on the wanted field or when no delimiter is left.
        Do
            '検索開始位置とNoを初期化する
            n1 = n2 + 1 : n2 = InStr(n1, DataString, ch)
            'データ数をカウントする
            Cnt = Cnt + 1
        Loop While Not (n2 = 0 Or Cnt = DataNo)
        'カンマが無かったとき終端を設定する
        If n2 = 0 Then n2 = Len(DataString) + 1
        ' n1 points just past the first character of a multi-character delimiter, so the remaining
        ' characters are skipped. For "a::b" with "::" and DataNo 2, n1 moves from 3 to 4 and "b"
        ' is returned.
        If DataNo > 1 And Len(ch) > 1 Then n1 = n1 + (Len(ch) - 1)

        ' An empty DataString gives n1 = 1 and n2 = 1, so the result is an empty string.
        GetArgv = Mid$(DataString, n1, n2 - n1)
    End Function
    ''' <summary>
    ''' Accepts "HH:MM", "H:MM" or " H:MM" as they are. Digit-only "HHMM", "HMM" or " HMM" has a
    ''' colon put in first, so "930" becomes "9:30". Anything else returns False.
    ''' </summary>
    Public Function IsTime(ByRef FrontTime As String) As Boolean
        Dim FrontTimeWork As String = FrontTime
        ' Like with "#" matches exactly one digit, so these patterns also fix the string's length.
        If Not (FrontTimeWork Like "##:##") AndAlso Not (FrontTimeWork Like "#:##") AndAlso Not (FrontTimeWork Like " #:##") Then
            If FrontTimeWork Like "####" Then
                FrontTimeWork = Left(FrontTimeWork, 2) & ":" & Right(FrontTimeWork, 2)
            ElseIf FrontTimeWork Like "###" Then
                FrontTimeWork = Left(FrontTimeWork, 1) & ":" & Right(FrontTimeWork, 2)
            ElseIf FrontTimeWork Like " ###" Then
                FrontTimeWork = Left(FrontTimeWork, 2) & ":" & Right(FrontTimeWork, 2)
            Else
                Return False
            End If
        End If
        Try
            ' CDate throws for values such as "25:61", and that case returns False. A valid time
            ' is rewritten in the current culture's short-time format.
            FrontTimeWork = FormatDateTime(CDate(LTrim(FrontTimeWork)), DateFormat.ShortTime)
        Catch
            Return False
        End Try
        ' The ByRef argument is replaced only on success; a False result leaves the caller's
        ' string untouched.
        FrontTime = FrontTimeWork
        Return True
    End Function
    Public Function IsRange(ByVal Txt As String, ByVal Min As Short, ByVal Max As Short) As Boolean
        Txt = Trim(Txt)
        ' A blank or all-space string counts as inside the range.
        If Txt = "" Then Return True
        ' Both bounds are inclusive. Text that is not numeric makes CDec throw to the caller.
        If Min <= CDec(Txt) And CDec(Txt) <= Max Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Trims the path, collapses doubled backslashes, and makes sure it ends with a single "\", so
    ''' "C:\\data" becomes "C:\data\".
    ''' </summary>
    Public Function SetPath(ByVal pt As String) As String
        Dim pth As String

        pth = Trim$(pt) : pth = CheckPath(pth)
        SetPath = IIf(Right$(pth, 1) = "\", pth, pth & "\")
    End Function
    '********************************************************************
    '        CheckPath
    '  機能：パス名の調整を行う（"\\"⇒"\"）
    '********************************************************************
    '
    Private Function CheckPath(ByVal StrIn As String) As String
        Dim fPos As Short

        ' The search starts at the second character, so a leading "\\" network prefix survives.
        ' Each pass removes one backslash, so "a\\\b" needs two passes to become "a\b".
        Do While InStr(2, StrIn, "\\") > 0
            '２バイト目から検索
            fPos = InStr(2, StrIn, "\\")
            If fPos > 0 Then
                StrIn = Mid(StrIn, 1, fPos - 1) & Mid(StrIn, fPos + 1)
            End If
        Loop

        CheckPath = StrIn
    End Function
    ''' <summary>
    ''' StrConv with vbNarrow turns full-width characters into their half-width forms; ToSjis below
    ''' does the reverse with vbWide.
    ''' </summary>
    Public Function ToAnk(ByVal tmp As String) As String
        ToAnk = StrConv(tmp, vbNarrow)
    End Function
    Public Function ToSjis(ByVal tmp As String) As String
        ToSjis = StrConv(tmp, vbWide)
    End Function
    ''' <summary>
    ''' Returns the width in columns: characters whose Asc value lies in 0 to &amp;HFF count 1 and
    ''' all others count 2. Asc follows the system ANSI code page, so the same text can measure
    ''' differently on other systems.
    ''' </summary>
    Public Function LenA(ByVal tmp As String) As Integer
        Dim i As Integer
        Dim uc As Integer

        LenA = 0
        For i = 1 To Len(tmp)
            ' Mid$ without a length returns the rest of the string; Asc reads only its first
            ' character.
            uc = Asc(Mid$(tmp, i))
            If uc >= &H0 And uc <= &HFF Then
                LenA = LenA + 1
            Else
                LenA = LenA + 2
            End If
        Next i
    End Function
    Public Function IsBit(ByVal Value As Long, ByVal Bit As Byte) As Boolean
        Dim hData As Long : hData = 0
        Dim nData As Long
        ' BitOn on zero gives a mask with only the requested bit set; any nonzero result of the
        ' And below means True.
        nData = BitOn(hData, Bit)

        If (Value And nData) Then
            'On
            IsBit = True
        Else
            IsBit = False
        End If
    End Function
    ''' <summary>
    ''' Classifies the column Pos in LenA terms. It returns 0 for a single-width character or an
    ''' out-of-range Pos, -1 when Pos is the first column of a double-width character, and 1 when it
    ''' is the second. For "A" followed by one double-width character, Pos 2 gives -1 and Pos 3
    ''' gives 1.
    ''' </summary>
    Public Function IsChr(ByVal Dt As String, ByVal Pos As Integer) As Short
        Dim i As Integer
        Dim uc As Integer
        Dim cnt As Integer

        IsChr = 0 '初期化
        '指定位置の文字種を返す
        'データが少ないとき
        If LenA(Dt) < Pos Or Pos < 1 Then
            IsChr = 0 : Exit Function
        End If

        'カウントの初期化
        cnt = 0
        ' cnt is the column where the current character ends; the first character whose end
        ' reaches or passes Pos decides the answer.
        For i = 1 To Len(Dt)
            uc = Asc(Mid$(Dt, i))

            If uc >= &H0 And uc <= &HFF Then
                cnt = cnt + 1
                If cnt = Pos Then
                    IsChr = 0 : Exit Function
                End If
            Else
                cnt = cnt + 2
                If cnt = Pos Then
                    IsChr = 1 : Exit Function
                End If
                'jPOSをCnt+1で追い越した
                If cnt > Pos Then
                    ' Passing Pos without landing on it is only possible on the first half of a
                    ' double-width character.
                    IsChr = -1 : Exit Function
                End If
            End If
        Next i
    End Function
    ''' <summary>
    ''' Cuts ln columns starting at column SPos, with columns counted as in LenA. A double-width
    ''' character split by either edge is replaced by a space, so the result is still ln columns
    ''' wide. An ln of -1 means up to the end.
    ''' </summary>
    Public Function MidA(ByVal Dt As String, ByVal SPos As Integer, Optional ByVal ln As Integer = -1) As String
        Dim MidAWork As String
        Dim i, Cnt, uc, j As Integer
        Dim IsDoubleByte As Boolean

        ' ln is clamped to the columns left from SPos, so an oversized length takes the rest of
        ' the string.
        If ln = -1 Then ln = LenA(Dt) - SPos + 1
        If ln > LenA(Dt) - SPos + 1 Then ln = LenA(Dt) - SPos + 1

        'データが少ないとき
        If LenA(Dt) < SPos Or SPos < 1 Or ln = 0 Then MidA = "" : Exit Function

        '初期化
        MidAWork = "" : i = 1 'データを分解するカウンタ
        Cnt = 0 'データ出力数を数えるカウンタ

        ' i is the column where character j starts; it moves forward by 1 or 2 as each character
        ' is passed.
        For j = 1 To Len(Dt)
            uc = Asc(Mid$(Dt, j, 1))
            If uc >= &H0 And uc <= &HFF Then
                IsDoubleByte = False
            Else
                IsDoubleByte = True
            End If

            ' START位置が２バイトの２バイト目のとき
            If MidAWork = "" And i > SPos Then
                ' Nothing has been collected yet, but this character starts after SPos, so SPos
                ' fell on the second half of the previous character; a space stands in for it. For
                ' "A", a double-width character, then "B", SPos 3 and ln 2 give " B".
                MidAWork = " "
                Cnt = Cnt + 1
            End If

            If i >= SPos And i <= SPos + ln - 1 Then
                ' The character starts on the last column wanted, so only its first half would
                ' fit; a space is used instead. The same string with SPos 1 and ln 2 gives "A ".
                If IsDoubleByte And i + 2 = SPos + ln + 1 Then
                    '長さ分抽出した場合
                    MidAWork = MidAWork & " "
                    Cnt = Cnt + 1
                Else
                    MidAWork = MidAWork & Mid$(Dt, j, 1)
                    Cnt = Cnt + IIf(IsDoubleByte, 2, 1)
                End If
            End If
            If IsDoubleByte = False Then
                i = i + 1
            Else
                i = i + 2
            End If
        Next j
        ' Pads one column when the collected width is still short of ln.
        If Cnt < ln Then MidAWork = MidAWork & " "
        MidA = MidAWork
    End Function
    ''' <summary>
    ''' Compares character count with column width. It returns -1 when every character is
    ''' double-width, 1 when every one is single-width, and 0 when they are mixed. An empty string
    ''' meets the first test (0 * 2 = 0) and returns -1.
    ''' </summary>
    Public Function IsKanji(ByVal tmp As String) As Short
        Dim n1, n2 As Integer

        '英数字のみ ⇒ -1 英数字が含まれる ⇒ 0 英数字がない ⇒ 1
        n1 = Len(tmp) : n2 = LenA(tmp)
        If n1 * 2 = n2 Then
            IsKanji = -1
        ElseIf n1 = n2 Then
            IsKanji = 1
        Else
            IsKanji = 0
        End If
    End Function
    ''' <summary>
    ''' Takes the first n columns through MidA, so n = 0 gives "" and an n wider than the text
    ''' returns all of it.
    ''' </summary>
    Public Function LeftA(ByVal Dt As String, ByVal n As Integer) As String
        LeftA = MidA(Dt, 1, n)
    End Function
    ''' <summary>
    ''' Right-aligns st in ln columns by padding on the left. Text wider than ln keeps its rightmost
    ''' ln columns, so LeftSpace("12", 5) gives "   12".
    ''' </summary>
    Public Function LeftSpace(ByVal st As String, ByVal ln As Integer) As String
        LeftSpace = RightA(Space(ln) & st, ln)
    End Function
    Public Function RightA(ByVal Dt As String, ByVal n As Integer) As String
        Dim s As Integer
        ' s is the first column of the last n columns: "ABCDE" with n 2 gives s = 4 and "DE". With
        ' n 0, s is past the end and MidA returns "".
        s = LenA(Dt) - n + 1
        ' When n covers the whole width, s is 0 or less and the text is returned as it is.
        If s > 0 Then
            RightA = MidA(Dt, s, n)
        Else
            RightA = Dt
        End If
    End Function
    ''' <summary>
    ''' Left-aligns st in ln columns, padding or cutting on the right.
    ''' </summary>
    Public Function RightSpace(ByVal st As String, ByVal ln As Integer) As String
        RightSpace = LeftA(st & Space(ln), ln)
    End Function
    ''' <summary>
    ''' Centres the trimmed text in ln columns, putting the odd extra space on the right. "AB" in 7
    ''' columns gives "  AB   ". ln 0 means the untrimmed text's own width, and trimmed text wider
    ''' than ln comes back uncut.
    ''' </summary>
    Public Function CenterA(ByVal Dt As String, Optional ByVal ln As Integer = 0) As String
        '指定長さ分の中央値を返します
        If ln = 0 Then ln = LenA(Dt)
        Dim sn As Integer
        Dim Trimed As String

        Trimed = Trim(Dt)
        'データ数が少ないとき
        If ln >= LenA(Trimed) Then
            'データの長さを求める
            sn = (ln - LenA(Trimed)) \ 2
            'データがスペースのとき&空のとき
            If sn = 0 Then
                Return RightSpace(Trimed, ln)
            Else
                Return RightSpace(Space(sn) & Trimed, ln)
            End If
        Else
            Return Trimed
        End If
    End Function
    Public Function GetIntervalTime(ByVal stime As Double, ByVal etime As Double) As Double
        Dim t As Single
        '２つの時刻の差を求める（d# -> s!）
        'ｽﾀｰﾄ時刻がｴﾝﾄﾞ時刻より時間的に前
        If etime >= stime Then
            ' Both times are seconds since midnight; an end earlier than the start is taken to be
            ' on the next day.
            t = etime
        Else
            ' One day of seconds is added, so a start at 86399.5 and an end at 0.5 give 1.0. t is
            ' a Single, so near 86400 it holds steps of about 1/128 second.
            t = etime + 24 * 60 * 60
        End If
        GetIntervalTime = t - stime
    End Function
    ''' <summary>
    ''' Busy-waits for WaitSeconds, measured with Timer through GetIntervalTime so that passing
    ''' midnight is handled. With Flg 0 each pass pumps the message queue, so the form stays
    ''' responsive and its event handlers can run during the wait; any other Flg spins without
    ''' pumping.
    ''' </summary>
    Public Sub Wait(ByVal WaitSeconds As Double, Optional ByVal Flg As Short = 0)
        Dim ntime As Double : ntime = DateAndTime.Timer()
        'ﾀｲﾏ（秒)
        'ウェイトする秒数
        'ダイアログの結果　True:DoEvnetした False:ノーウェイト
        Do While GetIntervalTime(ntime, DateAndTime.Timer()) < WaitSeconds
            If Flg = 0 Then
                Application.DoEvents()
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Builds a string from a template. Each "%" takes the next argument in order, "$" becomes a
    ''' carriage return and "~" a tab. Missing arguments print as "". There is no escape for writing
    ''' these three characters literally.
    ''' </summary>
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
        Dim cn As Short : cn = 1
        Dim bf As String : bf = ""
        Dim sf As String

        ' Mid$ returns "" past the end of the template, which ends the loop.
        Do While (True)
            sf = Mid$(lpTempl, cn, 1)

            Select Case sf
                Case ""
                    Exit Do
                Case "%"
                    '次の文字列を再帰呼び出し処理を行う
                    If IsNothing(lpP1) Then lpP1 = ""
                    ' The text so far and the first argument are put together, then the rest of
                    ' the template is formatted with the arguments moved up one place.
                    ' Sprintf("F(%,%)", "a", "b") gives "F(a,b)".
                    Return bf & lpP1 & Sprintf(Mid$(lpTempl, cn + 1), _
                                               lpP2, lpP3, lpP4, _
                                               lpP5, lpP6, lpP7, _
                                               lpP8, lpP9, lpP10)
                ' sf is replaced before it is appended, so the marker character itself never
                ' reaches the output.
                Case "$"
                    'CR
                    sf = vbCr
                Case "~"
                    sf = vbTab
            End Select
            bf = bf & sf : cn = cn + 1
        Loop

        Sprintf = bf
    End Function
    ''' <summary>
    ''' Parses a zero-padded hours-minutes-seconds-milliseconds string into milliseconds, then
    ''' scales it by flag. Odd flags expect one separator between fields, as in "HH:MM:SS.mmm"; even
    ''' flags expect packed digits. Flags 2-3 return hundredths, 4-5 tenths, 6-7 seconds, 8-9
    ''' minutes, and any other flag milliseconds.
    ''' </summary>
    Public Function TimeToLong(ByVal Buffer As String, ByVal flag As Short) As Integer
        Dim rtn As Integer
        Dim opeBuf As String
        Dim p As Short

        '渡された文字列が短い場合、足りない部分を"0"で補間する
        Select Case flag
            ' Zeros are appended so that a shortened input still reaches the millisecond field.
            ' Flag 6 turns "123456" into "123456000".
            Case 2, 3 : Buffer = Buffer & StrDup(1, "0")
            Case 4, 5 : Buffer = Buffer & StrDup(2, "0")
            Case 6 : Buffer = Buffer & StrDup(3, "0")
            Case 7 : Buffer = Buffer & StrDup(4, "0")
            Case 8 : Buffer = Buffer & StrDup(5, "0")
            Case 9 : Buffer = Buffer & StrDup(7, "0")
        End Select

        '分数形式か否かを判別する
        p = flag Mod 2

        '時
        opeBuf = Mid$(Buffer, 1, 2)
        ' Val reads only leading digits, so the separator characters are skipped rather than
        ' checked.
        rtn = CInt(3600000 * Val(opeBuf))
        '分
        opeBuf = Mid$(Buffer, 3 + 1 * p, 2)
        ' With a separator (p = 1) the minute field starts at 4, seconds at 7 and milliseconds at
        ' 10; without one they start at 3, 5 and 7.
        rtn = CInt(rtn + 60000 * Val(opeBuf))
        '秒
        opeBuf = Mid$(Buffer, 5 + 2 * p, 2)
        rtn = CInt(rtn + 1000 * Val(opeBuf))
        'ミリ秒
        opeBuf = Mid$(Buffer, 7 + 3 * p, 3)
        rtn = CInt(rtn + Val(opeBuf))

        ' Integer division drops any remainder. Flag 6 with "123456000" gives 45,296,000 ms, which
        ' becomes 45,296 seconds, and flag 9 with "12:34" gives 754 minutes.
        Select Case flag
            Case 2, 3 : rtn = rtn \ 10
            Case 4, 5 : rtn = rtn \ 100
            Case 6, 7 : rtn = rtn \ 1000
            Case 8, 9 : rtn = rtn \ 60000
        End Select

        TimeToLong = rtn
    End Function
    ''' <summary>
    ''' Reads one IME string from the control's input context; idx selects which one. TargetCtrl is
    ''' late-bound and must expose a Handle property returning an IntPtr. The result is "" when no
    ''' context exists or nothing is held.
    ''' </summary>
    Public Function ImmGetCompStr(ByVal TargetCtrl As Object, Optional ByVal idx As Integer = GCS_RESULTREADSTR) As String
        Dim hImc As Integer, hWindow As Integer
        ' The string is fetched in two calls: the first, with a null buffer and size 0, returns
        ' the size needed, and the second fills a buffer of that size.
        Dim sReadStr As String, lReadStr As Integer

        ' The function's result starts empty, so every path that does not fill it returns "".
        ImmGetCompStr = ""
        'コントロールのハンドルを取得
        hWindow = TargetCtrl.Handle.ToInt32
        'ウィンドウハンドル取得可能時

        'input method manager のハンドルを取得
        hImc = ImmGetContext(hWindow)
        '指定属性の文字列取得
        If hImc Then
            '取得文字列のﾊﾞｯﾌｧ長取得
            lReadStr = ImmGetCompositionString(hImc, idx, vbNullString, 0)
            'ﾊﾞｯﾌｧ確保
            sReadStr = StrDup(lReadStr, vbNullChar)
            'ﾊﾞｯﾌｧに取得
            lReadStr = ImmGetCompositionString(hImc, idx, _
                                               sReadStr, lReadStr)
            '実際に取り出された文字数で格納
            If lReadStr > 0 Then ImmGetCompStr = _
                                 Left(sReadStr, lReadStr)
            '使用した context を解放する
            Call ImmReleaseContext(TargetCtrl.Handle.ToInt32, hImc)
        End If
    End Function
    Public Function IsFile(ByVal fname As String) As Boolean
        Dim fn As String
        ' Dir returns the first matching name or "", so a wildcard pattern counts as existing when
        ' any file matches it.
        fn = Dir(Trim$(fname))

        If fn = "" Then
            IsFile = False
        Else
            IsFile = True
        End If
    End Function
    ''' <summary>
    ''' Returns True only when a test file named Drv &amp; "Chk.txt" can be created, closed and
    ''' deleted; any exception on the way returns False. Drv must end with a separator, as in "A:\".
    ''' </summary>
    Public Function IsWriteProtect(ByVal Drv As String) As Boolean
        Dim fn As Integer
        Try
            'テスト用ファイルをオープンする
            fn = FreeFile()
            ' A Chk.txt already in that folder is overwritten and then removed.
            FileOpen(fn, Drv & "Chk.txt", OpenMode.Output)
            FileClose(fn)
            'ファイルの削除
            Kill(Drv & "Chk.txt")
        Catch
            ' Error 70 and every other error lead to the same False result.
            If Err.Number = 70 Then
                IsWriteProtect = False
                Exit Function
            Else
                IsWriteProtect = False
                Exit Function
            End If
        End Try

        IsWriteProtect = True
    End Function
    '********************************************************************
    '        GetTempDir
    '  機能：Windowsのテンポラリディレクトリパスを取得する
    '********************************************************************
    '
    Function GetTempDir() As String
        Dim wk As String
        Dim sn As Integer

        wk = StrDup(256, vbNullChar)
        ' The API returns the number of characters written without the terminating null, and LeftA
        ' cuts the buffer to that length.
        sn = GetTempPath(256, wk)

        GetTempDir = LeftA(wk, sn)
    End Function
    '********************************************************************
    '        GetWinDir
    '  機能：Windowsのディレクトリパスを取得する
    '********************************************************************
    '
    Public Function GetWinDir() As String
        Dim sn As Integer
        Dim wk As String

        wk = StrDup(256, vbNullChar)
        ' Same 256-character buffer pattern as GetTempDir, with the arguments in this API's order.
        sn = GetWindowsDirectory(wk, 256)

        GetWinDir = LeftA(wk, sn)
    End Function
    '********************************************************************
    '        GetProfile
    '  機能：ＩＮＩファイルの文字情報を返す
    '  戻値：ファイルの文字列
    '********************************************************************
    '
    Public Function GetProfile(ByVal lpProFile As String, _
                                ByVal lpSection As String, _
                                ByVal lpKeyName As String) As String
        ' Len is a local variable here, so inside this function the name refers to the returned
        ' count.
        Dim strBuf As String
        Dim Len As Integer
        Dim sMsg As String
        'Windows APIを使用してＩＮＩファイルの情報を返す処理
        If Trim(lpSection) = "" Or Trim(lpKeyName) = "" Then
            sMsg = Sprintf("GetProfile(%,%,%)", lpProFile, lpSection, lpKeyName)
            Call MsgBox(sMsg, 16, "パラメタ不正検出")
            GetProfile = ""
            Exit Function
        End If

        ' Values longer than the 1024-character buffer come back cut short.
        strBuf = StrDup(1024, vbNullChar)
        ' An empty file name reads the Windows profile through GetProfileString instead of a
        ' private INI file.
        If lpProFile <> "" Then
            Len = GetPrivateProfileString(lpSection, lpKeyName, "", strBuf, _
                                        1024, lpProFile)
        Else
            Len = GetProfileString(lpSection, lpKeyName, "", strBuf, _
                                        1024)
        End If
        ' A missing key gives the "" default, a length of 0, and so an empty result.
        GetProfile = LeftA(strBuf, Len)
    End Function
    '********************************************************************
    '        WriteProfile
    '  機能：文字情報をＩＮＩファイルに書き込む（プライベート）
    '  戻値：成功／失敗
    ' 修正履歴 2002.1.10 ILOGフォーマット情報対応
    '********************************************************************
    '
    Public Function WriteProfile(ByVal lpProFile As String, _
                                 ByVal lpSection As String, _
                                 ByVal lpKeyName As String, _
                                 ByVal Dt As String) As Boolean
        ' A blank section or key shows a critical message box and returns False without writing,
        ' as GetProfile does.
        Dim sMsg As String
        Dim nRet As Boolean
        'Windows APIを使用してＩＮＩファイルに書き込む処理
        If Trim(lpSection) = "" Or Trim(lpKeyName) = "" Then
            sMsg = Sprintf("WriteProfile(%,%,%)", lpProFile, lpSection, lpKeyName)
            Call MsgBox(sMsg, 16, "パラメタ不正検出")
            WriteProfile = False
            Exit Function
        End If

        ' As in GetProfile, an empty file name writes to the Windows profile rather than to a
        ' private file.
        If lpProFile <> "" Then
            nRet = WritePrivateProfileString(lpSection, lpKeyName, _
                                            Dt, lpProFile) <> 0
        Else
            nRet = WriteProfileString(lpSection, lpKeyName, Dt) <> 0
        End If
        ' True when the API reported a nonzero result.
        WriteProfile = nRet
    End Function
    '********************************************************************
    '        IsSection
    '  機能：INIファイルのセクション行かどうか判断する
    '********************************************************************
    '
    Public Function IsSection(ByVal StrIn As String) As Boolean
        'セクション名の検索
        If InStr(StrIn, "[") = 1 And _
            InStr(StrIn, "]") = Len(StrIn) Then
            ' Requires "[" as the first character and the first "]" as the last, so "[A]" passes
            ' but "x[A]" and "[A] ;c" do not. ModifyProfile strips comments before calling this.
            IsSection = True
        Else
            IsSection = False
        End If
    End Function
    ''' <summary>
    ''' -1 is HWND_TOPMOST, so the window stays above non-topmost windows until its z-order is
    ''' changed again.
    ''' </summary>
    Public Sub TopMostWindow(ByVal hwnd As Integer)
        Call SetWindowPos(hwnd, -1, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
    End Sub
    ''' <summary>
    ''' 0 is HWND_TOP: the window is raised once and stays non-topmost.
    ''' </summary>
    Public Sub TopWindow(ByVal hwnd As Integer)
        Call SetWindowPos(hwnd, 0, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
    End Sub
    '********************************************************************
    '        GetFileInfo
    '  機能：ファイルのバージョン情報を返す
    '********************************************************************
    '
    Public Function GetFileInfo(ByVal strFileName As String, _
                                ByVal InfoName As String) As String
        Dim fvi As System.Diagnostics.FileVersionInfo
        ' GetVersionInfo throws for a file that does not exist, and this function does not catch
        ' it.
        fvi = System.Diagnostics.FileVersionInfo.GetVersionInfo(strFileName)

        ' The name must match one of the property names below exactly; any other name leaves the
        ' result as Nothing.
        Select Case InfoName
            'ファイルに関するコメント
            Case "Comments"
                GetFileInfo = fvi.Comments
                '会社名
            Case "CompanyName"
                GetFileInfo = fvi.CompanyName
                'ファイルの説明
            Case "FileDescription"
                GetFileInfo = fvi.FileDescription
                'ファイルのバージョン
            Case "FileVersion"
                GetFileInfo = fvi.FileVersion
                'ファイル内部名
            Case "InternalName"
                GetFileInfo = fvi.InternalName
                '著作権に関する情報
            Case "LegalCopyright"
                GetFileInfo = fvi.LegalCopyright
                '商標に関する情報
            Case "LegalTrademarks"
                GetFileInfo = fvi.LegalTrademarks
                '実行ファイルが最初に作成されたときのファイル名
            Case "OriginalFilename"
                GetFileInfo = fvi.OriginalFilename
                'プライベートとして構築されたファイルに関する情報
            Case "PrivateBuild"
                GetFileInfo = fvi.PrivateBuild
                '製品名
            Case "ProductName"
                GetFileInfo = fvi.ProductName
                '製品のバージョン
            Case "ProductVersion"
                GetFileInfo = fvi.ProductVersion
                '通常のバージョンと異なるバージョンに関する情報
            Case "SpecialBuild"
                GetFileInfo = fvi.SpecialBuild
        End Select
    End Function
    ''' <summary>
    ''' Truncates at the decimal point instead of letting CShort round, so "12.7" gives 12 and ".5"
    ''' gives 0. Text that is not numeric gives 0, and values outside the Short range make CShort
    ''' throw.
    ''' </summary>
    Public Function ToShort(ByVal strNum As String) As Short
        Dim FloatPoint As Short
        Dim strInt As String

        '数字のみに対するデータ変換
        If IsNumeric(strNum) Then
            FloatPoint = InStr(strNum, ".")
            If FloatPoint = 0 Then
                ToShort = CShort(strNum)
            Else
                ' Only the text before the first "." is converted.
                strInt = Mid$(strNum, 1, FloatPoint - 1)
                If Trim(strInt) <> "" Then
                    ToShort = CShort(strInt)
                Else
                    ToShort = 0
                End If
            End If
        Else
            ToShort = 0
        End If
    End Function
    ''' <summary>
    ''' Same truncating rules as ToShort, with Integer range.
    ''' </summary>
    Public Function ToInt(ByVal strNum As String) As Integer
        Dim FloatPoint As Short
        Dim strInt As String
        '数字のみに対するデータ変換
        If IsNumeric(strNum) Then
            FloatPoint = InStr(strNum, ".")
            If FloatPoint = 0 Then
                ToInt = CInt(strNum)
            Else
                strInt = Mid(strNum, 1, FloatPoint - 1)
                If Trim(strInt) <> "" Then
                    ToInt = CInt(strInt)
                Else
                    ToInt = 0
                End If
            End If
        Else
            ToInt = 0
        End If
    End Function
    ''' <summary>
    ''' Same truncating rules as ToShort, with Long range.
    ''' </summary>
    Public Function ToLng(ByVal strNum As String) As Long
        Dim FloatPoint As Short
        Dim strInt As String

        '数字のみに対するデータ変換
        If IsNumeric(strNum) Then
            FloatPoint = InStr(strNum, ".")
            If FloatPoint = 0 Then
                ToLng = CLng(strNum)
            Else
                strInt = Mid$(strNum, 1, FloatPoint - 1)
                If Trim(strInt) <> "" Then
                    ToLng = CLng(strInt)
                Else
                    ToLng = 0
                End If
            End If
        Else
            ToLng = 0
        End If
    End Function
    ''' <summary>
    ''' Converts directly, keeping the fraction; text that is not numeric gives 0.
    ''' </summary>
    Public Function ToSng(ByVal strNum As String) As Single
        '数字のみに対するデータ変換
        If IsNumeric(strNum) Then
            ToSng = CSng(strNum)
        Else
            ToSng = 0
        End If
    End Function
    '文字をAscii配列に変換する
    Public Function ToAsc(ByVal tmp As String, _
                          ByRef asciiBytes() As Byte) As Integer
        ' Encodes the string as Shift-JIS into the ByRef array and returns the byte count, so "A"
        ' plus one full-width katakana gives 3. An empty or Nothing string returns 0 and leaves
        ' the array as it was.
        Dim ret As Integer
        'ShiftJISに変換
        Dim enc As Text.Encoding = _
        Text.Encoding.GetEncoding(SHIFT_JIS_CODE_PAGE)
        'UNICODE
        Dim uniEnc As Text.Encoding = Text.Encoding.Unicode

        'データが文字以外の場合
        If tmp = "" Or IsNothing(tmp) Then
            'エラー
            Return 0
        End If

        ' Any encoding exception returns 0, and the array keeps its previous contents.
        Try
            '文字列をバイト配列に変換
            Dim unicodeBytes() As Byte = uniEnc.GetBytes(tmp)
            'JISへ変換
            asciiBytes = Text.Encoding.Convert(uniEnc, enc, unicodeBytes)
            ' UBound + 1 is the length of the array Encoding.Convert returned.
            ret = UBound(asciiBytes, 1) + 1
        Catch
            Return 0
        End Try

        Return ret
    End Function
    'Ascii配列を文字列に変換する
    Public Function ToUnicode(ByVal asciiBytes() As Byte) As String
        ' Decodes the whole byte array as Shift-JIS and returns "" if decoding throws.
        Dim enc As Text.Encoding = _
        Text.Encoding.GetEncoding(SHIFT_JIS_CODE_PAGE)
        Try
            ToUnicode = enc.GetString(asciiBytes)
        Catch
            ToUnicode = ""
        End Try
    End Function
    'Ascii配列を文字列に変換する
    Public Function MidByte(ByVal asciiBytes() As Byte, ByVal st As Short, ByVal Ln As Short) As String
        Dim enc As Text.Encoding = _
        Text.Encoding.GetEncoding(SHIFT_JIS_CODE_PAGE)
        Try
            ' st is a 1-based byte offset and Ln a byte count. A range outside the array throws
            ' inside the Try and gives "".
            MidByte = enc.GetString(asciiBytes, st - 1, Ln)
        Catch
            MidByte = ""
        End Try
    End Function
    ''' <summary>
    ''' Writes the trimmed text plus ch to the already open file fno, one 16-bit UTF-16 code unit
    ''' per character, with no header or length prefix.
    ''' </summary>
    Public Sub WriteUnicode(ByVal fno As Integer, ByVal Dt As String, _
                            Optional ByVal ch As String = "")
        Dim Buffer As String
        Dim i As Short

        Buffer = Trim(Dt) & ch
        For i = 1 To Len(Buffer)
            ' Each character's AscW code is narrowed to a Short so that FilePut writes exactly two
            ' bytes.
            FilePut(fno, CShort(AscW(Mid$(Buffer, i, 1))))
        Next i
    End Sub
    ''' <summary>
    ''' Renders a time count as "HHMMSSmmm" digits. flag \ 3 picks the input unit: 0-2 ms, 3-5
    ''' hundredths, 6-8 tenths, 9-11 seconds, 12-14 minutes. flag Mod 3 picks the output: raw
    ''' digits, formatted through Fmt, or formatted with leading zeros blanked. Digits below the
    ''' input's unit are then cut off.
    ''' </summary>
    Public Function LongToTime(ByVal ltime As Integer, _
                               ByVal flag As Short, _
                               Optional ByVal Fmt As String = "") As String
        Dim rtn As String
        Dim buff(8) As String

        'フォーマット未設定の場合にECASHデフォルト値を設定する
        If Fmt = "" Then Fmt = "@@:@@:@@.@@@"

        ' Every unit is turned into milliseconds before the digits are taken, so 45296 with flag
        ' 10 becomes 45,296,000 ms.
        Select Case flag
            Case 3, 4, 5
                ltime = ltime * 10
            Case 6, 7, 8
                ltime = ltime * 100
            Case 9, 10, 11
                ltime = ltime * 1000
            Case 12, 13, 14
                ltime = ltime * 60000
        End Select

        '1/1000秒
        buff(8) = Chr(ltime Mod 10 + &H30S)
        ltime = ltime \ 10
        '1/100秒
        buff(7) = Chr(ltime Mod 10 + &H30S)
        ltime = ltime \ 10
        '1/10秒
        buff(6) = Chr(ltime Mod 10 + &H30S)
        ltime = ltime \ 10
        '1秒
        buff(5) = Chr(ltime Mod 10 + &H30S)
        ltime = ltime \ 10
        '10秒
        buff(4) = Chr(ltime Mod 6 + &H30S)
        ltime = ltime \ 6
        '1分
        buff(3) = Chr(ltime Mod 10 + &H30S)
        ltime = ltime \ 10
        '10分
        buff(2) = Chr(ltime Mod 6 + &H30S)
        ltime = ltime \ 6
        '1時
        buff(1) = Chr(ltime Mod 10 + &H30S)
        ltime = ltime \ 10
        '10時
        buff(0) = Chr(ltime Mod 10 + &H30S)
        'ソートされた文字/数字列の作成
        rtn = buff(0) & buff(1) & buff(2) & buff(3) & buff(4) & _
              buff(5) & buff(6) & buff(7) & buff(8)
        '出力フォーマットの設定
        Select Case flag Mod 3
            ' Raw digits: "123456000" is kept as it is here.
            Case 0
                rtn = rtn
            Case 1
                rtn = FmtTimeStr(rtn, Fmt)
            ' Leading zeros become spaces, along with the separator after a fully blank field. The
            ' positions assume the default "@@:@@:@@.@@@" layout. Position 8, the ones digit of
            ' the seconds, is never blanked, so 5 seconds with flag 11 becomes "       5.000"
            ' before trimming.
            Case 2
                rtn = FmtTimeStr(rtn, Fmt)
                If Mid(rtn, 1, 1) = "0" Then
                    Mid(rtn, 1, 1) = " "
                    If Mid(rtn, 2, 1) = "0" Then
                        Mid(rtn, 2, 1) = " "
                        Mid(rtn, 3, 1) = " "
                        If Mid(rtn, 4, 1) = "0" Then
                            Mid(rtn, 4, 1) = " "
                            If Mid(rtn, 5, 1) = "0" Then
                                Mid(rtn, 5, 1) = " "
                                Mid(rtn, 6, 1) = " "
                                If Mid(rtn, 7, 1) = "0" Then
                                    Mid(rtn, 7, 1) = " "
                                End If
                            End If
                        End If
                    End If
                End If
        End Select
        '小数点以下の表示桁数設定
        Select Case flag
            ' The cut removes the digits below the input unit and, for the formatted flags, the
            ' separator before them. Flag 10 turns "12:34:56.000" into "12:34:56", flag 13 keeps
            ' "12:34", and flag 12 keeps the raw "1234".
            Case 3, 4, 5
                rtn = Left(rtn, Len(rtn) - 1)
            Case 6, 7, 8
                rtn = Left(rtn, Len(rtn) - 2)
            Case 9
                rtn = Left(rtn, Len(rtn) - 3)
            Case 10, 11
                rtn = Left(rtn, Len(rtn) - 4)
            Case 12
                rtn = Left(rtn, Len(rtn) - 5)
            Case 13, 14
                rtn = Left(rtn, Len(rtn) - 7)
        End Select

        LongToTime = rtn
    End Function
    ''' <summary>
    ''' Fills the "@" positions of Fmt from right to left with the digits of tmp, copying other
    ''' format characters as they are. "123456000" with "@@:@@:@@.@@@" gives "12:34:56.000".
    ''' </summary>
    Public Function FmtTimeStr(ByVal tmp As String, _
                                ByVal Fmt As String) As String
        Dim i, n As Integer
        Dim rtn As String

        rtn = "" : n = Len(tmp)
        ' Working from the right lines the last digit up with the last placeholder. Extra leading
        ' digits are never used.
        For i = Len(Fmt) To 1 Step -1
            If Mid$(Fmt, i, 1) = "@" Then
                'データ取り込み
                If n > 0 Then
                    rtn = Mid$(tmp, n, 1) & rtn
                    n = n - 1
                Else
                    ' When tmp runs out, the rest of the format to the left is dropped, so "5000"
                    ' gives "5.000".
                    Exit For
                End If
            Else
                rtn = Mid$(Fmt, i, 1) & rtn
            End If
        Next i

        FmtTimeStr = rtn
    End Function
    '********************************************************************
    '        ModifyProfile
    '  機能：オリジナルのＩＮＩファイルに記述された内容を参照し
    '        processの内容で参照元の内容を上書きする
    '        （プライベート）
    '********************************************************************
    '
    Public Sub ModifyProfile(ByVal MyINI As String, _
                                    ByVal OrgINI As String, _
                                    Optional ByVal FdDrive As String = "A:\")

        ' Copies settings from OrgINI into MyINI. Lines before the first line starting with
        ' ";Modify" are ignored, and every later line is applied.
        Dim fn As Integer
        Dim vl As String
        Dim sc, Rkey, Rval As String
        Dim ix As Short

        fn = FreeFile()
        'ファイルのオープン
        FileOpen(fn, OrgINI, OpenMode.Input)

        ' The inner loop reads to the end of the file, so only the first marker line counts; later
        ' ";Modify" lines are removed as comments.
        Do While EOF(fn) = False
            vl = LineInput(fn)

            ' The marker must start at the first character of the line.
            If InStr(vl, ";Modify") = 1 Then
                Do While EOF(fn) = False
                    vl = LineInput(fn)
                    ' Comments are stripped and the line trimmed first, so IsSection sees "[name]"
                    ' with nothing after it.
                    vl = StripComment(vl)

                    If vl <> "" Then
                        'セクション行の場合
                        If IsSection(vl) Then
                            ' The section found here applies to every key line until the next
                            ' section line.
                            sc = Mid$(vl, 2, Len(vl) - 2) '' "["  "]"をはずす
                        Else
                            'MDS対応
                            'Windows私計処理を−FD対応に変更

                            ix = CShort(InStr(vl, "="))
                            ' The line is split at its first "=", with key and value both trimmed,
                            ' so "a = b=c" writes key "a" with value "b=c".
                            Rkey = Trim(Mid(vl, 1, ix - 1))
                            Rval = Trim(Mid(vl, ix + 1, Len(vl)))

                            'ディレクトリ指定がないとき
                            If Rval = "%FD%" Then
                                ' The placeholder "%FD%" as a whole value is replaced by FdDrive,
                                ' "A:\" by default.
                                Rval = FdDrive
                            End If

                            ' Before any section line sc is still Nothing, which Trim treats as
                            ' blank, so WriteProfile reports the bad parameters instead of
                            ' writing.
                            Call WriteProfile(MyINI, sc, Rkey, Rval)
                        End If
                    End If
                Loop
            End If
        Loop

        FileClose(fn)
    End Sub
    '********************************************************************
    '        StripComment
    '  機能：行末コメントなどを取り除く
    '********************************************************************
    '
    Public Function StripComment(ByVal StrIn As String) As String
        Dim cmPos As Short
        ' The first ";" anywhere starts the comment, including one inside a value: "key = a;b ;
        ' note" becomes "key = a".
        cmPos = InStr(StrIn, ";")
        '先頭がコメント文字のときは、
        If cmPos = 1 Then
            StripComment = "" : Exit Function
        End If

        '先頭がコメント文字でないときは、コメント部分にヌル文字を設定
        If cmPos > 1 Then StrIn = Left$(StrIn, cmPos - 1)
        'それ以降の余分なスペースを取り除く

        StripComment = Trim$(StrIn)
    End Function
    '********************************************************************
    '        GetAppPath
    '  機能：アプリケーションのパスを返す
    '********************************************************************
    '
    Public Function GetAppPath() As String
        Dim wp As String
        Dim ix As Integer

        'アプリケーションのパスを返す
        wp = System.Reflection.Assembly.GetExecutingAssembly.Location
        ' Everything before the last backslash of the assembly path is returned, so
        ' "C:\App\bin\prog.exe" gives "C:\App\bin" with no trailing separator. SetPath can add
        ' one.
        ix = InStrRev(wp, "\")
        If ix > 0 Then
            GetAppPath = Left(wp, ix - 1)
        Else
            GetAppPath = wp
        End If
    End Function
    '********************************************************************
    '        CopyRegist
    '  機能：RegistryKeyオブジェクトをコピーする
    '  戻値：コピーの成功／失敗
    '********************************************************************
    '
    Public Function CopyRegist(ByVal Des As RegistryKey, _
                               ByVal Org As RegistryKey) As Boolean
        ' Copies every value of Org into Des, then rebuilds each subkey under Des by calling
        ' itself. Des must be writable. The caller keeps both keys open; only the subkeys opened
        ' here are closed.
        Dim Key As String
        Dim SubK() As String
        ' Starts as True so that a key with no subkeys reports success after its values are
        ' copied.
        Dim Success As Boolean
        Dim NewK, WorkK As RegistryKey

        '戻り値の初期化
        Success = True

        '関連する［値の名前－データ］セットをコピーする
        For Each Key In Org.GetValueNames()
            ' Values are written with SetValue's own type inference rather than the source's
            ' stored value kind.
            Des.SetValue(Key, Org.GetValue(Key))
        Next

        'サブキーを取得する
        SubK = Org.GetSubKeyNames()
        ' Each subkey is opened read-only on the source and created or opened on the destination
        ' before the recursion.
        For Each Key In SubK
            'オリジナルのサブキーをオープンする
            WorkK = Org.OpenSubKey(Key, False)
            ' A source subkey that cannot be opened ends the copy at once, leaving anything copied
            ' so far in place.
            If WorkK Is Nothing Then
                'オープン失敗
                CopyRegist = False : Exit Function
            End If

            '宛先のサブキーを生成する
            NewK = Des.CreateSubKey(Key)
            ' WorkK is closed before returning because it has already been opened.
            If NewK Is Nothing Then
                WorkK.Close()
                CopyRegist = False : Exit Function
            End If

            '関連するサブキーを処理するため再帰的に呼び出す
            Success = CopyRegist(NewK, WorkK)
            ' Both handles are closed before the result is checked, so they are released whether
            ' the copy succeeded or not.
            WorkK.Close() : NewK.Close()

            '処理失敗時の処理
            If Success = False Then Exit For
        Next

        '失敗時、対象となるキーを削除する
        If Success = False Then Des.DeleteSubKeyTree(Key)

        ' After a failed recursion, Key still holds the name of the subkey that failed, and that
        ' subtree of Des is deleted.
        CopyRegist = Success
    End Function
    '********************************************************************
    '        SetRegist
    '  機能：レジストリにデータを書き込む（カレントユーザ配下のみ）
    '  戻値：成功／失敗
    '********************************************************************
    '
    Public Function SetRegist(ByVal SubKeyName As String, _
                         ByVal Name As String, _
                         ByVal Value As Object) As Boolean
        Dim key As RegistryKey

        'カレントユーザSoftwareキーをオープン
        key = Registry.CurrentUser.CreateSubKey("Software")
        ' The Software key is opened or created before the Try, so a failure there throws to the
        ' caller instead of returning False.
        Try
            '配下のサブキーを作成
            key = key.CreateSubKey(SubKeyName)
            ' CreateSubKey accepts a backslash-separated path, creating each missing level under
            ' Software.
            If Not key Is Nothing Then
                '引数のキー名にて値を書込み
                key.SetValue(Name, Value)
                SetRegist = True
            Else
                SetRegist = False
            End If
        Catch ex As Exception
            SetRegist = False
        Finally
            ' Only the key held last is closed here.
            If Not key Is Nothing Then
                'クローズ
                key.Close()
            End If
        End Try
    End Function
    '********************************************************************
    '         GetRegist
    '  機能：レジストリにデータを読み込む（カレントユーザ配下のみ）
    '  戻値：読み込んだデータ
    '********************************************************************
    '
    Public Function GetRegist(ByVal SubKeyName As String, ByVal Name As String) As Object
        Dim key As RegistryKey

        'レジストリキーをオープン
        key = Registry.CurrentUser.OpenSubKey("Software")
        ' Both keys are opened read-only. A missing subkey or value name gives Nothing, and any
        ' exception in the Try gives Nothing too.
        Try
            'サブキーのオープン
            key = key.OpenSubKey(SubKeyName)
            If Not key Is Nothing Then
                '値を取得
                GetRegist = key.GetValue(Name)
            Else
                GetRegist = Nothing
            End If
        Catch ex As Exception
            GetRegist = Nothing
        End Try
    End Function
    '********************************************************************
    '        IsSecondlyScreen
    '  機能：複数のディスプレイサーフェイスの有無を判断する
    '  戻値：有：True/無：False
    '********************************************************************
    '
    Public Function IsSecondlyScreen() As Boolean
        Dim ans As Boolean : ans = False
        ' True when Windows reports more than one display.
        If Screen.AllScreens.Length > 1 Then ans = True
        Return ans
    End Function
    '********************************************************************
    '        GetScreen
    '  機能：指定indexのスクリーンオブジェクトを返す
    '  戻値：Screenオブジェクト
    '********************************************************************
    '
    Public Function GetScreen(ByVal index As Integer) As Screen
        Dim ans As Screen = Nothing
        ' index counts from 0; an index at or beyond the number of screens returns Nothing.
        If Screen.AllScreens.Length > index Then
            ans = Screen.AllScreens(index)
        End If
        Return ans
    End Function
End Module
