Imports System.IO

' The update that FormWait runs, behind the licence check.
Public Class UpdateTests

    <Fact>
    Public Sub UpdateBuildsTheNewFolderWithPage3RegionsAndRates()
        ' PassedPage2 supplies gsDbPath, the 2025 data folder that ExecUpdate reads from.
        Dim sFolder As String = PassedPage2()
        Dim boxes As List(Of String) = Nothing
        OnUi(Sub()
                 DialogCri.ShowForm()
                 ' Slots 0 to 2 get a prefecture and a rate; slot 2's rate of 0 shows up below as
                 ' a Price3 of 0 for code 0001.
                 DialogCri.ComboPref0.Text = "東京都" : DialogCri.ComboPer0.Text = "100"
                 DialogCri.ComboPref1.Text = "神奈川県" : DialogCri.ComboPer1.Text = "90"
                 DialogCri.ComboPref2.Text = "埼玉県" : DialogCri.ComboPer2.Text = "0"
                 ' ExecUpdate is called directly on the UI thread, and every licence message it
                 ' shows is collected and closed.
                 boxes = ClosingMsgBoxes(Sub() DialogWait.ExecUpdate())
             End Sub)
        ' The update writes into the new folder whose name the confirm page displays.
        Dim sNew As String = gsTargetPath & "File\2026年度(一部更新)\"
        ' All three databases must exist in the new folder; the file name is passed as the failure
        ' message.
        For Each f As String In {"LpCri.mdb", "LpExp.mdb", "LpVal.mdb"}
            Assert.True(File.Exists(sNew & f), f)
        Next

        Dim cri As ClassHandleDatabase = OpenDb(sNew & "LpCri.mdb")
        Assert.Equal(26000, cri.ExecuteScalarInteger("SELECT Price1 FROM Cri WHERE Code='0001'"))
        Assert.Equal(22590, cri.ExecuteScalarInteger("SELECT Price2 FROM Cri WHERE Code='0001'"))
        Assert.Equal(0, cri.ExecuteScalarInteger("SELECT Price3 FROM Cri WHERE Code='0001'"))
        Assert.Equal(19000, cri.ExecuteScalarInteger("SELECT Price1 FROM Cri WHERE Code='0003'"))
        ' The 地区名 row with ID 2 records slot 1's prefecture and rate as a comma list.
        Assert.Equal("単価2,神奈川県,90", cri.ExecuteScalarString("SELECT コメント FROM 地区名 WHERE ID=2"))
        ' Each rebuilt database carries the ,メンテナンスR0804 stamp in its Version comment.
        Assert.Contains(",メンテナンスR0804", cri.ExecuteScalarString("SELECT Comment FROM Version"))
        cri.ConnectionClose()

        Dim val As ClassHandleDatabase = OpenDb(sNew & "LpVal.mdb")
        Assert.Equal(8000, val.ExecuteScalarInteger("SELECT Price FROM Special_Package WHERE SpecialCode='S002'"))
        Assert.Equal(320, val.ExecuteScalarInteger("SELECT Price FROM Val820s WHERE ValCode='820001'"))
        Assert.Equal(7, val.ExecuteScalarInteger("SELECT Quantity2 FROM Val820s WHERE ValCode='820001'"))
        Assert.Contains(",メンテナンスR0804", val.ExecuteScalarString("SELECT Comment FROM Version"))
        val.ConnectionClose()

        Dim exp As ClassHandleDatabase = OpenDb(sNew & "LpExp.mdb")
        Assert.Equal("一般管理費", exp.ExecuteScalarString("SELECT Name FROM Expenses WHERE Big='01' AND Mdl='03'"))
        Assert.Equal(11.2, CDbl(exp.ExecuteScalarString("SELECT Rate FROM HouteiFukuri WHERE Sml='01'")))
        Assert.Contains(",メンテナンスR0804", exp.ExecuteScalarString("SELECT Comment FROM Version"))
        exp.ConnectionClose()

        Dim pkg As ClassHandleDatabase = OpenDb(gsTargetPath & "File\LpPackage.mdb")
        ' LpPackage.mdb lives in File\ itself, not in the year folder.
        Assert.Equal("2025,1,3", pkg.ExecuteScalarString("SELECT Ver FROM Version"))
        pkg.ConnectionClose()

        ' The licence refusals of the licensed routines, closed by the test.
        Assert.Contains(boxes, Function(b) b.Contains("登録されている情報が違います"))
    End Sub

    <Fact>
    Public Sub LabourUpdateNamesTheFolderItMakesInTheSettings()
        PassedPage2()
        ' A 平成30年度 folder holding a copy of the current LpCri.mdb, and a kit file under the 2018
        ' name copied from the 2025 one, are put in place before Update2018CriH3103 runs.
        Directory.CreateDirectory(gsTargetPath & "File/平成30年度")
        File.Copy(gsDbPath & "LpCri.mdb", gsTargetPath & "File/平成30年度/LpCri.mdb")
        File.Copy(gsAppPath & "LpData2025R0803.mdb", gsAppPath & "LpData2018H3103.mdb")
        OnUi(Sub() ClosingMsgBoxes(Sub() Update2018CriH3103()))

        Dim db As ClassHandleDatabase = OpenDb(gsTargetPath & "File\LpSetMinPrice.mdb")
        ' The setting's string value is a folder name relative to File\.
        Dim sName As String = db.ExecuteScalarString("SELECT StrValue FROM Setting WHERE Type=1 AND Name='制限価格DbPath2'")
        db.ConnectionClose()
        ' The folder named in the settings must exist; the name is passed as the failure message.
        Assert.True(Directory.Exists(gsTargetPath & "File\" & sName & "\"), sName)
    End Sub

End Class
