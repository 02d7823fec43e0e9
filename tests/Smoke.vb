Public Class Smoke
    <Fact>
    Public Sub Works()
        Assert.Equal("東京都", ModuleProc.GetPrefFullName("東京"))
    End Sub
End Class
