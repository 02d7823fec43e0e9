Imports System.IO

' The data folder, region and confirm pages as a user drives them, on the sample.
Public Class PageTests

    <Fact>
    Public Sub DataFolderPageResolvesTheFolderAndRefusesBadOnes()
        ' StartLikeMain sets the globals and creates the pages on the UI thread, but it does not
        ' set gsDbPath, so page 2 opens with no folder already accepted.
        StartLikeMain()
        Dim sInst As String = gsTargetPath
        OnUi(Sub()
                 DialogPath.ShowForm()
                 ' ShowForm proposes the installation folder with File\2025年度\ appended, which is
                 ' the same path the test later expects after resolution.
                 Assert.Equal(sInst & "File\2025年度\", DialogPath.TextDir.Text)

                 ' The installation folder resolves to its File\2025年度\; the sample has no
                 ' licence list, so the licence check refuses it and page 3 does not open.
                 DialogPath.TextDir.Text = sInst
                 ' ClosingMsgBoxes runs inside OnUi, so its Windows Forms timer ticks on this same
                 ' thread while the message box's modal loop runs, and the box is closed by that
                 ' loop.
                 Dim boxes As List(Of String) = ClosingMsgBoxes(Sub() DialogPath.ButtonNext.PerformClick())
                 Assert.Equal(sInst & "File\2025年度\", DialogPath.TextDir.Text)
                 ' Exactly one box appears; the licence refusal is the only message, and the
                 ' resolved path stays in TextDir.
                 Assert.Equal(1, boxes.Count)
                 Assert.Contains("指定したフォルダにはインストールできません", boxes(0))
                 ' A refused folder must not open page 3.
                 Assert.False(DialogCri.Visible)

                 ' A folder without InstList.ini is not an installation.
                 Dim sOther As String = Path.GetDirectoryName(sInst.TrimEnd("/"c)) & "/kit/"
                 ' The kit folder sits beside inst/ but has no InstList.ini, so it is refused with
                 ' a different message than the licence one.
                 DialogPath.TextDir.Text = sOther
                 boxes = ClosingMsgBoxes(Sub() DialogPath.ButtonNext.PerformClick())
                 Assert.Contains("指定したフォルダにはインストールされていません", boxes(0))
                 Assert.False(DialogCri.Visible)
                 DialogPath.Hide()
             End Sub)
    End Sub

    <Fact>
    Public Sub RegionPageListsTheSlotsAndRefusesBadRates()
        ' PassedPage2 sets gsDbPath to File\2025年度\, which is the folder whose databases page 3
        ' reads its slots from.
        PassedPage2()
        OnUi(Sub()
                 DialogCri.ShowForm()
                 Assert.Equal("神奈川", DialogCri.LabelBefore1.Text)
                 Assert.Equal("東京90", DialogCri.LabelBefore4.Text)
                 ' Slot 9's prefecture list holds the six prefectures followed by one empty entry.
                 Assert.Equal({"東京都", "神奈川県", "埼玉県", "千葉県", "茨城県", "群馬県", ""}, DialogCri.ComboPref9.Items.Cast(Of Object).Select(Function(o) CStr(o)).ToArray())
                 ' The linked slot shows its base slot's prefecture and its own rate.
                 Assert.Equal("東京都", DialogCri.ComboPref4.Text)
                 Assert.Equal("90", DialogCri.ComboPer4.Text)

                 Dim key As New KeyPressEventArgs("a"c)
                 ' OnKeyPress is protected, so it is invoked through reflection to feed the combo
                 ' a letter the way typing would.
                 GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(DialogCri.ComboPer0, {key})
                 ' Handled set to True means the rate combo drops the letter.
                 Assert.True(key.Handled)

                 ' 250 lies outside the 0 to 200 range that the message names, so Next refuses it.
                 DialogCri.ComboPer0.Text = "250"
                 Dim boxes As List(Of String) = ClosingMsgBoxes(Sub() DialogCri.ButtonNext.PerformClick())
                 Assert.Contains("掛け率には0～200までの数値を入力して下さい。", boxes(0))
                 ' After the refusal the confirm page must stay closed.
                 Assert.False(DialogAgree.Visible)
                 DialogCri.Hide()
             End Sub)
    End Sub

    <Fact>
    Public Sub ConfirmPageRefusesWhileTheSettingsDatabaseIsInUse()
        PassedPage2()
        ' FileShare.None holds LpSet.mdb exclusively for the whole block, so the program cannot
        ' open it while the confirm page runs.
        Using held As New FileStream(gsTargetPath & "File/LpSet.mdb", FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            OnUi(Sub()
                     DialogAgree.ShowForm()
                     ' The confirm text names the folder that the update would create.
                     Assert.Contains("2026年度(一部更新)", DialogAgree.LabelMessage.Text)
                     Dim boxes As List(Of String) = ClosingMsgBoxes(Sub() DialogAgree.ButtonOK.PerformClick())
                     Assert.Contains("は現在使用中です。", boxes(0))
                     ' The in-use refusal stops the update before the wait page is shown.
                     Assert.False(DialogWait.Visible)
                     DialogAgree.Hide()
                 End Sub)
        End Using
        ' This check runs after the stream is released and confirms that the refused update left
        ' no new folder behind.
        Assert.False(Directory.Exists(gsTargetPath & "File\2026年度(一部更新)\"))
    End Sub

End Class
