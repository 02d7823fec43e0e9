Friend Class FormWait

    ''' <summary>
    ''' The progress text. The update routines read it and append " / &lt;folder&gt;フォルダ NN%".
    ''' </summary>
    Friend Property Message2 As String
        Get
            Return LabelMessage2.Text
        End Get
        Set(ByVal value As String)
            LabelMessage2.Text = value
            LabelMessage2.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Shows the page where FormAgree placed it, runs the update, reports the end and closes
    ''' the program.
    ''' </summary>
    Friend Sub ShowForm()
        On Error Resume Next

        Me.Show()
        Me.Refresh()

        Call ExecUpdate()

        Message2 = "データの更新が終了しました。"
        If Not gbExecAuto Then
            MsgBox("メンテナンスが終了しました。", MsgBoxStyle.Information, gsAppTitle)
        End If

        If Err.Number Then Err.Clear()

        DisposeApp()
    End Sub

    ''' <summary>
    ''' This kit's update routines for product year 2025, in release order, then the April step
    ''' that builds 2026年度(一部更新) from the chosen folder.
    ''' </summary>
    Friend Sub ExecUpdate()
        On Error Resume Next

        gbUpdateServer = (CheckNetwork(gsTargetPath) <> "")

        ' FormAgree has already asked before re-creating it.
        MultiRmDir(GetUpperDir(gsDbPath) & "2026年度(一部更新)\")

        Message2 = "経費データ(R0708)を更新しています..."
        Update2025ExpR0708()
        Message2 = "設定データ(R0708)を更新しています..."
        Update2025SetR0708()
        Message2 = "設定ファイル(R0708)を更新しています..."
        Update2025LpMlXmlR0708()
        Message2 = "単価摘要の設定(R0710)を更新しています..."
        Update2025LandSettingR0710()
        Message2 = "単価データの入替(R0710)を更新しています..."
        Update2025CopyCriValR0710(ReadUpdateData("ml2025updateR0804.ini"))
        Message2 = "単価データ(R0711)を更新しています..."
        Update2025CriR0711()
        Message2 = "市場単価データ(R0711)を更新しています..."
        Update2025ValR0711()
        Message2 = "施工パッケージデータ(R0711)を更新しています..."
        Update2025PackageR0711()
        Message2 = "施工パッケージデータ(R0712)を更新しています..."
        Update2025PackageR0712()
        Message2 = "経費データ(R0802)を更新しています..."
        Update2025ExpR0802()
        Message2 = "設定データ(R0802)を更新しています..."
        Update2025SetR0802()
        Message2 = "労務単価(R0803)を更新しています..."
        Update2025CriR0803(0)
        Message2 = "市場単価データ(R0803)を更新しています..."
        Update2025ValR0803()
        Message2 = "施工パッケージデータ(R0803)を更新しています..."
        Update2025PackageR0803()

        Message2 = "2026年度(一部更新)の労務単価を更新しています..."
        Update2025CriR0804()
        Message2 = "2026年度(一部更新)の市場単価データを更新しています..."
        Update2025ValR0804()
        Message2 = "2026年度(一部更新)の経費データを更新しています..."
        Update2025ExpR0804()

        If Err.Number Then Err.Clear()
    End Sub

    Private Sub FormWait_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        ' Only a close by the user ends the application.
        If e.CloseReason = CloseReason.UserClosing Then
            DisposeApp()
        End If
        If Err.Number Then Err.Clear()
    End Sub

End Class
