''' <summary>
''' Rebuilds installer shortcuts from a comma-separated settings file, and can also make a simple
''' desktop shortcut. RepairShortCut first has RepairShortCutIniFileOpen fill an array of
''' ShellLinkStracture entries starting at index 1. It then walks the entries: type 1 creates
''' Start-menu folders, and type 2 builds a link through the native fCreateShellLink wrapper, copies
''' the Start-menu link to the desktop, or both, with path tokens expanded by
''' RepairShortCutReplaceFolder. It ends by adding an uninstall link chosen by glInstModel.
''' MakeShortCut stands apart and uses the WScript.Shell COM object instead of the native call.
''' </summary>
Public Class ClassHandleNativeMethodsFile

    ''' <summary>
    ''' Holds one parsed ShellLink line from columns 1 to 10, except fPrivate, which the parser
    ''' always sets to True.
    ''' </summary>
    Private Structure ShellLinkStracture
        Public Shubetu As Integer
        Public InstMode As Double
        Public ServerInst As Byte
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)>
        Public lpstrFolderName As String
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)>
        Public lpstrLinkName As String
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)>
        Public lpstrLinkPath As String
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)>
        Public lpstrLinkArguments As String
        Public fPrivate As Boolean
        Public sParent As String
        Public Saki As Byte
    End Structure

    Friend Shared Sub RepairShortCut(ByVal sInitPath As String)
        ' Element 0 is never filled, so a file without ShellLink lines leaves UBound at 0 and the
        ' loop runs zero times.
        Dim ShellLink(0) As ShellLinkStracture
        Dim lpstrMenuPath As String
        Dim fFolderChk As Integer = 0
        Dim shubetu As String
        Dim lpstrDesktop As String

        ' Any runtime error, or a failed native link call, jumps to the message and skips every
        ' remaining entry and the uninstall link.
        On Error GoTo ErrorHandler

        If Not RepairShortCutIniFileOpen(sInitPath, ShellLink) Then Exit Sub

        lpstrMenuPath = AddYenMark(Environment.GetFolderPath(Environment.SpecialFolder.Programs))

        For i% = 1 To UBound(ShellLink)
            Select Case ShellLink(i%).Shubetu
                Case 1
                    'アイコンの作成先のフォルダが存在しない場合は作成する
                    With ShellLink(i%)
                        fFolderChk = 0
                        shubetu = lpstrMenuPath
                        shubetu = shubetu & .lpstrFolderName
                        shubetu = AddYenMark(shubetu.TrimEnd)
                        ' Creates the prefix up to each backslash in turn, so parents come before
                        ' children; e.g. C:\P\Land\Util\ checks C:\, C:\P\, C:\P\Land\ and then
                        ' C:\P\Land\Util\. Only prefixes ending at a backslash are created.
                        fFolderChk = InStr(shubetu, "\")
                        While fFolderChk <> 0
                            If Not System.IO.Directory.Exists(Left(shubetu, fFolderChk)) Then
                                System.IO.Directory.CreateDirectory(Left(shubetu, fFolderChk))
                            End If
                            fFolderChk = InStr(fFolderChk + 1, shubetu, "\")
                        End While
                    End With
                Case 2

                    ' Saki is a bit set: bit 1 builds the link natively and bit 2 copies the
                    ' Start-menu link to the desktop. A value of 3 does both, with creation first.
                    If (ShellLink(i%).Saki And 1) Then
                        ' shell リンク作成
                        lpstrDesktop = RepairShortCutReplaceFolder(sInitPath, ShellLink(i%).lpstrLinkPath)
                        If System.IO.File.Exists(lpstrDesktop) Then
                            With ShellLink(i%)
                                ' The link is only made when the expanded target file exists.
                                ' CInt(True) is -1 in VB, the same value passed for the uninstall
                                ' link.
                                If OSfCreateShellLink( _
                                    .lpstrFolderName _
                                    , .lpstrLinkName _
                                    , lpstrDesktop _
                                    , RepairShortCutReplaceFolder(sInitPath, .lpstrLinkArguments) _
                                    , CInt(.fPrivate) _
                                    , .sParent _
                                    ) = 0 _
                                Then
                                    ' The wrapper returns 0 both on native failure and on an
                                    ' exception, so either case ends the run.
                                    GoTo ErrorHandler
                                End If
                            End With
                        End If
                    End If
                    If (ShellLink(i%).Saki And 2) Then
                        With ShellLink(i%)
                            shubetu = lpstrMenuPath
                            shubetu = shubetu & .lpstrFolderName
                            shubetu = AddYenMark(shubetu.TrimEnd)
                            shubetu = shubetu & .lpstrLinkName & ".lnk"

                            lpstrDesktop = AddYenMark(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
                            ' An existing desktop link of the same name is deleted first, because
                            ' File.Copy without overwrite would throw and end the run.
                            If System.IO.File.Exists(shubetu) Then
                                If System.IO.File.Exists(lpstrDesktop & .lpstrLinkName & ".lnk") Then
                                    System.IO.File.Delete(lpstrDesktop & .lpstrLinkName & ".lnk")
                                End If
                                System.IO.File.Copy(shubetu, lpstrDesktop & .lpstrLinkName & ".lnk")
                            End If
                        End With
                    End If
            End Select

        Next

        lpstrMenuPath = GetWindowsDir()

        ' Only models 0-99 and 300-399 get an uninstall link, each with its own folder and file
        ' name built from gnYear. The result is not checked, so a failure here shows no message.
        Select Case glInstModel
            Case 0 To 99 '通常版
                OSfCreateShellLink( _
                    "Land" & CStr(gnYear) & "\ユーティリティ" _
                    , "アンインストール" _
                    , lpstrMenuPath & "LpMl" & CStr(gnYear) & "Uninst.exe" _
                    , "" _
                    , -1 _
                    , "$(Programs)")
            Case 300 To 399 'コンパクト版
                OSfCreateShellLink( _
                    "Land" & CStr(gnYear) & "D\ユーティリティ" _
                    , "アンインストール" _
                    , lpstrMenuPath & "LpCl" & CStr(gnYear) & "Uninst.exe" _
                    , "" _
                    , -1 _
                    , "$(Programs)")
        End Select

        Exit Sub

ErrorHandler:
        MsgBox("ショートカットの作成に失敗しました" & vbCrLf & vbCrLf & Err.Description, vbOKOnly, "確認メッセージ")


    End Sub

    ''' <summary>
    ''' Appends one entry for each ShellLink line. Returns True at end of file. A ShellLink line
    ''' without exactly 11 fields, an unconvertible number or an I/O error closes the file, shows a
    ''' message and returns False.
    ''' </summary>
    Private Shared Function RepairShortCutIniFileOpen(ByVal sInitPath As String, ByRef ShellLink() As ShellLinkStracture) As Boolean

        Dim FileNo As Integer
        Dim INIBuf As String = ""
        Dim vtItems() As String
        Dim i As Integer = 0

        On Error GoTo Err_Initialize
        RepairShortCutIniFileOpen = False
        FileNo = FreeFile()
        FileOpen(FileNo, sInitPath, OpenMode.Input)
        Do While Not EOF(FileNo)
            INIBuf = LineInput(FileNo)
            ' Text from the first apostrophe onward is dropped, and fields are split on commas, so
            ' no value can contain either character.
            If InStr(INIBuf, "'") Then
                INIBuf = Left(INIBuf, InStr(INIBuf, "'") - 1)
                INIBuf = RTrim(INIBuf)
            End If
            If Len(INIBuf) Then
                vtItems = Split(INIBuf, ",")
            Else
                ' Blank or comment-only lines get a Nothing first item, which matches no Case.
                ReDim vtItems(0)
                vtItems(0) = Nothing
            End If
            '各行の１つめのワードは分岐単語(１つめのワードをコメントの位置は関係が無い)
            Select Case vtItems(0)

                ' The keyword is not trimmed, so a line with leading spaces is ignored.
                Case "ShellLink"
                    i = i + 1
                    ReDim Preserve ShellLink(i)
                    ' UBound 10 means the keyword plus ten values; column 8 is not read.
                    If UBound(vtItems) = 10 Then
                        ShellLink(i).Shubetu = CInt(vtItems(1))  '番号
                        ShellLink(i).InstMode = CDbl(vtItems(2))  'インストールモード
                        ShellLink(i).ServerInst = CByte(vtItems(3))  'サーバーインストール？ 0：通常 1:サーバー風
                        ShellLink(i).lpstrFolderName = vtItems(4)  'フォルダー名（スタートメニューにコピーするパス）
                        ShellLink(i).lpstrLinkName = vtItems(5)  'リンク名（アイコン名）
                        ShellLink(i).lpstrLinkPath = vtItems(6)  'リンク先パス
                        ShellLink(i).lpstrLinkArguments = vtItems(7)  'リンク先の引数
                        ShellLink(i).fPrivate = True 'パラメータ設定 (PRIVATEにするか)
                        ShellLink(i).sParent = vtItems(9)  'パラメータ設定
                        ShellLink(i).Saki = CByte(vtItems(10))  '保管場所　（ショートカット、デスクトップ、クイック起動）
                    Else
                        GoTo Err_Initialize
                    End If

            End Select

        Loop
        FileClose(FileNo)
        RepairShortCutIniFileOpen = True '処理を終えたら True をセットする
        Exit Function

