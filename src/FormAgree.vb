''' <summary>
''' Runs the first interactive page of a data updater. ShowForm either displays a message naming the
''' source folder and the new year-named target folder, or, when gbExecAuto is set, runs ExecProc at
''' once. ExecProc stops while LpSet.mdb is locked and asks before rebuilding an existing target
''' folder. It then hides this form and opens DialogWait, or ends the app through DisposeApp. Back
''' returns to DialogCri, while cancel or a user close ends the app.
''' </summary>
Friend Class FormAgree

    Sub ShowForm()
        On Error Resume Next

        If Not gbExecAuto Then
            Dim sMsg As String
            Me.Show()

            sMsg = Space(4) & "更新先の労務単価・市場単価・施工パッケージなどのデータを2026年4月版に更新します。" & vbCrLf
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & Space(8) & "コピー元：" & vbCrLf
            sMsg = sMsg & Space(12) & gsDbPath & vbCrLf
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & Space(8) & "コピー先、更新先：" & vbCrLf
            sMsg = sMsg & Space(12) & GetUpperDir(gsDbPath) & "2026年度(一部更新)\" & vbCrLf
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & Space(4) & "「実行」ボタンを押すとデータの更新を開始します｡ "
            Me.LabelMessage.Text = sMsg
        Else
            ' ExecProc returns False only when the database is in use, so auto mode then switches
            ' to interactive and reruns ShowForm to show the form. If the target folder already
            ' exists, auto mode answers No and the app ends.
            If Not ExecProc() Then
                gbExecAuto = False
                ShowForm()
            End If
        End If

        If Err.Number Then Err.Clear()
    End Sub

    Private Sub ButtonOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonOK.Click
        On Error Resume Next
        ExecProc()
        If Err.Number Then Err.Clear()
    End Sub

    Private Function ExecProc() As Boolean

        Dim response As Integer
        On Error Resume Next

        ExecProc = True

        Dim sChkFile As String = gsDbPath & "..\LpSet.mdb"

        If IO.File.Exists(sChkFile) Then
            Dim nFreeFile As Integer = FreeFile()
            ' Opening for write with a read lock fails while another process holds the file. Under
            ' Resume Next, that failure shows only in Err.Number.
            FileOpen(nFreeFile, sChkFile, OpenMode.Binary, OpenAccess.Write, OpenShare.LockRead)
            FileClose(nFreeFile)
            If Err.Number Then
                MsgBox(GetXmlSettingStr(gsXmlPath, "Bootstrap", "ExeTitle") & " は現在使用中です。終了してから再度実行して下さい。", vbCritical, gsAppTitle)
                Err.Clear()
                Return False
            End If
        End If

        response = vbYes

        If IO.Directory.Exists(gsDbPath & "..\2026年度(一部更新)\") Then
            If Not gbExecAuto Then
                response = MsgBox("メンテナンスが既に適用されています。" & vbCrLf & "メンテナンスを実行すると2026年度(一部更新)フォルダが再作成されます。" & vbCrLf & vbCrLf & _
                        "メンテナンスを実行して再作成しますか？", MsgBoxStyle.Question + MsgBoxStyle.YesNo, gsAppTitle)
            Else
                response = vbNo
            End If
        End If

        If response = vbYes Then
            Me.Visible = False
            ' Only X and Y are applied, so the wait dialog appears where this form was and keeps
            ' its own size.
            DialogWait.SetBounds(Me.Left, Me.Top, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
            DialogWait.ShowForm()
        Else
            DisposeApp()
        End If

        If Err.Number Then Err.Clear()

    End Function

    Private Sub FormAgree_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        ' Only a user close ends the app, so hiding or closing this form from code does not.
        If e.CloseReason = CloseReason.UserClosing Then
            DisposeApp()
        End If
        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonCancel.Click
        On Error Resume Next
        DisposeApp()
        If Err.Number Then Err.Clear()
    End Sub

    Private Sub ButtonMove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonBack.Click
        On Error Resume Next
        If eventSender.Equals(Me.ButtonBack) Then
            DialogCri.SetBounds(Me.Left, Me.Top, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
            DialogCri.ShowForm()
            Me.Visible = False
        End If
        If Err.Number Then Err.Clear()
    End Sub

End Class
