Option Explicit On

Imports System.Diagnostics
Imports System.Timers
Imports System.IO
Imports System.Data

Imports System.Reflection
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Globalization
Imports System.Windows.Forms
Imports System.Net.Sockets
Imports System.Text.Encoding
Imports System.Text.RegularExpressions
Imports System.Data.Common

''' <summary>
''' Shared helper module for installing and updating an application and its database files. It
''' covers null-tolerant conversions (the ThatsNull family, which most other routines use), path and
''' version-string formatting, recursive directory copy and delete, XML settings under a Root
''' element, and moving table data between two ClassHandleDatabase connections. Table transfers
''' first have MakeLinkTable put the source table into the target database under the fixed name
''' LinkHikitugi, then run DELETE and INSERT statements against it and drop it; MakeLinkTable drops
''' any leftover table of that name before linking. A check routine builds an eight-digit value from
''' the CdNo and KeyCode lines of InstList.ini and looks for it in a decrypted comma-separated list.
''' Nearly every routine handles errors with On Error Resume Next, On Error GoTo or Try/Catch and
''' returns a default value instead of raising.
''' </summary>
Module ModuleProc

    '
    ' ファイルのバージョンを取得する
    ' 戻り値:正しくバージョンを取得できた場合、ファイルのバージョン。
    '       取得できない場合、空文字。
    '
    Friend Function GetFileVersion(ByVal sPath As String) As String
        ' Errors from reading the version resource are suppressed, so an unreadable or locked file
        ' yields the empty default below instead of an exception reaching the caller.
        On Error Resume Next

        Dim sVersion As String = ""

        '引数のファイルが存在するか？
        If File.Exists(sPath) = True Then
            Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(sPath)
            ' FileVersion is the version resource text as stored, so it may separate parts with
            ' dots or commas; GetVersionNumeric and GetVersionNum accept both separators.
            sVersion = info.FileVersion
        End If
        '
        If Err.Number Then
            Err.Clear()
        End If
        GetFileVersion = sVersion
    End Function
    '
    ' Windowsがインストールされているディレクトリを返す
    ' 戻り値:
    '   Windowsがインストールされているディレクトリ
    '
    Friend Function GetWindowsDir() As String
        Dim sTemp As String

        ' Sources are tried in turn: the windir variable, then expansion of %SystemRoot% and
        ' %windir%. Each fallback runs only when the previous step gave nothing usable.
        sTemp = Environment.GetEnvironmentVariable("windir")
        If sTemp.Length = 0 Then
            sTemp = Environment.ExpandEnvironmentVariables("%SystemRoot%")
            ' ExpandEnvironmentVariables leaves an undefined variable as literal text, which is
            ' why each result is also compared with its own unexpanded form.
            If sTemp.Length = 0 Or sTemp = "%SystemRoot%" Then
                sTemp = Environment.ExpandEnvironmentVariables("%windir%")
                If sTemp.Length = 0 Or sTemp = "%windir%" Then
                    ' Last resort: cut the final segment from the system folder path, e.g.
                    ' C:\Windows\System32 becomes C:\Windows.
                    sTemp = Environment.GetFolderPath(Environment.SpecialFolder.System)
                    sTemp = sTemp.Substring(0, sTemp.LastIndexOf("\"))
                End If
            End If
        End If
        If Err.Number <> 0 Then Err.Clear()
        ' The result always ends with a separator through AddYenMark, e.g. C:\Windows becomes
        ' C:\Windows\, so callers can append file names directly.
        GetWindowsDir = AddYenMark(sTemp)
    End Function
    '
    ' パスの末尾に\が無い場合、\を付加する
    ' 引数:
    '   aPath パス
    ' 戻り値:
    '   ワークしたPath（無い場合は、空文字）
    '
    Friend Function AddYenMark(ByVal sPath As String) As String
        On Error Resume Next

        ' Nothing and DBNull become an empty string through ThatsNull. Trailing whitespace is
        ' trimmed before the test, so "C:\dir\ " counts as already ending in a separator.
        sPath = ThatsNull(sPath).TrimEnd

        ' An empty path stays empty instead of becoming a lone backslash, so callers can still
        ' test the result for emptiness.
        If sPath.Length > 0 Then
            ' Either kind of slash counts as a terminator: "a/b/" is returned unchanged and "a/b"
            ' becomes "a/b\".
            If sPath.EndsWith("\") = False AndAlso sPath.EndsWith("/") = False Then
                sPath &= "\"
            End If
        End If
        '
        If Err.Number Then
            Err.Clear()
        End If
        AddYenMark = sPath
    End Function
    '
    ' パスの末尾に\が有る場合、\を削除する
    ' 引数:
    '   aPath パス
    ' 戻り値:
    '   ワークしたPath
    '
    Friend Function DeleteYenMark(ByVal sPath As String) As String
        On Error Resume Next

        ' Input is normalized the same way as in AddYenMark: null to empty, trailing whitespace
        ' trimmed.
        sPath = ThatsNull(sPath).TrimEnd

        If sPath.Length > 0 Then
            ' Only one trailing separator is removed, so "C:\dir\\" becomes "C:\dir\". A path that
            ' is just "\" becomes empty.
            If sPath.EndsWith("\") OrElse sPath.EndsWith("/") Then
                sPath = sPath.Substring(0, sPath.Length - 1)
            End If
        End If

        If Err.Number Then Err.Clear()
        DeleteYenMark = sPath
    End Function
    '
    ' NULLならば文字列型の初期値をセットする
    ' 引数:
    '   vValue NULLかもしれない値
    ' 戻り値:
    '   引数がNULLならば""、それ以外は引数の値
    '
    Friend Function ThatsNull(vValue As Object) As String
        Try
            ' Nothing and DBNull.Value both map to "". Every other value goes through ToString, so
            ' numbers and dates come back in the current culture's format.
            If vValue Is Nothing OrElse IsDBNull(vValue) Then
                ThatsNull = ""
            Else
                ThatsNull = vValue.ToString
            End If
        Catch ex As Exception
            ThatsNull = ""
            Err.Clear()
        End Try
    End Function
    '
    ' NULLならば倍精度数の初期値をセットする
    ' 引数:
    '   vValue NULLかもしれない値
    ' 戻り値:
    '   引数がNULLならば0、それ以外は引数の値
    '
    Friend Function ThatsNullNumDouble(ByVal vValue As Object) As Double
        Dim dAns As Double = 0

        Try
            ' IsNumeric rejects Nothing, DBNull and non-numeric text, so all of them give 0.
            ' Numeric strings such as "1.5" are converted through late-bound implicit conversion.
            If IsNumeric(vValue) = False Then
                dAns = 0
            Else
                ' A value that passes IsNumeric but does not convert to Double ends in the Catch,
                ' which also returns 0.
                dAns = vValue
            End If
        Catch ex As Exception
            dAns = 0
            Err.Clear()
        End Try
        ThatsNullNumDouble = dAns
    End Function
    '
    ' NULLならば単精度数の初期値をセットする
    ' 引数:
    '   vValue NULLかもしれない値
    ' 戻り値:
    '   引数がNULLならば0、それ以外は引数の値
    '
    Friend Function ThatsNullNumSingle(ByVal vValue As Object) As Single
        Dim dAns As Single = 0

        Try
            ' Same rules as the Double version, narrowed to Single. Precision beyond about seven
            ' significant digits is lost, e.g. 123456789 is held as 123456792.
            If IsNumeric(vValue) = False Then
                dAns = 0
            Else
                dAns = vValue
            End If
        Catch ex As Exception
            dAns = 0
            Err.Clear()
        End Try
        ThatsNullNumSingle = dAns
    End Function
    '
    ' NULLならば整数型の初期値をセットする
    ' 引数:
    '   vValue NULLかもしれない値
    ' 戻り値:
    '   引数がNULLならば0、それ以外は引数の値
    '
    Friend Function ThatsNullNum(ByVal vValue As Object) As Decimal
        ' Despite the integer wording in the header, the result is a Decimal and keeps its
        ' fraction: "12.5" returns 12.5.
        Dim dAns As Decimal = 0

        Try
            If IsNumeric(vValue) = False Then
                dAns = 0
            Else
                ' Values outside the Decimal range fail in the implicit conversion and fall into
                ' the Catch, giving 0.
                dAns = vValue
            End If
        Catch ex As Exception
            dAns = 0
            Err.Clear()
        End Try
        ThatsNullNum = dAns
    End Function
    '
    ' NULLならば初期値をセットする
    ' 引数:
    '   vValue NULLかもしれない値、cInitValue NULLなら設定する値
    ' 戻り値:
    '   引数がNULLならばcInitValue、それ以外は引数の値
    '
    Friend Function ThatsNullNum(ByVal vValue As Object, ByVal cInitValue As Decimal) As Decimal
        Dim dAns As Decimal = 0
        Try
            ' Nothing, DBNull and non-numeric input all return cInitValue, so callers can choose a
            ' default other than 0.
            If vValue Is Nothing Then
                dAns = cInitValue
            ElseIf IsDBNull(vValue) Then
                dAns = cInitValue
            ElseIf IsNumeric(vValue) = False Then
                dAns = cInitValue
            ElseIf vValue.ToString.Length > 28 Then
                dAns = vValue.ToString.Substring(0, 28)
            Else
                dAns = vValue
            End If
        Catch ex As Exception
            ' Any conversion failure also yields cInitValue rather than 0.
            dAns = cInitValue
            Err.Clear()
        End Try
        ThatsNullNum = dAns
    End Function
    '
    ' NULLならば日付型の初期値をセットする
    ' 引数:
    '   vValue NULLかもしれない値
    ' 戻り値:
    '   引数がNULLならば今日、それ以外は引数の値
    '
    Friend Function ThatsNullDate(ByVal vValue As Object) As String
        ' Any error jumps to the label below, so a failure also produces today's date.
        On Error GoTo ERROR_THATSNULL

        ' DBNull falls through to the label and returns today. Nothing is passed to FormatDate,
        ' which returns "" for it.
        If IsDBNull(vValue) = True Then
        Else
            ' A value that is not a date is returned as its own text by FormatDate, so "abc" gives
            ' "abc", not today.
            ThatsNullDate = FormatDate(vValue, "yyyy/MM/dd")
            Exit Function
        End If

' Reached for DBNull and on error. In a .NET custom date format, "/" is replaced by the current
' culture's date separator, so the output follows the culture.
ERROR_THATSNULL:
        ThatsNullDate = FormatDate(Today, "yyyy/MM/dd")
        If Err.Number Then
            Err.Clear()
        End If
    End Function
    '
    ' NULLならば整数型の初期値をセットする
    ' 引数:
    '   vValue NULLかもしれない値
    ' 戻り値:
    '   引数がNULLならば0、それ以外は整数部の引数の値
    '
    Friend Function ThatsNullInt(ByVal vValue As Object) As Integer
        Dim nAns As Integer = 0

        Try
            If IsNumeric(vValue) = False Then
                nAns = 0
            Else
                ' Int rounds toward negative infinity, so "3.7" gives 3 and "-3.2" gives -4. A
                ' result outside the Integer range fails the assignment and the Catch returns 0.
                nAns = Int(vValue)
            End If
        Catch ex As Exception
            nAns = 0
            Err.Clear()
        End Try
        ThatsNullInt = nAns
    End Function
    '
    ' NULLならば初期値をセットする
    ' 引数:
    '   vValue NULLかもしれない値、nInitValue NULLなら設定する値
    ' 戻り値:
    '   引数がNULLならばnInitValue、それ以外は整数部の引数の値
    '
    Friend Function ThatsNullInt(ByVal vValue As Object, ByVal nInitValue As Integer) As Integer
        Dim nAns As Integer = 0

        Try
            ' Nothing, DBNull and non-numeric values take nInitValue. Numeric values are floored
            ' exactly as in the one-argument overload.
            If vValue Is Nothing Then
                nAns = nInitValue
            ElseIf IsDBNull(vValue) = True Then
                nAns = nInitValue
            ElseIf IsNumeric(vValue) = False Then
                nAns = nInitValue
            Else
                ' The floored value is written back into vValue, then narrowed to Integer on
                ' assignment. An overflow there also gives nInitValue through the Catch.
                vValue = Int(vValue)
                nAns = vValue
            End If
        Catch ex As Exception
            nAns = nInitValue
            Err.Clear()
        End Try
        ThatsNullInt = nAns
    End Function
    '
    ' NULLならばfalseをセットする
    ' 引数:
    '   vValue NULLかもしれない値
    ' 戻り値:
    '   引数がNULLならばfalse、それ以外は引数の値
    '
    Friend Function ThatsNullBln(ByVal vValue As Object) As Boolean
        ' Delegates to the two-argument overload with False as the fallback value.
        Return ThatsNullBln(vValue, False)
    End Function
    '
    ' NULLならばbInitValueをセットする
    ' 引数:
    '   vValue NULLかもしれない値、ByVal bInitValueNULLならば設定する値
    ' 戻り値:
    '   引数がNULLならばbInitValue、それ以外は引数の値
    '
    Friend Function ThatsNullBln(ByVal vValue As Object, ByVal bInitValue As Boolean) As Boolean
        Dim bAns As Boolean

        Try
            If vValue Is Nothing Then
                bAns = bInitValue
            ElseIf IsDBNull(vValue) = True Then
                bAns = bInitValue
            ElseIf vValue.GetType Is [Type].GetType("System.Boolean") = True Then
                bAns = vValue
            Else
                ' Text is compared after upper-casing, so "true", "True" and "TRUE" all map to
                ' True, and likewise for "false".
                If ThatsNull(vValue).ToUpper(System.Globalization.CultureInfo.CurrentCulture) = "TRUE" = True Then
                    bAns = True
                ElseIf ThatsNull(vValue).ToUpper(System.Globalization.CultureInfo.CurrentCulture) = "FALSE" = True Then
                    bAns = False
                Else
                    ' Any other value uses implicit conversion: numbers and numeric text give True
                    ' when nonzero. Text such as "yes" throws, and the Catch returns bInitValue.
                    bAns = vValue
                End If
            End If
        Catch ex As Exception
            bAns = bInitValue
            Err.Clear()
        End Try
        ThatsNullBln = bAns
    End Function
    '
    '　バージョンを数値に置き換える最大４つ：１０進数で８桁
    '　例　０，0,8,0,0 => "000000800"
    '　
    Friend Function GetVersionNumeric(ByVal sVersion As String) As Decimal
        ' Builds a sortable number from up to four version parts, using widths of 4, 2, 2 and 2
        ' digits.
        On Error Resume Next

        Dim sVER As String = ""
        Dim aVER(3) As Integer
        Dim nIdx As Integer = 0
        ' Digits accumulate into the current part, "." or "," closes it, and ";" stops the scan.
        ' Any other character is ignored, so "1.2b.3" reads as 1, 2, 3.
        For nI As Integer = 0 To sVersion.Length - 1
            Dim sC As String = sVersion.Substring(nI, 1)
            Select Case sC
                Case "0" To "9"
                    sVER &= sC
                Case ".", ","
                    ' An empty part, as in "1..3", leaves its slot at 0.
                    If Len(sVER) > 0 Then
                        aVER(nIdx) = CInt(sVER)
                    End If
                    sVER = ""
                    nIdx += 1
                    ' The scan stops at the fourth separator so aVER is never indexed beyond 3.
                    ' Anything after that separator is ignored.
                    If nIdx > 3 Then Exit For
                Case ";"
                    Exit For
            End Select
        Next
        If Len(sVER) > 0 Then
            aVER(nIdx) = CInt(sVER)
        End If

        Return ThatsNullNum(FormatPaddingZero(aVER(0), "0000") & FormatPaddingZero(aVER(1), "00") & FormatPaddingZero(aVER(2), "00") & FormatPaddingZero(aVER(3), "00"))

        If Err.Number Then
            Err.Clear()
        End If
    End Function
    '
    ' ディレクトリをコピーする
    ' 引数:
    '   sMotoFileFullName コピー元パス
    '   sSakiFileFullDir  コピー先パス ※ディレクトリ名を指定
    '   bSubDir           サブディレクトリもコピーするならTrue
    '   bShowMessage      進捗を表示するならTrue
    '
    Friend Function MultiFileCopy(ByVal sMotoFileFullName As String, ByVal sSakiFileFullDir As String,
                    ByVal bSubDir As Boolean, ByVal bShowMessage As Boolean, Optional ByVal sExceptExtension As String = "") As Boolean
        ' Errors do not stop the walk: a failing step is skipped. The return value and the message
        ' box at the end depend only on whether Err is still set when the end is reached.
        On Error Resume Next

        Dim nI As Integer
        Dim sTemp As String
        Dim sMotoFileDir As String
        Dim sMotoFileName As String
        Dim nIdxMax As Integer
        Dim bDo As Boolean

        ' The target is created if it is missing. File names are appended directly to
        ' sSakiFileFullDir below, so it must end with a separator.
        If System.IO.Directory.Exists(sSakiFileFullDir) = False Then
            System.IO.Directory.CreateDirectory(sSakiFileFullDir)
        End If

        ' The source argument is a directory plus a file pattern, e.g. C:\src\*.*. The directory
        ' part builds each file's full path, and the pattern is reused for each subdirectory.
        sMotoFileDir = AddYenMark(IO.Path.GetDirectoryName(sMotoFileFullName))
        sMotoFileName = IO.Path.GetFileName(sMotoFileFullName)
        Dim sSubDir(0) As String
        Dim sSakiDir(0) As String
        '
        'フォルダ内の全ファイルを削除する
        '
        nIdxMax = 0
        ' Every plain file already in the target directory is deleted before copying.
        ' Subdirectories are skipped here and are emptied by the recursive calls.
        sTemp = Dir(sSakiFileFullDir, FileAttribute.Directory)
        Do While Len(sTemp) > 0
            If sTemp <> "." And sTemp <> ".." Then
                If (GetAttr(sSakiFileFullDir & sTemp) And FileAttribute.Directory) = FileAttribute.Directory Then
                Else
                    Kill(sSakiFileFullDir & sTemp)
                End If
            End If
            sTemp = Dir()
        Loop
        '
        'ファイルをコピーする
        '
        bDo = True
        ' Lists the entries matching the source pattern. Directories are skipped in this pass and
        ' handled in the subdirectory pass below.
        sTemp = Dir(sMotoFileFullName, FileAttribute.Directory)
        Do While Len(sTemp) > 0
            If sTemp <> "." And sTemp <> ".." Then
                If (GetAttr(sMotoFileDir & sTemp) And FileAttribute.Directory) = FileAttribute.Directory Then
                Else
                    If bShowMessage = True Then
                        ' Shows progress through DialogWait.Message2, one file name at a time.
                        DialogWait.Message2 = sTemp & "をインストール中..."
                    End If
                    bDo = True
                    ' The excluded extension is compared case-insensitively and must include the
                    ' dot, e.g. ".bak", because GetExtension returns it with the dot.
                    If sExceptExtension.Length > 0 Then
                        bDo = System.IO.Path.GetExtension(sTemp).ToLower <> sExceptExtension.ToLower
                    End If
                    If bDo Then
                        ' Overwrite is True, so a file that survived the deletion pass is
                        ' replaced.
                        System.IO.File.Copy(sMotoFileDir & sTemp, sSakiFileFullDir & sTemp, True)
                    End If
                End If
            End If
            sTemp = Dir()
        Loop

        'サブディレクトリを調べる
        If bSubDir = True Then
            ' Subdirectories are first collected into arrays and recursed into only after this Dir
            ' loop ends. Dir keeps one shared enumeration, so a nested call inside the loop would
            ' restart it.
            sTemp = Dir(sMotoFileFullName, FileAttribute.Directory)
            Do While Len(sTemp) > 0
                If sTemp <> "." And sTemp <> ".." Then
                    If (GetAttr(sMotoFileDir & sTemp) And FileAttribute.Directory) = FileAttribute.Directory Then
                        ' Each child keeps the same pattern: source C:\src\*.* with child sub
                        ' gives C:\src\sub\*.*, and the matching target is target\sub\.
                        sSubDir(nIdxMax) = sMotoFileDir & AddYenMark(sTemp) & sMotoFileName
                        sSakiDir(nIdxMax) = sSakiFileFullDir & AddYenMark(sTemp)
                        '
                        ReDim Preserve sSubDir(nIdxMax + 1)
                        ' Both arrays grow one slot past the last entry, so the final slot stays
                        ' empty. This is why the recursion loop stops at UBound - 1.
                        ReDim Preserve sSakiDir(nIdxMax + 1)
                        nIdxMax = nIdxMax + 1
                    End If
                End If
                sTemp = Dir()
            Loop
            'サブディレクトリが存在する場合サブディレクトリを調査
            For nI = 0 To UBound(sSubDir) - 1
                'ファイル複数コピー
                MultiFileCopy(sSubDir(nI), sSakiDir(nI), bSubDir, bShowMessage, sExceptExtension)
            Next
        End If
        '
        Erase sSubDir
        Erase sSakiDir
        '
        MultiFileCopy = (Err.Number = 0)
        ' On failure the error text is shown in a message box and cleared, and False is returned.
        If Err.Number Then
            MsgBox(Err.Description, MsgBoxStyle.Critical, "エラーメッセージ")
            Err.Clear()
        End If
    End Function
    '
    ' ディレクトリを削除する
    ' 引数:
    '   sSakiFileFullDir 削除するパス ※ディレクトリ名を指定
    '
    Friend Sub MultiRmDir(ByVal sSakiFileFullDir As String)
        ' Removes a directory tree bottom-up. Names are appended directly to sSakiFileFullDir, so
        ' it must end with a separator.
        On Error Resume Next

        Dim nI As Integer
        Dim sTemp As String
        Dim nIdxMax As Integer

        ' A directory that does not exist is left alone, with no message.
        If System.IO.Directory.Exists(sSakiFileFullDir) = False Then
            Exit Sub
        End If

        '
        'サブフォルダを取得
        '
        sTemp = Dir(sSakiFileFullDir & "*.*", FileAttribute.Directory)
        Dim sSubDir(0) As String
        nIdxMax = 0
        ' During the listing, files are deleted immediately and subdirectories are collected for
        ' later recursion. As in MultiFileCopy, this keeps the recursion out of the shared Dir
        ' enumeration.
        Do While Len(sTemp) > 0
            If sTemp <> "." And sTemp <> ".." Then
                If (GetAttr(sSakiFileFullDir & sTemp) And FileAttribute.Directory) = FileAttribute.Directory Then
                    ' AddYenMark keeps the separator rule for the recursive call, e.g. C:\tmp\
                    ' with sub gives C:\tmp\sub\.
                    sSubDir(nIdxMax) = sSakiFileFullDir & AddYenMark(sTemp)
                    '
                    ReDim Preserve sSubDir(nIdxMax + 1)
                    nIdxMax = nIdxMax + 1
                Else
                    Kill(sSakiFileFullDir & sTemp)
                End If
            End If
            sTemp = Dir()
        Loop
        '
        'サブディレクトリが存在する場合サブディレクトリを調査
        '
        For nI = 0 To UBound(sSubDir) - 1
            'サブディレクトリを削除する
            Call MultiRmDir(sSubDir(nI))
        Next
        '
        'ディレクトリを削除する
        '
        Erase sSubDir
        ' RmDir succeeds only on an empty directory, so it runs after all files and subdirectories
        ' have been removed. Any remaining error is shown in a message box.
        RmDir(sSakiFileFullDir)
        '
        If Err.Number Then
            MsgBox(Err.Description, MsgBoxStyle.Critical, "エラーメッセージ")
            Err.Clear()
        End If
    End Sub
    '
    '   文字列の置換処理
    '
    Friend Function ReplaceText(ByVal s1 As String, ByVal s2 As String, ByVal s3 As String) As String
        ' Replaces every occurrence of s2 with s3 in s1, using 1-based InStr positions and
        ' rebuilding the string around each match.
        Dim ss1, ss2 As String
        Dim bb1 As Integer
        ss1 = s1
        bb1 = 1
        bb1 = InStr(bb1, s1, s2)
        While bb1 > 0
            ' Example: s1 "a-b-c", s2 "-", s3 "+". The first match at 2 gives "a+b-c", the next
            ' search from 2 finds 4, and the result is "a+b+c".
            ss1 = Left(s1, bb1 - 1)
            ' Keeps the text after the match: its length is Len(s1) - (bb1 - 1) - Len(s2).
            ss2 = Right(s1, Len(s1) - bb1 - Len(s2) + 1)
            s1 = ss1 & s3 & ss2
            bb1 = InStr(bb1, s1, s2)
        End While
        ReplaceText = s1
    End Function
    '
    ' コマンドラインを分割する
    ' 引数:
    '   sCommand コマンドライン（Environment.CommandLine）
    '
    Friend Function GetCommandArray(ByVal sCommand As String) As String()
        ' Splits a command line into arguments. A double-quoted run becomes one element, with its
        ' spaces kept and the quotes removed.
        On Error GoTo ERROR_FUNCTION

        Dim nI As Integer
        Dim sC As String
        Dim aAns(0) As String

        ' With no quote anywhere, a plain split on single spaces is used, so two spaces in a row
        ' give an empty element.
        If InStr(sCommand, """") = 0 Then
            aAns = Split(sCommand, " ")
        Else
            Dim nIdx As Integer = -1
            Dim nKai As Integer
            For nI = 1 To Len(sCommand)
                sC = Mid(sCommand, nI, 1)
                Select Case sC
                    Case """"
                        ' Each quote toggles the inside/outside state by the parity of nKai. An
                        ' opening quote (odd count) starts a new element; a closing quote adds
                        ' nothing.
                        nKai = nKai + 1
                        If nKai Mod 2 = 1 Then
                            nIdx = nIdx + 1
                            ReDim Preserve aAns(nIdx)
                        End If
                    Case " "
                        ' Spaces are kept only inside quotes; outside quotes they only separate
                        ' elements.
                        If nKai Mod 2 = 1 Then
                            aAns(nIdx) = aAns(nIdx) & sC
                        End If
                    Case Else
                        ' Outside quotes a word after a space (or at the start) is a new element.
                        If nKai Mod 2 = 0 AndAlso (nIdx < 0 OrElse Mid(sCommand, nI - 1, 1) = " ") Then
                            nIdx = nIdx + 1
                            ReDim Preserve aAns(nIdx)
                        End If
                        ' Example: app.exe "C:\My Dir\x.txt" -v gives app.exe, C:\My Dir\x.txt and
                        ' -v. A character right after a closing quote with no space, as in "a"b,
                        ' is appended to the same element.
                        aAns(nIdx) = aAns(nIdx) & sC
                End Select
            Next
        End If

        Return aAns

' An error skips the Return, so the caller receives Nothing.
ERROR_FUNCTION:
        Err.Clear()
    End Function
    '
    '　データベースの大事な項目
    '   その１　ロングパスワード
    '
    Friend Function GetLongP() As String
        ' Returns a fixed string. CheckMenteNumber and CheckMenteNumberB place it after
        ' GetShortP's value and an underscore to form the decryption key. The initial value is
        ' replaced before returning.
        Dim sLongP As String = "abcdefgh"

        sLongP = "LONG_PASSWORD_PLACEHOLDER"
        Return sLongP

    End Function
    '
    '　データベースの大事な項目
    '   その２　ショートパスワード
    '
    Friend Function GetShortP() As String
        ' Returns a fixed string that forms the part of that key before the underscore.
        Dim sShortP As String = "abcde"

        sShortP = "SHORT_PASSWORD_PLACEHOLDER"
        Return sShortP

    End Function

    ''' <summary>
    ''' Pairs columns of dt1 with columns of dt2 by name, ignoring case. It returns two comma lists
    ''' of paired names in dt1's order, which CopyTable2 uses for INSERT column lists. The string
    ''' return value is never set.
    ''' </summary>
    Private Function GetFieldList(ByVal dt1 As DataTable, ByVal dt2 As DataTable, ByRef spFieldList1 As String, ByRef spFieldList2 As String) As String
        Dim nI As Integer
        Dim nJ As Integer
        Dim nA As Integer

        On Error GoTo ERROR_GETFIELDLIST

        spFieldList1 = ""
        spFieldList2 = ""
        For nI = 0 To dt1.Columns.Count - 1
            ' A name also pairs with the same name plus a trailing "1" on the other side, unless
            ' it already ends in "1". For example, Price1 in dt1 pairs with Price in dt2.
            For nJ = 0 To dt2.Columns.Count - 1
                If UCase(dt1.Columns(nI).ColumnName) = UCase(dt2.Columns(nJ).ColumnName) Then
                    Exit For
                ElseIf UCase(dt1.Columns(nI).ColumnName) = UCase(dt2.Columns(nJ).ColumnName) & "1" And Right(dt1.Columns(nI).ColumnName, 1) <> "1" Then
                    Exit For
                ElseIf UCase(dt1.Columns(nI).ColumnName) & "1" = UCase(dt2.Columns(nJ).ColumnName) And Right(dt2.Columns(nJ).ColumnName, 1) <> "1" Then
                    Exit For
                End If
            Next
            ' After Exit For, nJ holds the matched index. If the loop ran to the end, nJ equals
            ' Count, so this test means a match was found. Unmatched dt1 columns are left out of
            ' both lists.
            If nJ <= dt2.Columns.Count - 1 Then
                ' nA counts columns that matched at the same position in both tables.
                If nI = nJ Then nA = nA + 1
                If Len(spFieldList1) = 0 Then
                    spFieldList1 = dt1.Columns(nI).ColumnName
                Else
                    spFieldList1 = spFieldList1 & "," & dt1.Columns(nI).ColumnName
                End If
                If Len(spFieldList2) = 0 Then
                    spFieldList2 = dt2.Columns(nJ).ColumnName
                Else
                    spFieldList2 = spFieldList2 & "," & dt2.Columns(nJ).ColumnName
                End If
            End If
        Next
        ' If every dt1 column matched at its own position, dt1's list becomes "*". dt2's list also
        ' becomes "*" only when the counts are equal; with dt1 (A,B) and dt2 (A,B,C) the lists are
        ' "*" and "A,B".
        If nA = dt1.Columns.Count Then
            spFieldList1 = "*"
            If dt1.Columns.Count = dt2.Columns.Count Then
                spFieldList2 = "*"
            End If
        End If
        Exit Function

' On any error, both lists fall back to "*", which means copying all columns by position.
ERROR_GETFIELDLIST:
        spFieldList1 = "*"
        spFieldList2 = "*"
        Err.Clear()
    End Function

    ''' <summary>
    ''' Qualifies each bare occurrence of the key names in a WHERE clause with sTable and a dot, so
    ''' the clause can be used inside a join. sTable is ByRef but is not modified.
    ''' </summary>
    Friend Function GetWhereNormalize(ByVal sWhere As String, ByRef sTable As String, ByVal sKey As String) As String
        Dim nI As Integer
        Dim nK As Integer
        Dim sTemp As String

        On Error GoTo ERROR_FUNCTION

        '
        '   フィールド名を正規化する
        '
        sTemp = sWhere
        Dim sStr() As String = Split(sKey, ",")
        For nI = 0 To UBound(sStr)
            ' Each comma-separated key is searched as plain text. An occurrence already preceded
            ' by "." or "!" counts as qualified and is skipped.
            nK = InStr(sTemp, sStr(nI))
            While nK > 0
                ' A match at the very first character would make Mid fail and send control to the
                ' handler, which returns sWhere unchanged. Clauses passed here begin with WHERE,
                ' so matches come later.
                Select Case Mid(sTemp, nK - 1, 1)
                    Case ".", "!"
                        nK = nK + 1
                    Case Else
                        ' Example: "WHERE Code=1" with table LinkHikitugi and key Code becomes
                        ' "WHERE LinkHikitugi.Code=1".
                        sTemp = Left(sTemp, nK - 1) & sTable & "." & Right(sTemp, Len(sTemp) - nK + 1)
                        ' The search resumes one character past the start of the key as it now
                        ' sits after the inserted prefix, so the same occurrence is not found
                        ' again.
                        nK = nK + Len(sTable & ".") + 1
                End Select
                nK = InStr(nK, sTemp, sStr(nI))
            End While
        Next
        GetWhereNormalize = sTemp
        Exit Function

ERROR_FUNCTION:
        ' On error the original clause is returned unqualified.
        GetWhereNormalize = sWhere
        Err.Clear()
    End Function
    '
    ' テーブル複製
    ' 引数:
    '   clsDbSource クラスDatabase ソース
    '   clsDbTarget クラスDatabase ターゲット
    '   sTable      テーブル１,テーブル２
    '   sWhere      WHERE句
    '   sKey        キー
    '
    Friend Sub CopyTable2(ByVal dbSource As ClassHandleDatabase, ByVal dbTarget As ClassHandleDatabase, ByVal sTable As String, ByVal sWhere As String, ByVal sKey As String)
        ' Replaces target rows with source rows. The source table is linked into the target as
        ' LinkHikitugi, matching target rows are deleted, linked rows are inserted, and the link
        ' is dropped.
        Dim nI As Integer
        Dim sKey2 As String = ""
        Dim sTables() As String
        Dim sFields(1) As String
        Dim nCount As Integer

        On Error GoTo ERROR_FUNCTION

        ' "Src,Dst" gives different source and target names; a single name is used on both sides.
        If InStr(sTable, ",") > 0 Then
            sTables = Split(sTable, ",")
        Else
            ReDim sTables(1)
            sTables(0) = sTable
            sTables(1) = sTable
        End If
        ' If either table is missing, nothing happens and no link is created.
        If dbSource.IsExistTable(sTables(0)) = False Then Exit Sub
        If dbTarget.IsExistTable(sTables(1)) = False Then Exit Sub
        '
        MakeLinkTable(dbSource, dbTarget, sTables(0), "LinkHikitugi")
        ' The WHERE clause may be passed with or without the keyword. It filters LinkHikitugi both
        ' when counting and when inserting.
        If Len(Trim(sWhere)) > 0 And UCase(Left(sWhere, 6)) <> "WHERE " Then
            sWhere = "WHERE " & sWhere
        End If
        ' The whole target table is read only for its column schema, which GetFieldList matches
        ' against the linked table.
        Using rs As DataTable = dbTarget.DataTable("SELECT * FROM " & sTables(1))
            Using rsJ As DataTable = dbTarget.DataTable("SELECT * FROM LinkHikitugi " & sWhere & ";")
                GetFieldList(rs, rsJ, sFields(0), sFields(1))
                nCount = rsJ.Rows.Count
            End Using
        End Using

        ' If no linked rows match, nothing is deleted or inserted, but the link is still dropped.
        If nCount > 0 Then
            ' Each key column becomes an equality between the target and LinkHikitugi, joined with
            ' AND. For example, "Code,Sub" gives (T.Code=LinkHikitugi.Code) AND
            ' (T.Sub=LinkHikitugi.Sub).
            Dim sKeyF() As String = Split(sKey, ",")
            For nI = 0 To UBound(sKeyF)
                If Len(sKey2) = 0 Then
                    sKey2 = "(" & sTables(1) & "." & sKeyF(nI) & "=LinkHikitugi." & sKeyF(nI) & ")"
                Else
                    sKey2 = sKey2 & " AND (" & sTables(1) & "." & sKeyF(nI) & "=LinkHikitugi." & sKeyF(nI) & ")"
                End If
            Next
            ' With no key condition, target rows are removed by sWhere alone, or all of them when
            ' sWhere is empty.
            If Len(sKey2) = 0 Then
                dbTarget.Execute("DELETE * FROM " & sTables(1) & " " & sWhere & ";")
            Else
                ' With keys, only target rows that have a key match in LinkHikitugi are deleted.
                ' GetWhereNormalize rewrites the key names in sWhere so they refer to LinkHikitugi
                ' inside the join.
                dbTarget.Execute("DELETE " & sTables(1) & ".* FROM " & sTables(1) & " INNER JOIN " & "LinkHikitugi ON " & sKey2 & " " & GetWhereNormalize(sWhere, "LinkHikitugi", sKey) & ";")
            End If
            '2017.02.19 桐ギャラが実行されないバグ修正
            If sFields(0) = "*" Then
                ' "*" on the target side means the columns line up by position, so INSERT gets no
                ' column list.
                dbTarget.Execute("INSERT INTO " & sTables(1) & " " & "SELECT " & sFields(1) & " FROM LinkHikitugi " & sWhere & ";")
            Else
                dbTarget.Execute("INSERT INTO " & sTables(1) & " (" & sFields(0) & ")" & " SELECT " & sFields(1) & " FROM LinkHikitugi " & sWhere & ";")
            End If
            '2017.02.19 桐ギャラが実行されないバグ修正
        End If
        ' The link is dropped only on success. After an error it stays until the next
        ' MakeLinkTable call drops it.
        dbTarget.Execute("DROP Table LinkHikitugi;")
        Exit Sub

ERROR_FUNCTION:
        If Err.Number Then
            Err.Clear()
        End If
    End Sub
    '
    '
    '
    Friend Function ToRealPath(ByVal sFancyPath As String) As String
        On Error Resume Next
        Dim sTarget As String
        sTarget = sFancyPath
        ' $(AppPath) becomes the global target path and $(WinPath) the Windows directory, each
        ' without a trailing separator so "$(WinPath)\Fonts" does not double it. The result always
        ' ends with a separator, e.g. C:\Windows\Fonts\.
        sTarget = ReplaceText(sTarget, "$(AppPath)", DeleteYenMark(gsTargetPath))
        sTarget = ReplaceText(sTarget, "$(WinPath)", DeleteYenMark(GetWindowsDir))
        ToRealPath = AddYenMark(sTarget)
        If Err.Number Then
            Err.Clear()
        End If
    End Function
    '
    ' テーブル複製
    ' 引数:
    '   clsDbSource クラスDatabase ソース
    '   clsDbTarget クラスDatabase ターゲット
    '   sTableName  テーブル名
    '
    Friend Sub MakeTableAndCopy(ByRef dbSource As ClassHandleDatabase, ByRef dbTarget As ClassHandleDatabase, ByVal sTableName As String)
        On Error Resume Next

        ' If the target lacks the table, gclsHandleDao clones it from the source first. Both
        ' connections are then closed and reopened before CopyTable checks for the table.
        If dbTarget.IsExistTable(sTableName) = False Then
            gclsHandleDao.CloneTable(dbSource.ConnectionPath, dbTarget.ConnectionPath, sTableName, sTableName)
            dbSource.ConnectionClose("")
            dbSource.ConnectionOpen("")

            dbTarget.ConnectionClose("")
            dbTarget.ConnectionOpen("")
        End If
        ' No WHERE clause and no key, so CopyTable deletes every target row and inserts every
        ' source row.
        CopyTable(dbSource, dbTarget, sTableName, "", "")
        If Err.Number Then
            Err.Clear()
        End If
    End Sub
    '
    ' テーブル複製
    ' 引数:
    '   clsDbSource クラスDatabase ソース
    '   clsDbTarget クラスDatabase ターゲット
    '   sTableName  テーブル名
    '
    Friend Sub MakeTableAndCopy2(ByRef dbSource As ClassHandleDatabase, ByRef dbTarget As ClassHandleDatabase, ByVal sSourceTableName As String, ByVal sTargetTableName As String)
        '   目的テーブルがない場合は、テーブルをコピーする
        On Error Resume Next

        ' Same as MakeTableAndCopy but with separate source and target names, and the connections
        ' are not reopened after cloning.
        If dbTarget.IsExistTable(sTargetTableName) = False Then
            gclsHandleDao.CloneTable(dbSource.ConnectionPath, dbTarget.ConnectionPath, sSourceTableName, sTargetTableName)
        End If
        ' Passes "source,target" so CopyTable splits the two names.
        CopyTable(dbSource, dbTarget, sSourceTableName & "," & sTargetTableName, "", "")
        If Err.Number Then
            Err.Clear()
        End If
    End Sub
    '
    ' テーブル複製
    ' 引数:
    '   clsDbSource クラスDatabase ソース
    '   clsDbTarget クラスDatabase ターゲット
    '   sTable      テーブル１,テーブル２
    '   sWhere      WHERE句
    '   sKey        キー
    '
    Friend Function CopyTable(ByRef dbSource As ClassHandleDatabase, ByRef dbTarget As ClassHandleDatabase, ByRef sTable As String, Optional ByRef sWhere As String = "", Optional ByRef sKey As String = "") As Boolean
        ' Returns True on reaching the end, even when nothing matched. Returns False when a table
        ' is missing or an error jumps to the handler. sWhere is ByRef, so the WHERE prefix added
        ' below is visible to the caller.
        Dim nI As Integer
        Dim sKey2 As String = ""
        Dim sTables() As String
        Dim sFields(1) As String
        Dim nCount As Integer

        On Error GoTo ERROR_FUNCTION

        If InStr(sTable, ",") > 0 Then
            sTables = Split(sTable, ",")
        Else
            ReDim sTables(1)
            sTables(0) = sTable
            sTables(1) = sTable
        End If
        ' If either table is missing, the function returns False before any link is made.
        If dbSource.IsExistTable(sTables(0)) = False Then Exit Function
        If dbTarget.IsExistTable(sTables(1)) = False Then Exit Function
        '
        MakeLinkTable(dbSource, dbTarget, sTables(0), "LinkHikitugi")
        If Len(Trim(sWhere)) > 0 And UCase(Left(sWhere, 6)) <> "WHERE " Then
            sWhere = "WHERE " & sWhere
        End If
        ' TOP 1 limits the target read to one row, since only its column schema is needed.
        Using rs As DataTable = dbTarget.DataTable("SELECT TOP 1 * FROM " & sTables(1))
            Using rsJ As DataTable = dbTarget.DataTable("SELECT * FROM LinkHikitugi " & sWhere & ";")
                ' Prefixes the linked columns with LinkHikitugi and wraps Double-to-Single pairs
                ' in CCur, so sFields(1) can be used directly in the SELECT.
                GetFieldList2("", "LinkHikitugi", rs, rsJ, sFields(0), sFields(1))
                nCount = rsJ.Rows.Count
            End Using
        End Using

        If nCount > 0 Then
            Dim aKeyName(0) As String
            Dim nKeyCount As Integer
            ' Keys are optional. An empty sKey leaves sKey2 empty, and the branch below then
            ' deletes target rows by sWhere alone.
            If sKey.Length > 0 Then
                aKeyName = Split(sKey, ",")
                nKeyCount = aKeyName.Length
                For nI = 0 To nKeyCount - 1
                    If Len(sKey2) = 0 Then
                        sKey2 = "([" & sTables(1) & "].[" & aKeyName(nI) & "]" & "=[LinkHikitugi].[" & aKeyName(nI) & "])"
                    Else
                        sKey2 = sKey2 & " AND ([" & sTables(1) & "].[" & aKeyName(nI) & "]" & "=[LinkHikitugi].[" & aKeyName(nI) & "])"
                    End If
                Next
            End If

            If Len(sKey2) = 0 Then
                ' Without keys, the target rows selected by sWhere, or all rows, are removed
                ' before the insert, so the target ends up as a filtered copy of the source.
                dbTarget.Execute("DELETE * FROM [" & sTables(1) & "] " & sWhere & ";")

            Else
                'キーが複数ある場合含まれる組み合わせのレコードに一旦抹消

                If nKeyCount = 1 Then
                    'キーが１つ
                    Dim sKeyIn As String = "[" & sTables(1) & "]." & aKeyName(0) & " " & "IN (SELECT [LinkHikitugi]." & aKeyName(0) & " FROM [LinkHikitugi])"
                    ' With one key, an IN subquery on LinkHikitugi limits the delete to target
                    ' rows whose key value occurs among the linked rows. sWhere, when present, is
                    ' ANDed in front of it.
                    If sWhere.Length = 0 Then
                        dbTarget.Execute("DELETE [" & sTables(1) & "].* FROM [" & sTables(1) & "]" & " WHERE " & sKeyIn & ";")
                    Else
                        dbTarget.Execute("DELETE [" & sTables(1) & "].* FROM [" & sTables(1) & "]" & " " & sWhere & " AND " & sKeyIn & ";")
                    End If

                Else
                    'キーが複数
                    Using rsKey As DataTable = dbTarget.DataTable("SELECT " & sKey & " FROM LinkHikitugi GROUP BY " & sKey & ";")
                        ' With several keys, each distinct key combination in LinkHikitugi gets
                        ' its own DELETE on the target. sWhere is not applied to these deletes.
                        Dim aKey() As String = sKey.Split(","c)
                        For nRow As Integer = 0 To rsKey.Rows.Count - 1
                            Dim sWhereKey As String = ""
                            For nCol As Integer = 0 To aKey.Length - 1
                                sWhereKey &= " AND " & aKey(nCol) & "="
                                ' String keys are quoted, with embedded quotes doubled; other
                                ' types are inserted as their text. A row with Code A'1 and Sub 3
                                ' gives Code='A''1' AND Sub=3.
                                Select Case rsKey.Columns(aKey(nCol)).DataType
                                    Case [Type].GetType("System.String")
                                        sWhereKey &= "'" & Replace(ThatsNull(rsKey.Rows(nRow)(aKey(nCol))), "'", "''") & "'"
                                    Case Else
                                        sWhereKey &= ThatsNull(rsKey.Rows(nRow)(aKey(nCol))) & ""
                                End Select
                            Next
                            ' Substring(5) removes the leading " AND " (five characters) from the
                            ' built condition.
                            dbTarget.Execute("DELETE FROM " & sTables(1) & " WHERE " & sWhereKey.Substring(5, sWhereKey.Length - 5))
                        Next
                    End Using
                End If
            End If

            'フィールド同士マッピングする
            If sFields(0) = "*" Then
                ' "*" means positional columns; otherwise the paired lists from GetFieldList2 map
                ' target columns to linked columns.
                dbTarget.Execute("INSERT INTO [" & sTables(1) & "] " & "SELECT " & sFields(1) & " FROM [LinkHikitugi] " & sWhere & ";")
            Else
                dbTarget.Execute("INSERT INTO [" & sTables(1) & "] (" & sFields(0) & ")" & " SELECT " & sFields(1) & " FROM [LinkHikitugi] " & sWhere & ";")
            End If
        End If

        ' The link is removed only if it exists.
        If dbTarget.IsExistTable("LinkHikitugi") Then
            dbTarget.Execute("DROP Table LinkHikitugi;")
        End If
        CopyTable = True
        Exit Function

ERROR_FUNCTION:
        If Err.Number Then
            Err.Clear()
        End If
    End Function
    '
    ' フィールドのリストを作成する
    ' 引数:
    '   rs1  DataTable １
    '   rs2  DataTable ２
    '
    Private Function GetFieldList2(ByVal sTable1 As String, ByVal sTable2 As String, ByRef rs1 As DataTable, ByRef rs2 As DataTable, ByRef spFieldList1 As String, ByRef spFieldList2 As String) As String
        ' Works like GetFieldList, but names are bracketed and can be prefixed with table names. A
        ' Double column in rs1 paired with a Single column in rs2 reads the rs2 value through
        ' CCur. The string return value is never set.
        Dim nI As Integer
        Dim nJ As Integer
        Dim nA As Integer
        Dim bConverted As Boolean = False
        Dim bConvertField As Boolean

        On Error GoTo ERROR_GETFIELDLIST

        spFieldList1 = ""
        spFieldList2 = ""
        ' A dot is added only to a non-empty prefix. CopyTable passes "" and "LinkHikitugi",
        ' giving [Price] and LinkHikitugi.[Price].
        If Len(sTable1) > 0 Then sTable1 = sTable1 & "."
        If Len(sTable2) > 0 Then sTable2 = sTable2 & "."
        For nI = 0 To rs1.Columns.Count - 1
            For nJ = 0 To rs2.Columns.Count - 1
                ' The same pairing rules as GetFieldList apply, including the trailing "1" variant
                ' in either direction.
                If UCase(rs1.Columns(nI).ColumnName) = UCase(rs2.Columns(nJ).ColumnName) Then
                    Exit For
                ElseIf UCase(rs1.Columns(nI).ColumnName) = UCase(rs2.Columns(nJ).ColumnName) & "1" AndAlso Right(rs1.Columns(nI).ColumnName, 1) <> "1" Then
                    Exit For
                ElseIf UCase(rs1.Columns(nI).ColumnName) & "1" = UCase(rs2.Columns(nJ).ColumnName) AndAlso Right(rs2.Columns(nJ).ColumnName, 1) <> "1" Then
                    Exit For
                End If
            Next
            If nJ <= rs2.Columns.Count - 1 Then
                If nI = nJ Then nA = nA + 1
                bConvertField = False
                ' DataType is compared with types looked up by name. A conversion blocks the "*"
                ' shortcut below, because "*" cannot carry the CCur wrapper.
                If rs1.Columns(nI).DataType.Equals([Type].GetType("System.Double")) AndAlso rs2.Columns(nJ).DataType.Equals([Type].GetType("System.Single")) Then
                    bConverted = True
                    bConvertField = True
                End If
                If Len(spFieldList1) = 0 Then
                    spFieldList1 = sTable1 & "[" & rs1.Columns(nI).ColumnName & "]"
                Else
                    spFieldList1 = spFieldList1 & "," & sTable1 & "[" & rs1.Columns(nI).ColumnName & "]"
                End If
                If Not bConvertField Then
                    If Len(spFieldList2) = 0 Then
                        spFieldList2 = sTable2 & "[" & rs2.Columns(nJ).ColumnName & "]"
                    Else
                        spFieldList2 = spFieldList2 & "," & sTable2 & "[" & rs2.Columns(nJ).ColumnName & "]"
                    End If
                Else
                    If Len(spFieldList2) = 0 Then
                        ' CCur converts to the database's currency type, which keeps four decimal
                        ' places, before the value goes into the Double column.
                        spFieldList2 = "CCur(" & sTable2 & "[" & rs2.Columns(nJ).ColumnName & "])"
                    Else
                        spFieldList2 = spFieldList2 & ",CCur(" & sTable2 & "[" & rs2.Columns(nJ).ColumnName & "])"
                    End If
                End If
            End If
        Next
        ' The "*" shortcut is used only when no conversion was needed, with the same position and
        ' count rules as in GetFieldList.
        If bConverted = False Then
            If nA = rs1.Columns.Count Then
                spFieldList1 = "*"
                If rs1.Columns.Count = rs2.Columns.Count Then
                    spFieldList2 = "*"
                End If
            End If
        End If
        Exit Function

ERROR_GETFIELDLIST:
        ' On any error both lists fall back to "*", which copies all columns by position.
        spFieldList1 = "*"
        spFieldList2 = "*"
        Err.Clear()
    End Function
    '
    ' バージョンを数値に置き換える最大４つ：１０進数で８桁
    ' 例　0,0.8,0,0 => "000000800"
    '
    Friend Function GetVersionNum(ByVal sVersion As String) As Integer
        ' Parses like GetVersionNumeric but with 1-based Mid, ThatsNullInt for each part, no stop
        ' after the fourth separator, and an Integer result.
        On Error Resume Next
        Dim sVER As String = ""
        Dim aVER(3) As Integer
        Dim nIdx As Integer = 0

        For nI As Integer = 1 To Len(sVersion)
            Dim sC As String = Mid(sVersion, nI, 1)
            Select Case sC
                Case "0" To "9"
                    sVER = sVER & sC
                Case ".", ","
                    If sVER <> "" Then
                        aVER(nIdx) = ThatsNullInt(sVER)
                    End If
                    sVER = ""
                    nIdx = nIdx + 1
                Case ";"
                    Exit For
            End Select
        Next
        If sVER <> "" Then aVER(nIdx) = ThatsNullInt(sVER)

        GetVersionNum = CInt(FormatPaddingZero(aVER(0), "0000") & FormatPaddingZero(aVER(1), "00") & FormatPaddingZero(aVER(2), "00") & FormatPaddingZero(aVER(3), "00"))
        If Err.Number Then
            Err.Clear()
        End If
    End Function
    '
    ' データベースのバージョンを調べる
    ' 引数:
    '   db    クラスDatabase データベース
    '   lMaj  数値（メジャー）
    '   lMin  数値（マイナー）
    '   lRev  数値（リビジョン）
    ' 戻り値:
    '   True  （db.ver >= 数値）の場合
    '   False （db.ver < 数値）の場合
    '
    Friend Function CheckDBVersion(ByRef db As ClassHandleDatabase, ByVal lMaj As Integer, ByVal lMin As Integer, ByVal lRev As Integer) As Boolean
        On Error Resume Next
        Dim bCheck As Boolean
        Dim sTemp As String
        ' The Version table's Ver value must have exactly three comma-separated parts, e.g.
        ' "3,2,10". Any other shape, or an empty value, leaves the result False.
        sTemp = db.ExecuteScalarString("SELECT Ver FROM Version")
        If sTemp <> "" Then
            Dim aVer() As String = sTemp.Split(","c)
            If UBound(aVer) = 2 Then
                ' Compares major, then minor, then revision. Stored "3,2,10" checked against
                ' (3,2,9) gives True; against (3,3,0) it gives False. Non-numeric parts count as 0
                ' through ThatsNullNum.
                If ThatsNullNum(aVer(0)) > lMaj Then
                    bCheck = True
                ElseIf ThatsNullNum(aVer(0)) = lMaj Then
                    If ThatsNullNum(aVer(1)) > lMin Then
                        bCheck = True
                    ElseIf ThatsNullNum(aVer(1)) = lMin Then
                        If ThatsNullNum(aVer(2)) >= lRev Then bCheck = True
                    End If
                End If
            End If
        End If
        If Err.Number Then
            Err.Clear()
        End If
        Return bCheck
    End Function
    '
    ' データベースのバージョンを取得する
    ' 引数:
    '   db    クラスDatabase データベース
    '   lMaj  数値（メジャー）
    '   lMin  数値（マイナー）
    '   lRev  数値（リビジョン）
    '
    Friend Sub GetDBVersion(ByRef db As ClassHandleDatabase, ByRef lMaj As Integer, ByRef lMin As Integer, ByRef lRev As Integer)
        On Error Resume Next

        Dim sTemp As String

        '
        '   引数の.mdbのバージョンを取得する
        '
        sTemp = db.ExecuteScalarString("SELECT Ver FROM Version")
        ' The ByRef outputs are left untouched when Ver is empty or does not have three parts, so
        ' callers must set them beforehand.
        If sTemp <> "" Then
            Dim sVer() As String = sTemp.Split(","c)
            If UBound(sVer) = 2 Then
                ' Non-numeric parts become 0 and fractional ones are floored, through
                ' ThatsNullInt.
                lMaj = ThatsNullInt(sVer(0))
                lMin = ThatsNullInt(sVer(1))
                lRev = ThatsNullInt(sVer(2))
            End If
        End If
        '
        If Err.Number Then
            Err.Clear()
        End If
    End Sub
    '
    ' データベースのバージョンを上げる
    ' 引数:
    '   dbSource クラスDatabase ソース
    '   dbTarget クラスDatabase ターゲット
    '
    Friend Sub LetDBVersion(ByRef dbSource As ClassHandleDatabase, ByRef dbTarget As ClassHandleDatabase)
        On Error Resume Next

        Dim sTemp As String
        '
        '   引数の.mdbのバージョンを取得する
        '
        sTemp = dbSource.ExecuteScalarString("SELECT Ver FROM Version")
        ' The source's Ver string must have three comma-separated parts; otherwise the target is
        ' not touched.
        If sTemp <> "" Then
            Dim sVer() As String = sTemp.Split(","c)
            If UBound(sVer) = 2 Then
                ' The string parts convert implicitly to the Integer parameters. The target takes
                ' the source's whole string only when it is older, so the stored version never
                ' moves backwards.
                If CheckDBVersion(dbTarget, sVer(0), sVer(1), sVer(2)) = False Then
                    ' Quotes are doubled for the SQL literal. The UPDATE has no WHERE clause, so
                    ' every row in Version receives the value.
                    dbTarget.Execute("UPDATE Version SET Ver='" & Replace(sTemp, "'", "''") & "'")
                End If
            End If
        End If
        If Err.Number Then
            Err.Clear()
        End If
    End Sub
    '
    ' データベースのバージョンを上げる
    ' 引数:
    '   dbTarget クラスDatabase ターゲット
    '   sVersion 数値（メジャー.マイナー.リビジョン）
    '   sComment バージョンについてのコメント（テストなど）
    '
    Friend Sub LetDBVersionString(ByRef dbTarget As ClassHandleDatabase, ByVal sVersion As String, Optional ByVal sComment As String = "")
        On Error Resume Next

        Dim sTemp As String
        '
        '   引数のバージョンを分割する
        '
        Dim sVer() As String = sVersion.Split(","c)
        ' sVersion must use commas like the stored Ver, e.g. "3,2,10". Any other shape is ignored.
        If UBound(sVer) = 2 Then
            If CheckDBVersion(dbTarget, sVer(0), sVer(1), sVer(2)) = False Then
                sTemp = "UPDATE Version SET Ver='" & Replace(sVersion, "'", "''") & "'"
                ' The comment is added to the same UPDATE only when given. Otherwise the existing
                ' Comment is kept.
                If Len(sComment) > 0 Then
                    sTemp = sTemp & ",Comment='" & Replace(sComment, "'", "''") & "'"
                End If
                dbTarget.Execute(sTemp)
            End If
        End If
        If Err.Number Then
            Err.Clear()
        End If
    End Sub
    '
    ' データベースにコメントを残す
    ' 引数:
    '   dbTarget クラスDatabase ターゲット
    '   sComment バージョンについてのコメント（テストなど）
    '
    Friend Sub LetDBVersionComment(ByRef dbTarget As ClassHandleDatabase, ByVal sComment As String, Optional ByVal bAdd As Boolean = False)
        On Error Resume Next

        ' With bAdd, the new entry is appended to the stored Comment unless it already appears
        ' followed by a comma. Without bAdd, the stored Comment is replaced.
        If bAdd = True Then
            Dim sComment2 As String
            sComment2 = dbTarget.ExecuteScalarString("SELECT Comment FROM Version")
            '２重記載しない
            If (sComment2 & ",").IndexOf(sComment & ",") = -1 Then
                ' No separator is inserted, so the entry must carry its own. With stored "A,B",
                ' adding ",C" gives "A,B,C". Adding ",C" again finds ",C," in "A,B,C," and leaves
                ' the text unchanged.
                sComment = sComment2 & sComment
            Else
                sComment = sComment2
            End If
        End If
        ' Quotes are doubled, and every Version row gets the Comment.
        dbTarget.Execute("UPDATE Version SET Comment='" & Replace(sComment, "'", "''") & "'")
        If Err.Number Then
            Err.Clear()
        End If
    End Sub
    '
    ' コメントがあるか調べる
    ' 引数:
    '   dbTarget クラスDatabase ターゲット
    '   sFind 検索文字列
    '
    Friend Function FindDBVersionComment(ByRef dbTarget As ClassHandleDatabase, ByVal sFind As String) As Boolean
        On Error Resume Next

        Dim sComment2 As String
        ' A comma is appended so the last entry also ends with one. The test is a substring search
        ' for sFind plus a comma, so "B" matches "A,B,C,".
        sComment2 = dbTarget.ExecuteScalarString("SELECT Comment FROM Version") & ","
        Dim bFind As Boolean = sComment2.IndexOf(sFind & ",") > -1
        If Err.Number Then
            Err.Clear()
        End If
        Return bFind
    End Function
    '
    ' あるコメントただし、年だけがあるか？
    ' 引数:
    '   dbTarget クラスDatabase ターゲット
    '   sFind 検索文字列
    '
    Friend Function FindDBVersionCommentYear(ByRef dbTarget As ClassHandleDatabase, ByVal sFind As String) As Boolean
        On Error Resume Next

        Dim sComment2 As String
        sComment2 = dbTarget.ExecuteScalarString("SELECT Comment FROM Version")
        ' Only the start of Comment is compared: a Comment beginning "X1,Y" matches sFind "X1". On
        ' error the result stays False.
        Dim bFind As Boolean = sComment2.StartsWith(sFind)
        If Err.Number Then
            Err.Clear()
        End If
        Return bFind
    End Function
    '
    ' mdbのコピー
    ' 引数:
    '   dbSource クラスDatabase ソース
    '   dbTarget クラスDatabase ターゲット
    ' sTable      テーブル１,テーブル２
    ' sSql（）    SQL文字列
    '
    Friend Sub CopyDbSql(ByRef dbSource As ClassHandleDatabase, ByRef dbTarget As ClassHandleDatabase, ByRef sTable As String, ParamArray sSql() As String)
        ' Links the source table into the target as LinkHikitugi, then runs the given SQL
        ' statements on the target in order, skipping empty ones. The statements can refer to
        ' LinkHikitugi; the link is dropped afterwards.
        Dim sTemp As String
        Dim sTables() As String

        On Error GoTo ERROR_FUNCTION

        If InStr(sTable, ",") > 0 Then
            sTables = Split(sTable, ",")
        Else
            ReDim sTables(1)
            sTables(0) = sTable
            sTables(1) = sTable
        End If
        ' If either table is missing, nothing is linked or executed.
        If dbSource.IsExistTable(sTables(0)) = False Then Exit Sub
        If dbTarget.IsExistTable(sTables(1)) = False Then Exit Sub
        '
        '   ソースとターゲットに指定された必要な主テーブル同士をリンクする
        '
        MakeLinkTable(dbSource, dbTarget, sTables(0), "LinkHikitugi")

        '   あらかじめ用意してきたSQL文をターゲット側で実行する
        '
        For Each sTemp In sSql
            If Len(sTemp) > 0 Then
                dbTarget.Execute(sTemp)
            End If
        Next
        If dbTarget.IsExistTable("LinkHikitugi") Then
            dbTarget.Execute("DROP Table LinkHikitugi;")
        End If
        Exit Sub

ERROR_FUNCTION:
        ' An error stops the remaining statements and leaves the link in place until the next
        ' MakeLinkTable drops it.
        If Err.Number Then
            Err.Clear()
        End If
    End Sub
    '
    ' データベースをバックアップする
    ' 引数:
    '   sPath          String  対象となる.mdbのパス
    '   bEraseSource   Boolean 元ファイルを削除するならtrue
    '
    Friend Sub MakeBackupFile(ByVal sPath As String, Optional ByVal bEraseSource As Boolean = False)
        On Error Resume Next
        Dim sDir As String
        Dim sFile As String
        Dim sBackFile As String

        ' The path must contain a backslash. A bare file name returns without making a backup.
        Dim lValue As Integer = InStrRev(sPath, "\")
        If lValue = 0 Then Exit Sub
        sDir = Left(sPath, lValue)
        sFile = Mid(sPath, lValue + 1)
        ' The name is cut at its first dot, so "data.v2.mdb" with gsToday "X" becomes "dataX.old"
        ' in the same directory.
        lValue = InStr(sFile, ".") 'exeのチェック
        If lValue <= 0 Then
            sBackFile = sFile & gsToday & ".old"
        Else
            sBackFile = Left(sFile, lValue - 1) & gsToday & ".old"
        End If

        ' An existing backup with the same gsToday stamp is never replaced, so only the first call
        ' per stamp produces one.
        If System.IO.File.Exists(sDir & sBackFile) Then
        Else
            If System.IO.File.Exists(sDir & sFile) Then
                If bEraseSource = False Then
                    System.IO.File.Copy(sDir & sFile, sDir & sBackFile)
                Else
                    ' With bEraseSource, the original is renamed instead of copied, so it no
                    ' longer exists under its old name.
                    FileSystem.Rename(sDir & sFile, sDir & sBackFile)
                End If
            End If
        End If
        '
        If Err.Number Then
            Err.Clear()
        End If
    End Sub
    '
    ' テーブル複製
    Friend Sub HikitugiUserDataBefore(ByRef dbSource As ClassHandleDatabase, ByRef dbTarget As ClassHandleDatabase, ByVal sTableName As String)
        ' Takes a snapshot before the table is refreshed: the source table's structure is cloned
        ' into the target as <name>Old, and the target's current rows are copied into it. This
        ' routine has no error handling, so failures reach the caller.
        CloneTable(dbSource.ConnectionPath, dbTarget, sTableName, sTableName & "Old")
        dbTarget.Execute("INSERT INTO " & sTableName & "Old SELECT * FROM " & sTableName & " WHERE 1;")
    End Sub


    Friend Sub HikitugiUserDataAfter(ByRef dbSource As ClassHandleDatabase, ByRef dbTarget As ClassHandleDatabase, ByVal sTableName As String)
        Dim sSql As String

        'ValxxxSの移行
        If UCase(sTableName) Like "VAL###" Then

            ' For names of the form VAL plus three digits (compared in upper case), the
            ' user-maintained price, user code and JPer columns come back from the snapshot for
            ' every Code present in both tables.
            sSql = "UPDATE " & sTableName & " INNER JOIN " & sTableName & "Old "
            sSql = sSql & "ON (" & sTableName & ".Code=" & sTableName & "Old.Code) "
            sSql = sSql & "SET " & sTableName & ".ValPrice1=" & sTableName & "Old.ValPrice1," & sTableName & ".ValPrice2=" & sTableName & "Old.ValPrice2," & sTableName & ".UserCode=" & sTableName & "Old.UserCode," & sTableName & ".JPer=" & sTableName & "Old.JPer;"
            dbTarget.Execute(sSql)

            sSql = "UPDATE " & sTableName & " INNER JOIN " & sTableName & "Old "
            sSql = sSql & "ON (" & sTableName & ".Code=" & sTableName & "Old.Code) "
            sSql = sSql & "SET " & sTableName & ".Search1=" & sTableName & "Old.Search1," & sTableName & ".Search2=" & sTableName & "Old.Search2 "
            ' Search1 and Search2 are restored only from snapshot rows whose MakeDay is set and
            ' not empty.
            sSql = sSql & "WHERE NOT ISNULL(" & sTableName & "Old.MakeDay) AND " & sTableName & "Old.MakeDay<>'';"
            dbTarget.Execute(sSql)

            ' Snapshot rows with codes of 18 to 34 characters replace any rows with the same code
            ' in the refreshed table, so those rows stay exactly as they were.
            sSql = "DELETE * "
            sSql = sSql & "FROM " & sTableName & " "
            sSql = sSql & "WHERE Code IN (SELECT Code FROM " & sTableName & "Old WHERE LEN(Code)>=18 AND LEN(Code)<35);"
            dbTarget.Execute(sSql)
            sSql = "INSERT INTO " & sTableName & " "
            sSql = sSql & "SELECT * "
            sSql = sSql & "FROM " & sTableName & "Old "
            sSql = sSql & "WHERE LEN(Code)>=18 AND LEN(Code)<35;"
            dbTarget.Execute(sSql)

            ' For codes of 35 characters or more, the refreshed table wins. Snapshot rows whose
            ' code also exists there are removed first, so the insert below adds back only codes
            ' missing from the refresh.
            sSql = "DELETE * "
            sSql = sSql & "FROM " & sTableName & "Old "
            sSql = sSql & "WHERE Code IN (SELECT Code FROM " & sTableName & " WHERE LEN(Code)>=35);"
            dbTarget.Execute(sSql)
            sSql = "INSERT INTO " & sTableName & " "
            sSql = sSql & "SELECT * "
            sSql = sSql & "FROM " & sTableName & "Old "
            sSql = sSql & "WHERE LEN(Code)>=35;"
            dbTarget.Execute(sSql)
        End If

        ' The Like pattern matches VAL, three digits and S. This branch joins on both Code and
        ' ValCode and carries over only Quantity2.
        If UCase(sTableName) Like "VAL###S" Then

            sSql = "UPDATE " & sTableName & " INNER JOIN " & sTableName & "Old "
            sSql = sSql & "ON (" & sTableName & ".Code=" & sTableName & "Old.Code) AND (" & sTableName & ".ValCode=" & sTableName & "Old.ValCode) "
            sSql = sSql & "SET " & sTableName & ".Quantity2=" & sTableName & "Old.Quantity2;"
            dbTarget.Execute(sSql)


            ' The same length bands as above apply, keyed on ValCode: 18 to 34 characters are
            ' restored from the snapshot, and 35 or more only fill in codes the refresh lacks.
            sSql = "DELETE * "
            sSql = sSql & "FROM " & sTableName & " "
            sSql = sSql & "WHERE ValCode IN (SELECT ValCode FROM " & sTableName & "Old WHERE LEN(ValCode)>=18 AND LEN(ValCode)<35);"
            dbTarget.Execute(sSql)
            sSql = "INSERT INTO " & sTableName & " "
            sSql = sSql & "SELECT * "
            sSql = sSql & "FROM " & sTableName & "Old "
            sSql = sSql & "WHERE LEN(ValCode)>=18 AND LEN(ValCode)<35;"
            dbTarget.Execute(sSql)

            sSql = "DELETE * "
            sSql = sSql & "FROM " & sTableName & "Old "
            sSql = sSql & "WHERE ValCode IN (SELECT ValCode FROM " & sTableName & " WHERE LEN(ValCode)>=35);"
            dbTarget.Execute(sSql)
            sSql = "INSERT INTO " & sTableName & " "
            sSql = sSql & "SELECT * "
            sSql = sSql & "FROM " & sTableName & "Old "
            sSql = sSql & "WHERE LEN(ValCode)>=35;"
            dbTarget.Execute(sSql)
        End If

        ' The snapshot is dropped at the end. If an error stops the routine earlier, it stays
        ' until CloneTable drops it on the next run.
        dbTarget.Execute("DROP Table " & sTableName & "Old;")
    End Sub
    '
    ' 物件データベースの登録値を変更する
    ' 引数:
    '   sFileFullName ファイルのフルパス
    '   sSection セクション
    '   sKey キー
    '   sValue 値
    '
    Friend Sub PutXmlSetting(ByVal sFileFullName As String, ByVal sSection As String, ByVal sKey As String, ByVal sValue As String)
        ' Writes one value at Root/section/key, creating the section and key elements when they
        ' are missing. Nothing happens when the file does not exist.
        On Error Resume Next
        Dim xmlDoc As New System.Xml.XmlDocument
        ' Without a resolver, external DTDs and entities are not fetched while loading.
        xmlDoc.XmlResolver = Nothing
        If File.Exists(sFileFullName) = True Then
            xmlDoc.Load(sFileFullName)

            Dim xmlnodelst As System.Xml.XmlNodeList
            ' Section and key go directly into the XPath and are used as element names, so they
            ' must be valid XML names without path characters.
            xmlnodelst = xmlDoc.SelectNodes("Root/" & sSection & "/" & sKey)
            If xmlnodelst.Count > 0 Then
                ' When duplicates exist, only the first matching node is updated.
                For Each item As System.Xml.XmlNode In xmlnodelst
                    '既にある場合、値を上書き
                    item.InnerText = sValue
                    Exit For
                Next
            Else
                '新しい項目を追加
                Dim xmlnodeSection As System.Xml.XmlNode
                xmlnodeSection = xmlDoc.SelectSingleNode("Root/" & sSection)
                ' A missing section is created under Root and looked up again, so the key is
                ' appended to the new element.
                If xmlnodeSection Is Nothing Then
                    '新しいセクションを追加
                    Dim xmlnodeRoot As System.Xml.XmlNode = xmlDoc.SelectSingleNode("Root")
                    Dim xmlNewSection As System.Xml.XmlElement = xmlDoc.CreateElement(sSection)
                    xmlnodeRoot.AppendChild(xmlNewSection)
                    xmlnodeSection = xmlDoc.SelectSingleNode("Root/" & sSection)
                    xmlNewSection = Nothing
                    xmlnodeRoot = Nothing
                End If
                Dim xmlNewkey As System.Xml.XmlElement = xmlDoc.CreateElement(sKey)
                xmlNewkey.InnerText = sValue
                xmlnodeSection.AppendChild(xmlNewkey)
                xmlNewkey = Nothing
                xmlnodeSection = Nothing

            End If
            xmlnodelst = Nothing
            ' The file is saved only after a successful load of an existing file.
            xmlDoc.Save(sFileFullName)
        End If
        xmlDoc = Nothing
        If Err.Number Then
            Err.Clear()
        End If
    End Sub
    '
    ' データベースから値を取得する
    ' 引数:
    '   sFileFullName  物件データベースのフルパス
    '   sSection セクション
    '   sKey キー
    '   ※デフォルト値 String.Empty
    '
    Friend Function GetXmlSettingStr(ByVal sFileFullName As String, ByVal sSection As String, ByVal sKey As String) As String
        On Error Resume Next
        Dim xmlDoc As New System.Xml.XmlDocument
        xmlDoc.XmlResolver = Nothing
        Dim sAns As String = ""

        ' Returns the text of the first Root/section/key node, or "" when the file or node is
        ' missing or loading fails.
        If File.Exists(sFileFullName) = True Then
            xmlDoc.Load(sFileFullName)

            Dim xmlnodelst As System.Xml.XmlNodeList
            xmlnodelst = xmlDoc.SelectNodes("Root/" & sSection & "/" & sKey)
            For Each item As System.Xml.XmlNode In xmlnodelst
                sAns = item.InnerText
                Exit For
            Next
            xmlnodelst = Nothing
        End If
        xmlDoc = Nothing
        If Err.Number Then
            Err.Clear()
        End If
        GetXmlSettingStr = sAns
    End Function
    '
    ' データベースから値を取得する
    ' 引数:
    '   sFileFullName  物件データベースのフルパス
    '   sSection セクション
    '   sKey キー
    '   ※デフォルト値 0
    '
    Friend Function GetXmlSettingInteger(ByVal sFileFullName As String, ByVal sSection As String, ByVal sKey As String) As Integer
        ' Reads the value as a Decimal, then floors it through ThatsNullInt: "7.9" gives 7, and a
        ' missing value gives 0.
        GetXmlSettingInteger = ThatsNullInt(GetXmlSettingNum(sFileFullName, sSection, sKey))
    End Function
    '
    ' データベースから値を取得する
    ' 引数:
    '   sFileFullName  物件データベースのフルパス
    '   sSection セクション
    '   sKey キー
    '   ※デフォルト値 0
    '
    Friend Function GetXmlSettingNum(ByVal sFileFullName As String, ByVal sSection As String, ByVal sKey As String) As Decimal
        On Error Resume Next
        Dim xmlDoc As New System.Xml.XmlDocument
        xmlDoc.XmlResolver = Nothing
        Dim dAns As Decimal = 0

        If File.Exists(sFileFullName) = True Then
            xmlDoc.Load(sFileFullName)

            Dim xmlnodelst As System.Xml.XmlNodeList
            xmlnodelst = xmlDoc.SelectNodes("Root/" & sSection & "/" & sKey)
            For Each item As System.Xml.XmlNode In xmlnodelst
                ' Only the first matching node is read. Non-numeric text gives 0 through
                ' ThatsNullNum.
                dAns = ThatsNullNum(item.InnerText)
                Exit For
            Next
            xmlnodelst = Nothing
        End If
        xmlDoc = Nothing
        If Err.Number Then
            Err.Clear()
        End If
        GetXmlSettingNum = dAns
    End Function
    '
    ' 都道府県名が正しいかどうかを調べる
    ' 有効なら"北海道"、"東京都"、"大阪府"、"京都府"、"都道府県名"を返す
    ' 無効なら引数をそのまま返す
    '
    Friend Function GetPrefFullName(ByRef sKen As String) As String
        ' Maps a prefecture name written without its suffix to the full name with the correct
        ' suffix (道, 都, 府 or 県), e.g. 大阪 becomes 大阪府. Matching is exact, so any other text,
        ' including an already complete name, is returned unchanged.
        Dim sPrefAns As String

        Select Case sKen
            Case "北海"
                sPrefAns = "北海道"
            Case "青森"
                sPrefAns = "青森県"
            Case "岩手"
                sPrefAns = "岩手県"
            Case "宮城"
                sPrefAns = "宮城県"
            Case "秋田"
                sPrefAns = "秋田県"
            Case "山形"
                sPrefAns = "山形県"
            Case "福島"
                sPrefAns = "福島県"

            Case "茨城"
                sPrefAns = "茨城県"
            Case "栃木"
                sPrefAns = "栃木県"
            Case "群馬"
                sPrefAns = "群馬県"
            Case "埼玉"
                sPrefAns = "埼玉県"
            Case "千葉"
                sPrefAns = "千葉県"
            Case "東京"
                sPrefAns = "東京都"
            Case "神奈川"
                sPrefAns = "神奈川県"

            Case "新潟"
                sPrefAns = "新潟県"
            Case "富山"
                sPrefAns = "富山県"
            Case "石川"
                sPrefAns = "石川県"
            Case "福井"
                sPrefAns = "福井県"
            Case "山梨"
                sPrefAns = "山梨県"
            Case "長野"
                sPrefAns = "長野県"
            Case "岐阜"
                sPrefAns = "岐阜県"
            Case "静岡"
                sPrefAns = "静岡県"
            Case "愛知"
                sPrefAns = "愛知県"

            Case "三重"
                sPrefAns = "三重県"
            Case "滋賀"
                sPrefAns = "滋賀県"
            Case "京都"
                sPrefAns = "京都府"
            Case "大阪"
                sPrefAns = "大阪府"
            Case "兵庫"
                sPrefAns = "兵庫県"
            Case "奈良"
                sPrefAns = "奈良県"
            Case "和歌山"
                sPrefAns = "和歌山県"

            Case "鳥取"
                sPrefAns = "鳥取県"
            Case "島根"
                sPrefAns = "島根県"
            Case "岡山"
                sPrefAns = "岡山県"
            Case "広島"
                sPrefAns = "広島県"
            Case "山口"
                sPrefAns = "山口県"

            Case "徳島"
                sPrefAns = "徳島県"
            Case "香川"
                sPrefAns = "香川県"
            Case "愛媛"
                sPrefAns = "愛媛県"
            Case "高知"
                sPrefAns = "高知県"

            Case "福岡"
                sPrefAns = "福岡県"
            Case "佐賀"
                sPrefAns = "佐賀県"
            Case "長崎"
                sPrefAns = "長崎県"
            Case "熊本"
                sPrefAns = "熊本県"
            Case "大分"
                sPrefAns = "大分県"
            Case "宮崎"
                sPrefAns = "宮崎県"
            Case "鹿児島"
                sPrefAns = "鹿児島県"

            Case "沖縄"
                sPrefAns = "沖縄県"
            Case Else
                sPrefAns = sKen
        End Select

        Return sPrefAns

    End Function
    '
    ' ファイルが存在してアクセス可能化調べる
    ' 引数:
    '   sFile フルパス
    ' 戻り値:
    '   True 存在しアクセス可能
    '   False 存在しないかアクセス不可
    '
    Friend Function CheckFileAccess(ByRef sFile As String) As Boolean
        ' Makes up to ten attempts to open the file with LockRead, about 100 ms apart with
        ' DoEvents in between, so a briefly busy file has about a second to become free.
        Dim hFile As Integer
        Dim lLooper As Integer

        On Error Resume Next

        '
        '   ファイルが存在しなければ、処理を抜ける
        '
        If File.Exists(sFile) = True Then
            ' One file number is taken from FreeFile and reused for every attempt.
            hFile = FreeFile()
            lLooper = 0
            '
            '   10回以上試すなら、タイムアウト
            '
            Do While lLooper < 10
                ' Opening in Random mode with a read lock fails while another process holds the
                ' file in a conflicting way. The handle is closed right away because only the open
                ' itself is being tested.
                FileSystem.FileOpen(hFile, sFile, OpenMode.Random, OpenAccess.Default, OpenShare.LockRead)
                FileSystem.FileClose(hFile)
                If Err.Number Then
                    Err.Clear()
                    lLooper += 1
                    If lLooper >= 10 Then
                        Exit Do
                    Else
                        Threading.Thread.Sleep(1000 \ 10)
                        Application.DoEvents()
                    End If
                Else
                    Exit Do
                End If
            Loop
            ' True when an attempt succeeded before the tenth failure; a missing file gives False.
            CheckFileAccess = (lLooper < 10)
        Else
            CheckFileAccess = False
        End If
        If Err.Number Then
            Err.Clear()
        End If
    End Function
    '
    ' サーバーをアップデートする場合に限り、ファイルルにアクセス可能を調べる
    ' 引数:
    '   sTargetFullPath フルパス
    ' 戻り値:
    '   True 処理を中止する
    '   False 続行する
    '
    Friend Function CheckFileAccessOnServer(ByRef sTargetFullPath As String) As Boolean
        On Error Resume Next

        Dim bCancel As Boolean
        ' Checks only when gbUpdateServer is set; otherwise returns False (continue) without
        ' checking.
        If gbUpdateServer = True Then
            Dim bLoop As Boolean
            Do
                bLoop = False
                ' Keeps asking the user to close other programs and retries until the file becomes
                ' accessible (returns False) or the user cancels (returns True).
                If CheckFileAccess(sTargetFullPath) = False Then
                    bLoop = True
                    Dim sFi As String = System.IO.Path.GetFileName(sTargetFullPath)
                    If gbUpdateServer = True Then sFi &= "（サーバー）"
                    If MsgBox("更新対象のファイルが使用中です。（" & sFi & "）" & vbCrLf & "関連ソフトを終了してから「OK」ボタンをクリックして再実行してください。" & vbCrLf & vbCrLf & "アップデート処理を中止する場合は「キャンセル」ボタンをクリックします。", MsgBoxStyle.OkCancel, gsAppTitle) = MsgBoxResult.Cancel Then
                        bCancel = True
                        Exit Do
                    End If
                End If
            Loop While bLoop
        End If
        Return bCancel

        If Err.Number Then
            Err.Clear()
        End If
    End Function
    '
    ' テーブル移動
    ' 引数:
    '   clsDbSource クラスDatabase ソース
    '   clsDbTarget クラスDatabase ターゲット
    '   sTable      TABLE
    '   sWhere      WHERE句
    '   sKey        キー
    '
    Friend Function DeleteTable(ByRef dbSource As ClassHandleDatabase, ByRef dbTarget As ClassHandleDatabase, ByRef sTable As String, Optional ByRef sWhere As String = "", Optional ByRef sKey As String = "") As Boolean
        ' Follows CopyTable's steps up to the delete but inserts nothing. Target rows with key
        ' matches in the linked source are removed, or rows selected by sWhere alone. Returns True
        ' on reaching the end.
        Dim nI As Integer
        Dim sKey2 As String = ""
        Dim sTables() As String
        Dim sFields(1) As String
        Dim nCount As Integer

        On Error GoTo ERROR_FUNCTION

        If InStr(sTable, ",") > 0 Then
            sTables = Split(sTable, ",")
        Else
            ReDim sTables(1)
            sTables(0) = sTable
            sTables(1) = sTable
        End If
        If dbSource.IsExistTable(sTables(0)) = False Then Exit Function
        If dbTarget.IsExistTable(sTables(1)) = False Then Exit Function
        '
        MakeLinkTable(dbSource, dbTarget, sTables(0), "LinkHikitugi")
        If Len(Trim(sWhere)) > 0 And UCase(Left(sWhere, 6)) <> "WHERE " Then
            sWhere = "WHERE " & sWhere
        End If
        ' GetFieldList2 runs here, but only the linked row count decides whether the delete runs.
        Using rs As DataTable = dbTarget.DataTable("SELECT TOP 1 * FROM " & sTables(1))
            Using rsJ As DataTable = dbTarget.DataTable("SELECT * FROM LinkHikitugi " & sWhere & ";")
                GetFieldList2("", "LinkHikitugi", rs, rsJ, sFields(0), sFields(1))
                nCount = rsJ.Rows.Count
            End Using
        End Using

        If nCount > 0 Then
            ' Builds the same bracketed key-join condition as CopyTable2, one equality per
            ' comma-separated key.
            Dim aKeyName() As String = Split(sKey, ",")
            For nI = 0 To UBound(aKeyName)
                If Len(sKey2) = 0 Then
                    sKey2 = "([" & sTables(1) & "].[" & aKeyName(nI) & "]" & "=[LinkHikitugi].[" & aKeyName(nI) & "])"
                Else
                    sKey2 = sKey2 & " AND ([" & sTables(1) & "].[" & aKeyName(nI) & "]" & "=[LinkHikitugi].[" & aKeyName(nI) & "])"
                End If
            Next
            If Len(sKey2) = 0 Then
                dbTarget.Execute("DELETE * FROM [" & sTables(1) & "] " & sWhere & ";")
            Else
                ' The join delete keeps only target rows with no key match. Key names in sWhere
                ' are qualified with LinkHikitugi.
                dbTarget.Execute("DELETE [" & sTables(1) & "].* FROM [" & sTables(1) & "] INNER JOIN " & "[LinkHikitugi] ON " & sKey2 & " " & GetWhereNormalize(sWhere, "LinkHikitugi", sKey) & ";")
            End If
        End If
        If dbTarget.IsExistTable("LinkHikitugi") Then
            dbTarget.Execute("DROP Table LinkHikitugi;")
        End If
        DeleteTable = True
        Exit Function

ERROR_FUNCTION:
        If Err.Number Then
            Err.Clear()
        End If
    End Function
    '
    ' 物件データベースのユーザー登録値を変更する
    ' 引数:
    '   sSection セクション
    '   sKey キー
    '   sValue 値
    '
    Friend Sub PutXmlSettingCustomizeData(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String)
        ' Writes the value into the target's LandSetting.xml only when the target's current value
        ' equals the application copy's, i.e. it has not been changed there. Both files must
        ' exist.
        On Error Resume Next

        '   ソースの設定ファイル
        '
        Dim sPath1 As String = gsAppPath & "LandSetting.xml"
        If System.IO.File.Exists(sPath1) = False Then Exit Sub
        '
        '   ターゲットの設定ファイル
        '
        Dim sPath2 As String = gsTargetPath & "LandSetting.xml"
        If System.IO.File.Exists(sPath2) = False Then Exit Sub

        Dim sVer1 As String = GetXmlSettingStr(sPath1, sSection, sKey)
        Dim sVer2 As String = GetXmlSettingStr(sPath2, sSection, sKey)
        ' Example: app "A" and target "A" means the new value is written; target "B" is kept as it
        ' is.
        If sVer1 = sVer2 Then
            PutXmlSetting(sPath2, sSection, sKey, sValue)
        End If

        If Err.Number Then
            Err.Clear()
        End If
    End Sub
    '
    ' 数値のフォーマット指定で先行ゼロを詰める
    ' 引数:
    '   o 任意の値
    '   ZeroFormat フォーマット指定子
    ' 戻り値:
    '   フォーマットしたパターン
    '
    Friend Function FormatPaddingZero(ByVal o As Object, ByVal ZeroFormat As String) As String
        On Error Resume Next

        ' Nothing gives "". Other values go through ThatsNullNum, so non-numeric input prints as
        ' zero: ("x","000") gives "000", (5,"00") gives "05", and the format rounds fractions, so
        ' (2.6,"00") gives "03".
        If o Is Nothing Then
            FormatPaddingZero = ""
        Else
            '--------------------------------------------------
            '書式を整える
            Dim d As Decimal = ThatsNullNum(o)
            ' An empty format falls back to "0", which prints the whole number with no padding.
            If ThatsNull(ZeroFormat).Length = 0 Then ZeroFormat = "0"
            FormatPaddingZero = d.ToString(ZeroFormat)
        End If
        '
        If Err.Number Then
            Err.Clear()
        End If
    End Function
    '
    ' 日付のフォーマット指定で先行ゼロを詰める
    ' 引数:
    '   o 任意の値
    '   DateFormat フォーマット指定子
    '
    '   DateFormat.Length=1で０パディングする
    ' 戻り値:
    '   フォーマットしたパターン
    '
    Friend Function FormatDate(ByVal o As Object, ByVal DateFormat As String) As String
        On Error Resume Next
        If o Is Nothing Then
            FormatDate = "" : Exit Function
        End If

        FormatDate = ""
        Dim bPaddingzero As Boolean
        ' A single-character format such as "d" would be a .NET standard format (short date). The
        ' literal prefix turns it into a custom format, so "d" yields the day number, e.g. "5",
        ' and the prefix is cut off afterwards.
        If DateFormat.Length = 1 Then
            DateFormat = "仮" & DateFormat
            bPaddingzero = True
        End If
        '--------------------------------------------------
        If IsDate(o) Then
            Dim d As DateTime = CDate(o)
            FormatDate = d.ToString(DateFormat)
        Else
            FormatDate = ThatsNull(o)
        End If
        ' Removes the one prefix character produced by the custom format above.
        If bPaddingzero And DateFormat.StartsWith("仮") Then FormatDate = FormatDate.Substring(1)
        If Err.Number Then
            Err.Clear()
        End If
    End Function
    '
    ' 関連づけられたアプリケーションでファイルを開く
    ' 引数:
    '   sFileName ファイル名
    ' 戻り値:
    '   True アプリケーションが見つかった場合
    '   False アプリケーションが見つからなかった場合
    '
    Friend Function ExecuteFile(ByVal sFileName As String, ByVal sArguments As String, ByVal bWaitForExit As Boolean, Optional ByVal eWindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As Boolean
        ' Returns False when the file does not exist or Start throws. It waits for the started
        ' program to exit only when bWaitForExit is set. The Using block disposes the Process
        ' object, not the program.
        ExecuteFile = True
        If File.Exists(sFileName) Then
            Using Proccess As New Process
                Try
                    Proccess.StartInfo.FileName = sFileName
                    Proccess.StartInfo.Arguments = sArguments
                    Proccess.StartInfo.Verb = "Open"
                    Proccess.StartInfo.WindowStyle = eWindowStyle
                    Proccess.Start()
                    If bWaitForExit Then Proccess.WaitForExit()
                Catch
                    ExecuteFile = False
                End Try
            End Using
        Else
            ExecuteFile = False
        End If
    End Function
    '
    ' 2つのデータベースに同じテーブルを作る
    ' 引数:
    '   clsDbSource データベース（From）
    '   clsDbTarget データベース（To）
    '   sSourceTable テーブル名（From）
    '   sTargetTable テーブル名（To）
    ' 戻り値:
    '
    Friend Function MakeLinkTable(ByVal clsDbSource As ClassHandleDatabase, ByVal clsDbTarget As ClassHandleDatabase, ByVal sSourceTable As String, ByVal sTargetTable As String) As Integer

        ' Overload that takes the source connection's file path and forwards everything else.
        MakeLinkTable(clsDbSource.ConnectionPath, clsDbTarget, sSourceTable, sTargetTable)
    End Function
    '
    ' 2つのデータベースに同じテーブルを作る
    ' 引数:
    '   sDbSource データベースパス（From）
    '   clsDbTarget データベース（To）
    '   sSourceTable テーブル名（From）
    '   sTargetTable テーブル名（To）
    ' 戻り値:
    '
    Friend Function MakeLinkTable(ByVal sDbSourcePath As String, ByVal clsDbTarget As ClassHandleDatabase, ByVal sSourceTable As String, ByVal sTargetTable As String) As Integer

        '   テーブルがすでにある場合は、テーブルを一旦削除する
        '
        If clsDbTarget.IsExistTable(sTargetTable) Then
            ' An existing table with the target name is dropped first, which also clears a
            ' LinkHikitugi left behind by an earlier failed transfer.
            clsDbTarget.Execute("DROP Table " & sTargetTable & ";")
        End If
        '
        '
        '   ファイルが見つからない場合は、戻る
        '
        If System.IO.File.Exists(sDbSourcePath) = False Then Exit Function
        If System.IO.File.Exists(clsDbTarget.ConnectionPath) = False Then Exit Function

        '   リンク
        '
        gclsHandleDao.MakeLinkTable(sDbSourcePath, clsDbTarget.ConnectionPath, sSourceTable, sTargetTable)
        ' gclsHandleDao creates the link against the file. The target connection is then closed
        ' and reopened before checking for the new table.
        clsDbTarget.ConnectionClose("")
        clsDbTarget.ConnectionOpen("")

        '
        '   生成が終わるまで待つ
        '   待機
        '
        Do Until clsDbTarget.IsExistTable(sTargetTable)
            '   まだ生成が終わっていない場合は、0.1秒待つ
            '
            If clsDbTarget.IsExistTable(sTargetTable) = False Then
                ' Polls every 100 ms, reopening the connection each time, until the table is
                ' visible. The loop has no attempt limit.
                System.Threading.Thread.Sleep(1000 \ 10)
            End If

            '   再度データベースを閉じ、開き直す
            '
            clsDbTarget.ConnectionClose("")
            clsDbTarget.ConnectionOpen("")
        Loop

        ' A fixed 400 ms pause follows once the table is visible.
        Threading.Thread.Sleep(400)
    End Function
    '
    ' 2つのデータベースに同じテーブルを作る
    ' 引数:
    '   sDbSourcePath データベースパス（From）
    '   clsDbTarget データベース（To）
    '   sSourceTable テーブル名（From）
    '   sTargetTable テーブル名（To）
    ' 戻り値:
    '
    Friend Function CloneTable(ByVal sDbSourcePath As String, ByVal clsDbTarget As ClassHandleDatabase, ByVal sSourceTable As String, ByVal sTargetTable As String) As Integer

        '   ターゲットデータベースにテーブルがすでにある場合は、テーブルを一旦削除する
        '
        If clsDbTarget.IsExistTable(sTargetTable) Then
            ' Same drop-first rule as MakeLinkTable. The Hikitugi Before routines use this to
            ' create the <name>Old snapshot, replacing any earlier one.
            clsDbTarget.Execute("DROP Table " & sTargetTable & ";")
        End If
        '
        '   ファイルが見つからない場合は、戻る
        '
        If System.IO.File.Exists(sDbSourcePath) = False Then Exit Function
        If System.IO.File.Exists(clsDbTarget.ConnectionPath) = False Then Exit Function

        '   テーブルを複製する
        '
        gclsHandleDao.CloneTable(sDbSourcePath, clsDbTarget.ConnectionPath, sSourceTable, sTargetTable)
        ' gclsHandleDao copies the table into the target file, so the connection is reopened
        ' before checking for it.
        clsDbTarget.ConnectionClose("")
        clsDbTarget.ConnectionOpen("")

        '
        '   生成が終わるまで待つ
        '
        Do Until clsDbTarget.IsExistTable(sTargetTable)
            '   まだ生成が終わっていない場合は、0.1秒待つ
            '
            If clsDbTarget.IsExistTable(sTargetTable) = False Then
                ' Polls and reopens the connection like MakeLinkTable, without an attempt limit,
                ' then pauses 200 ms.
                System.Threading.Thread.Sleep(1000 \ 10)
            End If

            '   再度データベースを閉じ、開き直す
            '
            clsDbTarget.ConnectionClose("")
            clsDbTarget.ConnectionOpen("")
        Loop
        '
        '   待機
        '
        Threading.Thread.Sleep(1000 \ 5)
    End Function
    '
    ' オブジェクトを解放する
    ' 引数:
    '   o 対象のオブジェクト変数
    '   force True:FinalReleaseComObject, False:ReleaseComObject
    '
    Friend Sub ReleaseObject(Of T)(ByRef o As T, ByVal force As Boolean)
        On Error Resume Next
        If o Is Nothing = False Then
            ' Objects that are not COM objects are left alone, including the caller's reference.
            ' ReleaseComObject lowers the wrapper's reference count by one, while
            ' FinalReleaseComObject takes it to zero. The ByRef variable is then set to Nothing.
            If System.Runtime.InteropServices.Marshal.IsComObject(o) = True Then
                If force Then
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(o)
                Else
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
                End If
                o = Nothing
            End If
        End If
        '
        If Err.Number Then
            Err.Clear()
        End If
    End Sub
    '
    ' 整備信用枚数の照合
    ' 引数:
    '   lValueA 信用枚数
    ' 戻り値:
    '   True  信用枚数は正しい
    '   False 信用枚数は正しくない
    '
    Friend Function CheckMenteNumber(ByVal lValueA As Integer) As Boolean
        ' Builds an eight-digit check value from the CdNo and KeyCode found by GetCdNo. It then
        ' decrypts the comma list from the [UpdateData] section of the fixed update file, using
        ' the key from GetShortP and GetLongP, and reports whether the value appears as a whole
        ' entry.
        On Error Resume Next

        Dim sCdNo As String = ""
        Dim sKey As String = ""

        If GetCdNo(sCdNo, sKey) = False Then Return False
        ' A missing InstList.ini, or a missing CdNo or KeyCode line, gives False before any
        ' arithmetic.
        If sCdNo = "" Or sKey = "" Then Return False

        ' Each term reads fixed 1-based character ranges with Mid and converts them with Val,
        ' which reads leading digits and gives 0 for text without digits. The Double total is
        ' rounded to Integer on assignment.
        Dim lValueA1 As Integer = Val(Mid(sCdNo, 6, 2)) * 123123# + Val(CStr(CDbl(Mid(sCdNo, 5, 2)) * 28#)) - Val(CStr(CDbl(Mid(sCdNo, 6, 3)) * 9#)) + 1.23456789E+08
        Dim lValueA2 As Integer = Val(Mid(sKey, 1, 4)) * 5697& + Val(Mid(sKey, 5, 2)) + Val(CStr(CDbl(Mid(sKey, 6, 3)) * 1123#))
        Dim lValueA3 As Integer = Val(Mid(sKey, 2, 1)) * Val(Mid(sCdNo, 4, 1)) * Val(Mid(sKey, 3, 2)) + Val(Mid(sKey, 8, 1))
        Dim lValueA4 As Integer = Val(Mid(sCdNo, 1, 4)) + Val(Mid(sCdNo, 5, 4)) + Val(Mid(sKey, 1, 4)) + Val(Mid(sKey, 5, 4))
        ' The four terms are added with Integer arithmetic before formatting.
        Dim lValueA5 As Integer = lValueA1 + lValueA2 + lValueA3 + lValueA4
        ' Left-pads with zeros and keeps the last eight characters: 123456 gives "00123456", and
        ' 1234567890 gives "34567890".
        Dim sValueA6 As String = Right("0000000000" & lValueA5.ToString, 8)

        '整備ファイルを読込む
        If File.Exists(gsAppPath & "ml2025updateR0804.ini") = True Then
            ' ReadUpdateData concatenates the values of the [UpdateData] section into one
            ' encrypted string.
            Dim sText As String = ReadUpdateData("ml2025updateR0804.ini")

            '復号化
            sText = "," & DecryptString(sText, GetShortP() & "_" & GetLongP()) & ","
            ' Counts commas by the length difference. A list with more than 1000 separators is
            ' rejected outright.
            If Len(sText) - Len(Replace(sText, ",", "")) > 1000 Then
                Return False
            End If
            ' Both the list and the value are wrapped in commas, so only a whole entry matches and
            ' not part of a longer one.
            Return sText.IndexOf("," & sValueA6 & ",") > -1    '照合
        Else
            Return False
        End If
        '
        If Err.Number Then
            Err.Clear()
        End If
    End Function
    '
    ' 整備信用枚数の照合
    ' 引数:
    '   sValue 信用枚数
    ' 戻り値:
    '   True  信用枚数は正しい
    '   False 信用枚数は正しくない
    '
    Friend Function CheckMenteNumberB(ByVal sValue As String) As Boolean
        ' Same computation as CheckMenteNumber, but the encrypted list is passed in instead of
        ' read from the file. sValue is ByVal, so the caller's string is unchanged.
        On Error Resume Next

        Dim sCdNo As String = ""
        Dim sKey As String = ""

        If GetCdNo(sCdNo, sKey) = False Then
            CheckMenteNumberB = False
        ElseIf sCdNo = "" Or sKey = "" Then
            CheckMenteNumberB = False
        Else
            Dim lValueA1 As Integer = Val(Mid(sCdNo, 6, 2)) * 123123# + Val(CStr(CDbl(Mid(sCdNo, 5, 2)) * 28#)) - Val(CStr(CDbl(Mid(sCdNo, 6, 3)) * 9#)) + 1.23456789E+08
            Dim lValueA2 As Integer = Val(Mid(sKey, 1, 4)) * 5697& + Val(Mid(sKey, 5, 2)) + Val(CStr(CDbl(Mid(sKey, 6, 3)) * 1123#))
            Dim lValueA3 As Integer = Val(Mid(sKey, 2, 1)) * Val(Mid(sCdNo, 4, 1)) * Val(Mid(sKey, 3, 2)) + Val(Mid(sKey, 8, 1))
            Dim lValueA4 As Integer = Val(Mid(sCdNo, 1, 4)) + Val(Mid(sCdNo, 5, 4)) + Val(Mid(sKey, 1, 4)) + Val(Mid(sKey, 5, 4))
            Dim lValueA5 As Integer = lValueA1 + lValueA2 + lValueA3 + lValueA4
            Dim sValueA6 As String = Right("0000000000" & CStr(lValueA5), 8)
            sValue = "," & DecryptString(sValue, GetShortP() & "_" & GetLongP()) & ","
            If Len(sValue) - Len(Replace(sValue, ",", "")) > 1000 Then
                CheckMenteNumberB = False
            Else
                ' InStr is 1-based, so any position above zero means the wrapped value was found
                ' as a whole entry.
                CheckMenteNumberB = (InStr(sValue, "," & sValueA6 & ",") > 0)
            End If
            '
            If Err.Number Then
                Err.Clear()
            End If
        End If
    End Function
    '
    ' 整備信用枚数の照合
    ' 引数  sFileName 整備ファイル名
    ' 戻り値:
    '
    Friend Function CheckMenteNumberUpdate(ByVal sFileName As String) As Boolean
        ' Reads the [UpdateData] text of the named file under gsAppPath and passes it to
        ' CheckNumberB. A missing file gives False.
        On Error Resume Next

        '整備ファイルを読込む
        If File.Exists(gsAppPath & sFileName) = True Then

            '復号化
            Return CheckNumberB(ReadUpdateData(sFileName))
        Else
            Return False
        End If

        If Err.Number Then
            Err.Clear()
        End If
    End Function
    '
    ' 整備ファイルの[UpdateData]の値をつなげて返す（ファイルがなければ空文字）
    ' 引数  sFileName 整備ファイル名
    '
    Friend Function ReadUpdateData(ByVal sFileName As String) As String
        On Error Resume Next

        ' Parses a simple INI file. Blank lines and lines starting with ";" are skipped, and a
        ' "[...]" line switches the current section. Inside [UpdateData], the value of each line
        ' is appended without separators, in file order.
        Dim bFlag As Boolean
        Dim sText As String = ""
        '整備ファイルを読込む
        If File.Exists(gsAppPath & sFileName) = True Then
            Dim sLine As String
            ' The file is read as UTF-8, and each line is trimmed before it is tested.
            Dim sr As StreamReader = New StreamReader(gsAppPath & sFileName, Encoding.UTF8)
            Do While sr.Peek() >= 0
                '１行読み込み
                sLine = ThatsNull(sr.ReadLine()).Trim
                If sLine.Length > 0 AndAlso sLine.StartsWith(";") = False Then
                    If sLine.StartsWith("[") Then
                        bFlag = (sLine = "[UpdateData]")
                    Else
                        If bFlag Then
                            Dim sWork() As String
                            sWork = sLine.Split("="c)
                            ' The array is resized to exactly two slots. A line without "=" then
                            ' adds an empty string, and "a=123=x" adds only "123", the text
                            ' between the first and second "=".
                            ReDim Preserve sWork(1)
                            sText = sText & sWork(1)
                        End If
                    End If
                End If
            Loop
            sr.Close()
        End If

        If Err.Number Then
            Err.Clear()
        End If
        Return sText
    End Function
    '
    ' CDナンバーを取得する
    '
    Friend Function GetCdNo(ByRef sCdNo As String, ByRef sKey As String) As Boolean
        On Error Resume Next

        ' Reads InstList.ini from gsTargetPath as Shift_JIS, taking the text after the "CdNo," and
        ' "KeyCode," prefixes; if a line repeats, the last one wins. Returns True whenever the
        ' file exists, even if neither line was found, which is why callers also test for empty
        ' values.
        If File.Exists(gsTargetPath & "InstList.ini") = False Then
            GetCdNo = False
        Else
            '
            Dim sLine As String
            Dim sr As StreamReader = New StreamReader(gsTargetPath & "InstList.ini", System.Text.Encoding.GetEncoding("shift_jis"))
            Do While sr.Peek() > -1
                '１行読み込み
                sLine = sr.ReadLine
                If sLine.StartsWith("CdNo,") Then sCdNo = sLine.Substring(5)
                If sLine.StartsWith("KeyCode,") Then sKey = sLine.Substring(8)
            Loop
            sr.Close()
            GetCdNo = True

            If Err.Number Then
                Err.Clear()
            End If
        End If
    End Function
    '
    ' 復号化
    ' 引数:
    '   Text  暗号化した文字列
    '   Key   パスワード
    ' 戻り値:
    '   復号化した文字列
    '
    Private Function DecryptString(ByRef Text As String, ByRef Key As String) As String
        ' The input is a run of three-digit decimal byte values, so its length should be a
        ' multiple of three. Each group becomes one byte, the bytes pass through EncryptByte with
        ' Key, and the result is decoded with code page 932 (Shift_JIS).
        Dim Byt() As Byte
        Dim Hen() As Byte
        Dim i As Integer
        Dim i2 As Integer
        ReDim Byt(CInt(Len(Text) / 3) - 1)
        'バイト配列に置き換え
        i2 = 0
        For i = 1 To Len(Text) Step 3
            ' Each three-character group is converted with ThatsNullNum and narrowed to Byte, so a
            ' group must hold a value from 0 to 255.
            Byt(i2) = ThatsNullNum(Mid(Text, i, 3))
            i2 = i2 + 1
        Next
        '暗号を解く
        ReDim Hen(0)
        ' The routine XORs the data with a key-derived keystream, so the same call that encrypts
        ' also decrypts.
        Call EncryptByte(Byt, Key, Hen)
        '返す
        DecryptString = Encoding.GetEncoding(932).GetString(Hen)
    End Function
    '
    ' 暗号化
    ' 引数:
    '   byteArray  変換するバイト配列
    '   Password   パスワード
    ' 戻り値:
    '   byteResult  変換したバイト配列
    '
    Private Sub EncryptByte(ByVal byteArray() As Byte, _
                            ByVal Password As String, _
                            ByRef byteResult() As Byte)
        ' Implements the RC4 stream cipher: a 256-entry permutation is keyed with the code page
        ' 932 bytes of Password, then each data byte is XORed with the next keystream byte.
        ' Running it twice with the same password restores the input.
        On Error Resume Next
        Dim X As Integer
        Dim Y As Integer
        Dim Z As Integer
        Dim t As Integer
        Dim s(255) As Integer
        Dim k() As Byte
        'パスワードがない場合は終了
        If Len(Password) = 0 Then
            ' An empty password returns a single zero byte instead of processing the data.
            ReDim byteResult(0)
            Exit Sub
        End If
        ' A one-byte input (UBound 0) also returns a single zero byte, so the data must be at
        ' least two bytes long.
        If UBound(byteArray) = 0 Then
            ReDim byteResult(0)
            Exit Sub
        End If
        k = Encoding.GetEncoding(932).GetBytes(Password)
        '
        '
        For X = 0 To 255
            ' Start from the identity permutation s(X) = X before key mixing.
            s(X) = X
        Next X
        X = 0
        Y = 0
        Z = 0
        For X = 0 To 255
            ' Key bytes are indexed modulo the character count of Password, not the byte count.
            ' With double-byte characters, only the first Len(Password) bytes take part.
            Y = (Y + s(X) + k(X Mod Len(Password))) Mod 256
            t = s(X)
            s(X) = s(Y)
            s(Y) = t
        Next X
        X = 0
        Y = 0
        Z = 0
        ' Arrays are references, so byteResult and byteArray are the same array, and the caller's
        ' input array is XORed in place.
        byteResult = byteArray
        '
        '
        For X = 0 To UBound(byteArray)
            ' Each step advances the two indices, swaps the two entries, and uses the entry at
            ' their sum modulo 256 as the keystream byte.
            Y = (Y + 1) Mod 256
            Z = (Z + s(Y)) Mod 256
            t = s(Y)
            s(Y) = s(Z)
            s(Z) = t
            byteResult(X) = byteResult(X) Xor s((s(Y) + s(Z)) Mod 256)
        Next X
    End Sub
    '
    ' テンキーで数値を入力させる
    ' 引数:
    '   KeyAscii
    '   Target TextBoxオブジェクト（ここでTypeNameに頼る訳にはいかない、FORMのText入力のPLなどのため)
    '   Unit 単位
    '   Minus マイナスの通過
    ' 戻り値:
    '   KeyAscii
    '
    Friend Function TenKeyOnly(ByVal KeyAscii As Integer, _
                                ByVal objTarget As Object,
                                Optional ByRef Unit As Integer = 4, _
                                Optional Minus As Boolean = False, _
                                Optional nSeisuKeta As Integer = 0) As Integer
        ' Key-press filter for numeric entry in a TextBox or ComboBox. It returns the key code to
        ' accept a key or 0 to swallow it. Unit is the number of allowed decimal places, and
        ' nSeisuKeta, when above 0, limits integer digits.
        On Error Resume Next
        Dim sl As String
        Dim jj As Integer

        Dim TextBoxChild As TextBox = Nothing
        Dim ComboboxChild As ComboBox = Nothing
        Dim bErr As Boolean
        Dim nType As Integer

        ' Any other control type sets bErr, and the function returns 0, so every key is swallowed.
        If TypeOf objTarget Is TextBox Then
            TextBoxChild = TryCast(objTarget, TextBox)
            bErr = TextBoxChild Is Nothing
            nType = 0
        ElseIf TypeOf objTarget Is ComboBox Then
            ComboboxChild = TryCast(objTarget, ComboBox)
            bErr = ComboboxChild Is Nothing
            nType = 1
        Else
            bErr = True
        End If

        If bErr = False Then
            If nType = 0 Then
                ' sl is the text as it would be with the current selection removed, so the limits
                ' below ignore text the keystroke would overwrite.
                sl = Left(TextBoxChild.Text, TextBoxChild.SelectionStart) & Mid(TextBoxChild.Text, TextBoxChild.SelectionStart + TextBoxChild.SelectionLength + 1, Len(TextBoxChild.Text))
            Else
                sl = Left(ComboboxChild.Text, ComboboxChild.SelectionStart) & Mid(ComboboxChild.Text, ComboboxChild.SelectionStart + ComboboxChild.SelectionLength + 1, Len(ComboboxChild.Text))
            End If
            Select Case KeyAscii
                ' Codes 0 to 10, which include backspace (8), always pass through.
                Case 0 To 10
                    TenKeyOnly = KeyAscii
                Case 46
                    '   小数点をチェック
                    jj = InStr(1, sl, ".")
                    If jj = 0 Then
                        If Unit > 0 Then
                            TenKeyOnly = KeyAscii
                        Else
                            TenKeyOnly = 0
                        End If
                    Else
                        '           入り過ぎを防ぐ
                        TenKeyOnly = 0
                    End If
                Case 48 To 57
                    ' jj is the 1-based position of the decimal point, or the length plus 1 when
                    ' there is none. Example: in "12.5", jj is 3.
                    jj = InStr(1, sl, ".")
                    If jj <= 0 Then
                        jj = Len(sl) + 1
                    End If
                    '       マイナスは考慮する
                    If sl.Length > 0 AndAlso sl.Substring(0, 1) = "-" Then
                        ' A leading minus sign is not counted as an integer digit.
                        jj = jj - 1
                    End If

                    ' A caret before jj counts as typing in the integer part.
                    If (If(nType = 0, TextBoxChild.SelectionStart < jj, ComboboxChild.SelectionStart < jj)) Then
                        '       整数部分が入力が終わっていない
                        If nSeisuKeta = 0 Then
                            TenKeyOnly = KeyAscii
                        Else
                            ' With nSeisuKeta 3: for sl "12" jj is 3 and the digit is accepted;
                            ' for "123" jj is 4 and it is rejected, allowing at most three integer
                            ' digits.
                            If nSeisuKeta >= jj Then
                                TenKeyOnly = KeyAscii
                            Else
                                TenKeyOnly = 0
                            End If
                        End If
                    Else
                        ' In the fraction part, the digits after the point are Len(sl) - jj. With
                        ' Unit 2 and sl "1.25", that is 4 - 2 = 2, so a third decimal digit is
                        ' refused.
                        If (Len(sl) - jj) >= Unit Then
                            TenKeyOnly = 0
                        Else
                            TenKeyOnly = KeyAscii
                        End If
                    End If
                Case 45
                    ' When minus is allowed, the sign is toggled directly in the control's text
                    ' and the caret is moved to follow it. When removing the sign, the text is
                    ' rebuilt from sl, so any selected text is dropped too.
                    If Minus Then
                        If nType = 0 Then
                            jj = TextBoxChild.SelectionStart
                            If Left(sl, 1) = "-" Then
                                TextBoxChild.Text = Right(sl, Len(sl) - 1)
                                jj = jj - 1
                            Else
                                TextBoxChild.Text = "-" & TextBoxChild.Text
                                jj = jj + 1
                            End If
                            If jj > 0 Then
                                TextBoxChild.SelectionStart = jj
                            End If
                        Else
                            jj = ComboboxChild.SelectionStart
                            If Left(sl, 1) = "-" Then
                                ComboboxChild.Text = Right(sl, Len(sl) - 1)
                                jj = jj - 1
                            Else
                                ComboboxChild.Text = "-" & ComboboxChild.Text
                                jj = jj + 1
                            End If
                            If jj > 0 Then
                                ComboboxChild.SelectionStart = jj
                            End If

                        End If
                    End If
                    ' The minus key itself is always swallowed, because any sign change was made
                    ' to the text directly above.
                    TenKeyOnly = 0
                Case Else
                    TenKeyOnly = 0
            End Select
            ' Codes above 46 are the digit keys (48 to 57). A digit is refused once sl is already
            ' longer than 21 characters.
            If TenKeyOnly > 46& And Len(sl) > 21& Then
                TenKeyOnly = 0
            End If
        End If
        If Err.Number Then
            TenKeyOnly = 0
            Err.Clear()
        End If
    End Function
    '
    ' パスの末尾が\で終わるならば１階層上を返す
    ' 引数 sPath パス
    ' 返り値:
    '   １階層上のパス。ただし１階層上がない場合
    '   Nothingを返す
    '
    Friend Function GetUpperDir(ByVal sPath As String) As String
        On Error Resume Next

        Dim nI As Integer
        ' Scans backwards from the second-to-last character, so a trailing separator is ignored,
        ' to the previous "\" or "/". "C:\a\b\" gives "C:\a\", and "a\b" gives "a\".
        For nI = ThatsNull(sPath).Length - 2 To 0 Step -1
            Select Case sPath.Substring(nI, 1)
                Case "\", "/"
                    Exit For
            End Select
        Next
        ' With no separator after the first character, as in "C:\", the return value is never set
        ' and the caller receives Nothing.
        If nI >= 1 Then
            GetUpperDir = sPath.Substring(0, nI + 1)
        End If
        If Err.Number Then Err.Clear()
    End Function
    '
    ' 価格の引き継ぎ
    '
    '   引数:
    '       dbSource 移行元のDB
    '       dbTarget 移行先のDB
    '       sTableName テーブル名
    '   OpPriceTansaMst,OpPriceEnvMst,OpPriceArrM
    '
    Friend Sub HikitugiCriPriceBefore(ByRef dbSource As ClassHandleDatabase, ByRef dbTarget As ClassHandleDatabase, ByVal sTableName As String)
        On Error Resume Next

        ' Clones the target's own table into the target as <name>Old, replacing any earlier
        ' snapshot, so that HikitugiCriPriceAfter can later restore prices from it.
        CloneTable(dbTarget.ConnectionPath, dbTarget, sTableName, sTableName & "Old")

        '       テーブルをリンクする
        '
        MakeLinkTable(dbSource, dbTarget, sTableName, "LinkHikitugi")
        ' Only target rows whose Code also appears in the linked source table are copied into the
        ' snapshot.
        dbTarget.Execute("INSERT INTO " & sTableName & "Old SELECT * FROM " & sTableName & " WHERE Code IN (SELECT [LinkHikitugi].Code  FROM [LinkHikitugi])")
        ' The link is dropped right after the snapshot is filled, so only <name>Old remains for
        ' the After step.
        If dbTarget.IsExistTable("LinkHikitugi") Then dbTarget.Execute("DROP Table LinkHikitugi;")
        '
        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    Friend Sub HikitugiCriPriceAfter(ByRef dbTarget As ClassHandleDatabase, ByVal sTableName As String)
        On Error Resume Next

        Dim sSql As String = ""
        Dim sValue1 As String
        Dim nI As Integer
        ' Area IDs 1 to 10 correspond to columns Price1 to Price10. A price column is restored
        ' only when that area's コメント in 地区名 equals "空".
        For nI = 1 To 10
            sValue1 = dbTarget.ExecuteScalarString("SELECT [コメント] FROM 地区名 WHERE [ID]=" & nI.ToString)
            If sValue1 = "空" Then
                sSql = "UPDATE " & sTableName & " INNER JOIN " & sTableName & "Old "
                sSql = sSql & "ON (" & sTableName & ".Code=" & sTableName & "Old.Code) "
                sSql = sSql & "SET " & sTableName & ".Price" & nI.ToString & "=" & sTableName & "Old.Price" & nI.ToString & " "
                ' The snapshot value is copied back only where the refreshed price is 0 or Null,
                ' so prices supplied by the refresh are kept.
                sSql = sSql & "WHERE " & sTableName & ".Price" & nI.ToString & "=0 OR ISNULL(" & sTableName & ".Price" & nI.ToString & ");"
                dbTarget.Execute(sSql)
            End If
        Next

        ' With errors resumed, the snapshot table is always dropped at the end, even if some
        ' updates failed.
        dbTarget.Execute("DROP Table " & sTableName & "Old;")
        '
        If Err.Number Then
            Err.Clear()
        End If
    End Sub

End Module
