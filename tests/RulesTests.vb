Imports System.IO

' The rules that the pages and the update rest on, through the program's own code.
Public Class RulesTests

    <Fact>
    Public Sub CommandLineAndPrefectureNames()
        ' Unquoted arguments split at spaces.
        Assert.Equal({"/kit/a", "b"}, ModuleProc.GetCommandArray("/kit/a b"))
        ' A quoted argument keeps its spaces and loses its quotes.
        Assert.Equal({"/my kit/", "b c"}, ModuleProc.GetCommandArray("""/my kit/"" ""b c"""))
        ' Quoted and unquoted arguments can be mixed, and a slash-led argument such as /x is kept
        ' as an ordinary item.
        Assert.Equal({"/my kit/", "/x", "b"}, ModuleProc.GetCommandArray("""/my kit/"" /x b"))
        Assert.Equal({"/kit/", "b c"}, ModuleProc.GetCommandArray("/kit/ ""b c"""))
        ' A short name gets its own suffix: 北海 becomes 北海道 and 京都 becomes 京都府, not 京都都.
        Assert.Equal("北海道", ModuleProc.GetPrefFullName("北海"))
        Assert.Equal("京都府", ModuleProc.GetPrefFullName("京都"))
        Assert.Equal("東京都", ModuleProc.GetPrefFullName("東京"))
        ' A name that already carries its suffix comes back unchanged.
        Assert.Equal("東京都", ModuleProc.GetPrefFullName("東京都"))
    End Sub

    <Fact>
    Public Sub RatesTakeOnlyDigits()
        OnUi(Sub()
                 Using combo As New ComboBox With {.Text = "9"}
                     combo.SelectionStart = 1
                     ' TenKeyOnly returns the key code when it accepts the key and 0 when it
                     ' refuses it.
                     Assert.Equal(AscW("5"), ModuleProc.TenKeyOnly(AscW("5"), combo, 2, False, 0))
                     ' Code 8, backspace, passes through.
                     Assert.Equal(8, ModuleProc.TenKeyOnly(8, combo, 2, False, 0))
                     Assert.Equal(0, ModuleProc.TenKeyOnly(AscW("a"), combo, 2, False, 0))
                     ' The minus sign is refused with the fourth argument False, just as a letter
                     ' is.
                     Assert.Equal(0, ModuleProc.TenKeyOnly(AscW("-"), combo, 2, False, 0))
                     ' Refusing a key leaves the combo's text untouched; only the return value
                     ' signals the refusal.
                     Assert.Equal("9", combo.Text)
                     ' With a third argument of 2, a decimal point is accepted while the text has
                     ' none.
                     Assert.Equal(AscW("."), ModuleProc.TenKeyOnly(AscW("."), combo, 2, False, 0))
                     combo.Text = "9.5"
                     ' A second point is refused once the text already holds one.
                     Assert.Equal(0, ModuleProc.TenKeyOnly(AscW("."), combo, 2, False, 0))
                     ' With a third argument of 0, the point is refused regardless of the text.
                     Assert.Equal(0, ModuleProc.TenKeyOnly(AscW("."), combo, 0, False, 0))
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub NetworkInstallationNeedsAValidCountAndAServerFolder()
        ' A fresh sample is used without StartLikeMain, since GetNetCnt and CheckNetwork take the
        ' installation folder as a parameter.
        Dim sApp As String = MakeSample() & "inst/"
        Dim sServer As String = sApp & "File/"
        Directory.CreateDirectory(sApp & "Checker")
        ' LpNet.ini holds the server folder in quotes, and CheckNetwork returns that folder when
        ' it accepts.
        File.WriteAllText(sApp & "Checker/LpNet.ini", """" & sServer & """" & vbCrLf)

        ' Six groups of five digits whose fifth digits check the first four; they sum to 3.
        File.WriteAllText(sApp & "LpNecil.ini", "100611002110061101200000000000")
        Assert.Equal(3, ModuleMain.GetNetCnt(sApp))
        Assert.Equal(sServer, ModuleMain.CheckNetwork(sApp))

        ' Changing only the last digit makes the count drop to 1, and CheckNetwork then returns an
        ' empty string.
        File.WriteAllText(sApp & "LpNecil.ini", "100611002110061101200000000001")
        Assert.Equal(1, ModuleMain.GetNetCnt(sApp))
        Assert.Equal("", ModuleMain.CheckNetwork(sApp))

        ' Another string that the check refuses also yields a count of 1 and an empty result.
        File.WriteAllText(sApp & "LpNecil.ini", "658919336873230154669311053578")
        Assert.Equal(1, ModuleMain.GetNetCnt(sApp))
        Assert.Equal("", ModuleMain.CheckNetwork(sApp))

        File.WriteAllText(sApp & "LpNecil.ini", "100611002110061101200000000000")
        ' Even with a valid count, a server folder without LpSet.mdb is rejected.
        File.Delete(sServer & "LpSet.mdb")
        Assert.Equal("", ModuleMain.CheckNetwork(sApp))
    End Sub

    <Fact>
    Public Sub VersionsAreComparedPartByPartAndOnlyRaised()
        ' Parts are packed as major×1000000 + minor×10000 + build×100, so 2025,1,3 gives
        ' 2025000000 + 10000 + 300 = 2025010300.
        Assert.Equal(2025010300, ModuleProc.GetVersionNum("2025,1,3"))
        ' Dots work as separators like commas, a fourth part adds as units to give 1000000 + 20000
        ' + 300 + 4 = 1020304, and the text after the semicolon is ignored.
        Assert.Equal(1020304, ModuleProc.GetVersionNum("1.2.3.4;9"))

        Dim db As ClassHandleDatabase = OpenDb(MakeSample() & "inst/File/LpSet.mdb")
        db.Execute("UPDATE Version SET Ver='2025,1,2', Comment=',A'")
        ' CheckDBVersion is true when the stored 2025,1,2 is equal to or newer than the given
        ' version.
        Assert.True(ModuleProc.CheckDBVersion(db, 2025, 1, 2))
        Assert.True(ModuleProc.CheckDBVersion(db, 2024, 9, 9))
        ' 2025,0,9 is older because the minor part 0 is below 1, whatever the build part.
        Assert.True(ModuleProc.CheckDBVersion(db, 2025, 0, 9))
        Assert.False(ModuleProc.CheckDBVersion(db, 2025, 1, 3))
        Assert.False(ModuleProc.CheckDBVersion(db, 2025, 2, 0))

        ' Writing the older 2025,1,1 leaves Ver at 2025,1,2, because the version is only raised.
        ModuleProc.LetDBVersionString(db, "2025,1,1", ",B")
        Assert.Equal("2025,1,2", db.ExecuteScalarString("SELECT Ver FROM Version"))
        ModuleProc.LetDBVersionComment(db, ",A", True)
        Assert.Equal(",A", db.ExecuteScalarString("SELECT Comment FROM Version"))
        ' LetDBVersionComment without its third argument still stores ",C".
        ModuleProc.LetDBVersionComment(db, ",C")
        Assert.Equal(",C", db.ExecuteScalarString("SELECT Comment FROM Version"))
        db.ConnectionClose()
    End Sub

    <Fact>
    Public Sub TablesAreCopiedAndDeletedByKey()
        Dim sFolder As String = MakeSample()
        Dim kit As ClassHandleDatabase = OpenDb(sFolder & "kit/LpSet2025R0802.mdb")
        Dim target As ClassHandleDatabase = OpenDb(sFolder & "inst/File/LpSet.mdb")
        ' This user row, type 3, has no counterpart in the kit and shows what the key protects.
        target.Execute("INSERT INTO Setting VALUES (?, ?, ?)", 3, "利用者", "U")

        ' With the key Type,Name the kit rows are merged in and the type 3 row survives, giving 3
        ' rows.
        Assert.True(ModuleProc.CopyTable(kit, target, "Setting", , "Type,Name"))
        Assert.Equal("1", target.ExecuteScalarString("SELECT StrValue FROM Setting WHERE Type=1 AND Name='表示'"))
        Assert.Equal(3, target.ExecuteScalarInteger("SELECT COUNT(*) FROM Setting"))

        ' DeleteTable removes only the target rows whose keys match the kit's rows, leaving the
        ' user's row as the sole row.
        Assert.True(ModuleProc.DeleteTable(kit, target, "Setting", , "Type,Name"))
        Assert.Equal("利用者", target.ExecuteScalarString("SELECT Name FROM Setting"))
        Assert.Equal(1, target.ExecuteScalarInteger("SELECT COUNT(*) FROM Setting"))

        ' Without a key every row is replaced; a table missing on either side is left alone.
        Assert.True(ModuleProc.CopyTable(kit, target, "Setting"))
        ' Without a key the target takes exactly the kit's two rows, and the user's row is gone.
        Assert.Equal(2, target.ExecuteScalarInteger("SELECT COUNT(*) FROM Setting"))
        ' Environ is missing on one side, so CopyTable returns False and changes nothing.
        Assert.False(ModuleProc.CopyTable(kit, target, "Environ"))
        ' No LinkHikitugi table remains in the target after the copies.
        Assert.False(target.IsExistTable("LinkHikitugi"))

        ' A Double column filled from a Single one (REAL here) is converted in the select list.
        kit.Execute("CREATE TABLE Rate (Amount REAL, Name TEXT)")
        kit.Execute("INSERT INTO Rate VALUES (1.5, 'a')")
        target.Execute("CREATE TABLE Rate (Amount DOUBLE, Name TEXT)")
        ' The copy succeeds and keeps 1.5 intact across the REAL to DOUBLE columns.
        Assert.True(ModuleProc.CopyTable(kit, target, "Rate"))
        Assert.Equal("a", target.ExecuteScalarString("SELECT Name FROM Rate WHERE Amount=1.5"))

        ' Each key of the WHERE clause is qualified with the link table once.
        Dim sLink As String = "LinkHikitugi"
        ' Each key column named in the third argument gets the link table as a prefix.
        Assert.Equal("WHERE LinkHikitugi.Type=1 AND LinkHikitugi.Name='x'", ModuleProc.GetWhereNormalize("WHERE Type=1 AND Name='x'", sLink, "Type,Name"))
        ' A column already qualified keeps its single prefix and is not qualified twice.
        Assert.Equal("WHERE LinkHikitugi.Code=1 OR LinkHikitugi.Code=2", ModuleProc.GetWhereNormalize("WHERE Code=1 OR LinkHikitugi.Code=2", sLink, "Code"))
        kit.ConnectionClose()
        target.ConnectionClose()
    End Sub

End Class