Err_Initialize:
        FileClose(FileNo)
        RepairShortCutIniFileOpen = False
        MsgBox("ショートカットの作成に失敗しました。 InstList.ini" & vbCrLf & vbCrLf & Err.Description, vbOKOnly, "確認メッセージ")

    End Function

    ''' <summary>
    ''' Replaces #InstPath# with the settings file's folder passed through AddYenMark, and #WinPath#
    ''' with GetWindowsDir. E.g. with D:\Setup\InstList.ini, #InstPath#App.exe becomes D:\Setup
    ''' after AddYenMark, followed by App.exe. Errors are ignored.
    ''' </summary>
    Private Shared Function RepairShortCutReplaceFolder(ByVal sInitPath As String, ByVal sPath As String) As String

        On Error Resume Next
        If InStr(sPath, "#InstPath#") Then
            sPath = Replace(sPath, "#InstPath#", AddYenMark(System.IO.Path.GetDirectoryName(sInitPath)))
        End If
        If InStr(sPath, "#WinPath#") Then
            sPath = Replace(sPath, "#WinPath#", GetWindowsDir)
        End If
        Return sPath

    End Function

    Private Class NativeMethods
        ''' <summary>
        ''' ThrowOnUnmappableChar makes characters that cannot be mapped to the ANSI code page raise
        ''' instead of being best-fit replaced.
        ''' </summary>
        <System.Runtime.InteropServices.DllImport("vb6stkit.dll", EntryPoint:="fCreateShellLink", SetLastError:=True, BestFitMapping:=False, ThrowOnUnmappableChar:=True)>
        Friend Shared Function OSfCreateShellLink(<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpstrFolderName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpstrLinkName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpstrLinkPath As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpstrLinkArguments As String, ByVal fPrivate As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal sParent As String) As Integer
        End Function
    End Class
    ''' <summary>
    ''' Any exception, such as the DLL failing to load, is swallowed and leaves the default return
    ''' value of 0.
    ''' </summary>
    Public Shared Function OSfCreateShellLink(ByVal lpstrFolderName As String, ByVal lpstrLinkName As String, ByVal lpstrLinkPath As String, ByVal lpstrLinkArguments As String, ByVal fPrivate As Integer, ByVal sParent As String) As Integer

        Try
            OSfCreateShellLink = NativeMethods.OSfCreateShellLink(lpstrFolderName, lpstrLinkName, lpstrLinkPath, lpstrLinkArguments, fPrivate, sParent)
        Catch
            Err.Clear()
        End Try

    End Function

    ''' <summary>
    ''' Creates sLinkName.lnk on the desktop pointing at sExePath, using icon index 0 of that file.
    ''' All errors are ignored, and both COM objects are released afterwards.
    ''' </summary>
    Friend Shared Sub MakeShortCut(ByRef sExePath As String, ByRef sLinkPath As String, ByRef sLinkName As String)

        On Error Resume Next

        Dim ws As Object = CreateObject("WScript.Shell")
        'デスクトップフォルダへのデフォルトのパス
        Dim d As String = ws.SpecialFolders("Desktop")
        'ショートカットオブジェクトの生成
        Dim link As Object = ws.CreateShortcut(AddYenMark(d) & sLinkName & ".lnk")
        'ショートカット作成
        link.TargetPath = sExePath
        link.IconLocation = sExePath & ",0"
        link.save()

        'オブジェクトを開放してメモリを解放する
        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(link)
        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(ws)

        If Err.Number Then Err.Clear()

    End Sub

End Class
