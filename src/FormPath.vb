' Lets the user choose the data folder whose databases will be updated, resolves that choice to
' the folder holding LpVal.mdb, and validates it before the next page opens. ShowForm fills
' TextDir once, from gsTargetPath or the ExeInitDir setting. The Next button, or automatic
' execution via gbExecAuto, calls ShowNextPage, which normalizes the path with GetPathToDbPath,
' derives gsTargetPath and runs CheckInputErr. DialogCri opens at this form's position only when
' every check passes; Back returns to FormHello in the same way. The module globals gsDbPath,
' gsTargetPath and gbExecAuto carry the results to the other pages.
Imports System.IO
Imports EldeBex.LpInstM.ModuleMain
Imports EldeBex.LpInstM.ModuleProc

Partial Friend Class FormPath
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set after the first ShowForm so later calls keep the current TextDir contents instead of
    ''' recomputing the default.
    ''' </summary>
    Friend mbOnce As Boolean
    ''' <summary>
    ''' Preferred and fallback year subfolders, each ending in a backslash so they can be appended
    ''' directly; every lookup in this form tries sPathYear1 before sPathYear2.
    ''' </summary>
    Friend sPathYear1 As String = "2025年度(令和8年3月労務更新)\"
    Friend sPathYear2 As String = "2025年度\"

    Public Sub ShowForm()
        On Error Resume Next

        ' Stays empty when gsTargetPath is empty, which makes the next check fall through to the
        ' ExeInitDir default.
        Dim sTmpWk As String = ""

        ' 初回のみ
        If mbOnce = False Then
            If Len(gsTargetPath) > 0 Then
                sTmpWk = gsTargetPath & "File\" & sPathYear1
                If Not Directory.Exists(sTmpWk) Then
                    sTmpWk = gsTargetPath & "File\" & sPathYear2
                End If
            End If
            ' The fallback is the drive root of the Windows directory plus the ExeInitDir setting.
            ' If neither year folder exists there, sTmpWk still keeps the sPathYear2 path, so the
            ' text box is never left blank.
            If sTmpWk.Length = 0 OrElse Not Directory.Exists(sTmpWk) Then
                sTmpWk = Path.GetPathRoot(GetWindowsDir) & GetXmlSettingStr(gsXmlPath, "Bootstrap", "ExeInitDir") & "File\" & sPathYear1
                If Not Directory.Exists(sTmpWk) Then
                    sTmpWk = Path.GetPathRoot(GetWindowsDir) & GetXmlSettingStr(gsXmlPath, "Bootstrap", "ExeInitDir") & "File\" & sPathYear2
                End If
            End If
            ' A default that lands in the partial-update folder, which CheckInputErr rejects, is
            ' redirected to a year folder one level up.
            If sTmpWk.EndsWith("\2026年度(一部更新)\") Then
                sTmpWk = GetUpperDir(sTmpWk) & sPathYear1
                If Not Directory.Exists(sTmpWk) Then
                    sTmpWk = GetUpperDir(sTmpWk) & sPathYear2
                End If
            End If
            TextDir.Text = sTmpWk
            mbOnce = True
        End If

        ' In automatic mode the form stays hidden unless validation fails. A failure clears
        ' gbExecAuto, so from then on the user corrects the path by hand and later pages run
        ' interactively.
        If Not gbExecAuto Then
            Me.Show()

        Else
            If Not ShowNextPage() Then
                ' 入力チェックエラーの場合
                gbExecAuto = False
                Me.Show()
            End If
        End If

        ' Failures above are swallowed by On Error Resume Next; clearing here keeps a leftover
        ' error from reaching the caller.
        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Maps the chosen folder to the folder that actually contains LpVal.mdb by probing known
    ''' layouts in order and returning the first hit. The order is: the folder itself, then a year
    ''' subfolder, then File\year, then the Land2025 or Land2025D layouts picked by the InstModel
    ''' ranges 10–99 or 320–399. Example: picking C:\App\ when C:\App\File\ plus sPathYear1 holds
    ''' LpVal.mdb returns that File path. If nothing matches, or the folder does not exist, the
    ''' input path is returned as is.
    ''' </summary>
    Private Function GetPathToDbPath(ByVal sPath As String) As String
        On Error GoTo ERR_PROC

        Dim sTmpWk As String = AddYenMark(sPath)

        If Not Directory.Exists(sTmpWk) Then
            Return sTmpWk
        End If

        ' 指定先が既にDBフォルダの場合
        If File.Exists(sTmpWk & "LpVal.mdb") Then
            Return sTmpWk
        End If

        If File.Exists(sTmpWk & sPathYear1 & "LpVal.mdb") Then
            Return sTmpWk & sPathYear1
        End If

        If File.Exists(sTmpWk & sPathYear2 & "LpVal.mdb") Then
            Return sTmpWk & sPathYear2
        End If

        If File.Exists(sTmpWk & "File\" & sPathYear1 & "LpVal.mdb") Then
            Return sTmpWk & "File\" & sPathYear1
        End If

        If File.Exists(sTmpWk & "File\" & sPathYear2 & "LpVal.mdb") Then
            Return sTmpWk & "File\" & sPathYear2
        End If

        ' InstModel values outside both ranges skip the product-specific probes entirely.
        Select Case GetXmlSettingInteger(gsXmlPath, "Bootstrap", "InstModel")
            Case 10 To 99
                If File.Exists(sTmpWk & "Land2025\File\" & sPathYear1 & "LpVal.mdb") Then
                    Return sTmpWk & "Land2025\File\" & sPathYear1
                End If

                If File.Exists(sTmpWk & "Land2025\File\" & sPathYear2 & "LpVal.mdb") Then
                    Return sTmpWk & "Land2025\File\" & sPathYear2
                End If

                If File.Exists(sTmpWk & "LandPlan\Land2025\File\" & sPathYear1 & "LpVal.mdb") Then
                    Return sTmpWk & "LandPlan\Land2025\File\" & sPathYear1
                End If

                If File.Exists(sTmpWk & "LandPlan\Land2025\File\" & sPathYear2 & "LpVal.mdb") Then
                    Return sTmpWk & "LandPlan\Land2025\File\" & sPathYear2
                End If
            Case 320 To 399
                ' 2022.09.01 標準版(E) > 基本版 取得対応

                If File.Exists(sTmpWk & "Land2025D\File\" & sPathYear1 & "LpVal.mdb") Then
                    Return sTmpWk & "Land2025D\File\" & sPathYear1
                End If

                If File.Exists(sTmpWk & "Land2025D\File\" & sPathYear2 & "LpVal.mdb") Then
                    Return sTmpWk & "Land2025D\File\" & sPathYear2
                End If

                If File.Exists(sTmpWk & "LandPlan\Land2025D\File\" & sPathYear1 & "LpVal.mdb") Then
                    Return sTmpWk & "LandPlan\Land2025D\File\" & sPathYear1
                End If

                If File.Exists(sTmpWk & "LandPlan\Land2025D\File\" & sPathYear2 & "LpVal.mdb") Then
                    Return sTmpWk & "LandPlan\Land2025D\File\" & sPathYear2
                End If
        End Select

        Return sTmpWk

' An error during probing returns the path as built so far, leaving the existence checks to
' CheckInputErr.
ERR_PROC:
        Return sTmpWk
    End Function

    '**********************************************************************************
    '
    '　機能：フォームロードイベント（前処理）
    '
    '　引数：eventSender : 処理対象
    '　　　：eventArgs : イベント情報
    '
    '**********************************************************************************
    Private Sub FormPath_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        Dim sTmpWk As String

        ' ExeTitle names the product in the prompt. DispPathCaption becomes the group caption, and
        ' ButtonDir_Click later reuses that caption as the folder dialog description.
        sTmpWk = GetXmlSettingStr(gsXmlPath, "Bootstrap", "ExeTitle")

        LabelTitle.Text = "更新する" & sTmpWk & "のデータフォルダを指定してください｡"
        GroupPath.Text = GetXmlSettingStr(gsXmlPath, "Bootstrap", "DispPathCaption")

        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Sub

    '**********************************************************************************
    '
    '　機能：フォームクローズイベント（後処理）
    '
    '　引数：sender : 処理対象
    '　　　：e : イベント情報
    '
    '**********************************************************************************
    Private Sub FormPath_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        ' Only a user-initiated close shuts the application down; closes for other reasons, such
        ' as application exit or Windows shutdown, skip DisposeApp.
        If e.CloseReason = CloseReason.UserClosing Then
            DisposeApp()
        End If

        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Sub

    '**********************************************************************************
    '
    '　機能：キャンセルボタン押下時の処理
    '
    '　引数：sender : 処理対象
    '　　　：e : イベント情報
    '
    '**********************************************************************************
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        On Error Resume Next

        DisposeApp()

        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Sub
    '**********************************************************************************
    '
    '　機能：前のページ／次のページへ移動ボタンクリックイベント処理
    '
    '　引数：sender : 処理対象
    '　　　：e : イベント情報
    '
    '**********************************************************************************
    Private Sub ButtonMove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBack.Click, ButtonNext.Click
        On Error Resume Next

        ' Both buttons share this handler, and the sender decides the direction. The next form is
        ' placed at this form's Left and Top, with only X and Y specified, so the wizard appears
        ' to stay in place.
        If sender.Equals(ButtonBack) Then
            Call FormHello.SetBounds(Left, Top, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
            Call FormHello.Show()
            Me.Visible = False
        Else
            Call ShowNextPage()
        End If

        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when validation passed and DialogCri was shown; ShowForm treats False in
    ''' automatic mode as the signal to fall back to interactive display.
    ''' </summary>
    Private Function ShowNextPage() As Boolean
        On Error Resume Next

        gsDbPath = GetPathToDbPath(TextDir.Text)
        ' Going two levels up from a DB folder shaped like base\File\year\ gives base, where
        ' CheckInputErr looks for InstList.ini.
        gsTargetPath = GetUpperDir(GetUpperDir(gsDbPath))
        ' Writes the resolved path back, so the user sees which folder was actually checked.
        TextDir.Text = gsDbPath

        If Not CheckInputErr() Then
            Call DialogCri.SetBounds(Left, Top, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
            Call DialogCri.ShowForm()
            Me.Visible = False
            ShowNextPage = True
        Else
            ShowNextPage = False
        End If

        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Function

    ''' <summary>
    ''' Returns True when the folder is unacceptable, after showing a message and focusing the
    ''' browse button, and False only when all checks pass. The checks run in order and stop at the
    ''' first failure: install marker, CheckMenteNumber(0), the excluded folder, presence of all
    ''' three MDBs, write access, then version.
    ''' </summary>
    Private Function CheckInputErr() As Boolean
        Dim i, j As Integer
        Dim sMdbFileName(2) As String

        On Error Resume Next

        ' 見積ランドがインストールされているか？
        If Not File.Exists(gsTargetPath & "InstList.ini") Then
            MsgBox("指定したフォルダにはインストールされていません。" & vbCrLf _
                      & "再度インストール先を設定してください。", MsgBoxStyle.Critical, gsAppTitle)
            ButtonDir.Focus()
            CheckInputErr = True
            If Err.Number <> 0 Then
                Err.Clear()
            End If
            Exit Function
        End If

        ' 見積ランドがインストール済みかを確認
        If Not CheckMenteNumber(0) Then
            MsgBox("指定したフォルダにはインストールできません。" & vbCrLf _
                      & "再度インストール先を設定してください。", MsgBoxStyle.Critical, gsAppTitle)
            ButtonDir.Focus()
            CheckInputErr = True
            If Err.Number <> 0 Then
                Err.Clear()
            End If
            Exit Function
        End If

        Dim bErrSign As Boolean = False

        sMdbFileName(0) = "LpCri.mdb"
        sMdbFileName(1) = "LpExp.mdb"
        sMdbFileName(2) = "LpVal.mdb"

        If gsDbPath.EndsWith("\2026年度(一部更新)\") Then
            MsgBox("2026年度(一部更新)\は指定できません。", MsgBoxStyle.Critical, gsAppTitle)
            ButtonDir.Focus()
            CheckInputErr = True
            If Err.Number <> 0 Then
                Err.Clear()
            End If
            Exit Function
        End If

        ' MDBが存在するかチェック
        For j = 0 To UBound(sMdbFileName)
            If Not File.Exists(gsDbPath & sMdbFileName(j)) Then
                bErrSign = True
                Exit For
            End If
        Next

        If bErrSign Then
            MsgBox("指定したフォルダには " & sMdbFileName(j) & " が見つかりません。" & vbCrLf _
                      & "再度インストール先を設定してください。", MsgBoxStyle.Critical, gsAppTitle)
            ButtonDir.Focus()
            CheckInputErr = True
            If Err.Number <> 0 Then
                Err.Clear()
            End If
            Exit Function
        End If

        ' MDBが書き込み可能かチェック
        For j = 0 To UBound(sMdbFileName)
            ' Opening each MDB for binary write with reads locked fails if another process holds
            ' the file, and that failure is reported as the product still being in use. Because On
            ' Error Resume Next is active, Err.Number carries the open failure to the check below.
            i = FreeFile()
            FileOpen(i, gsDbPath & sMdbFileName(j), OpenMode.Binary, OpenAccess.Write, OpenShare.LockRead)
            FileClose(i)
            If Err.Number <> 0 Then
                bErrSign = True
                Exit For
            End If
        Next

        If bErrSign Then
            MsgBox(GetXmlSettingStr(gsXmlPath, "Bootstrap", "ExeTitle") & " は現在使用中です。終了してから再度実行して下さい。", MsgBoxStyle.Critical, gsAppTitle)
            ButtonDir.Focus()
            CheckInputErr = True
            If Err.Number <> 0 Then
                Err.Clear()
            End If
            Exit Function
        End If

        ' 同梱されているMDBのバージョンをチェックする
        Dim Conn As New ClassHandleDatabase
        Dim sVerVal As String
        Dim iLpYear As Integer
        
        iLpYear = GetXmlSettingInteger(gsXmlPath, "Bootstrap", "ExeYear")

        For j = 0 To UBound(sMdbFileName)
            bErrSign = True
            Conn.ConnectionPath = gsDbPath & sMdbFileName(j)
            Call Conn.ConnectionOpen("")
            If Conn.IsExistTable("Version") Then
                sVerVal = Conn.ExecuteScalarString("SELECT Ver FROM Version")
                If ThatsNullInt(sVerVal.Substring(0, 4)) = iLpYear Then
                    bErrSign = False
                End If
            End If
            ' Closing before the loop may exit lets the single ClassHandleDatabase instance be
            ' reused for the next file.
            Call Conn.ConnectionClose("")
            If bErrSign Then
                ' バージョンが不一致
                Exit For
            End If
        Next

        If bErrSign Then
            MsgBox(sMdbFileName(j) & " のバージョンが違います。" & vbCrLf _
                  & "再度インストール先を設定してください。", MsgBoxStyle.Critical, gsAppTitle)
            ButtonDir.Focus()
            CheckInputErr = True
            If Err.Number <> 0 Then
                Err.Clear()
            End If
            Exit Function
        End If

        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Function

    '**********************************************************************************
    '
    '　機能：参照ボタンの処理（第１ページ）
    '
    '　引数：eventSender : 処理対象
    '　　　：eventArgs : イベント情報
    '
    '**********************************************************************************
    Private Sub ButtonDir_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonDir.Click
        On Error Resume Next

        Dim sTmpWk As String

        ' The dialog opens at the current text if that folder exists, otherwise at gsAppPath.
        ' Cancelling leaves TextDir unchanged, and resolving the choice to the MDB folder happens
        ' later in ShowNextPage.
        Using cFolderDlg As New FolderBrowserDialog

            cFolderDlg.Description = GroupPath.Text
            cFolderDlg.RootFolder = Environment.SpecialFolder.MyComputer
            sTmpWk = DeleteYenMark(TextDir.Text)
            If Directory.Exists(sTmpWk) Then
                cFolderDlg.SelectedPath = sTmpWk
            Else
                cFolderDlg.SelectedPath = gsAppPath
            End If
            ' Creating a new folder is disabled because the target must already contain an
            ' installation.
            cFolderDlg.ShowNewFolderButton = False
            If cFolderDlg.ShowDialog(Me) = DialogResult.OK Then
                TextDir.Text = cFolderDlg.SelectedPath
            End If

        End Using

        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Sub

End Class
