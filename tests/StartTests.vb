Imports System.IO
Imports System.Text.RegularExpressions

' The start, the welcome page and cancel: the built program started as its users start it, read back from the screen.
Public Class StartTests

    Private Shared Function Start(ByVal sFolder As String) As Process
        ' The pages that other tests opened in this process are hidden, so that only the
        ' program's own windows are found and clicked.
        OnUi(Sub()
                 For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                     f.Hide()
                 Next
             End Sub)
        Dim sKit As String = sFolder & "kit/"
        Dim psi As New ProcessStartInfo("mono", """" & sKit & "EldeBexLpInstM.exe"" """ & sKit & """")
        psi.UseShellExecute = False
        psi.EnvironmentVariables("TMPDIR") = sFolder
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    Private Shared Function Run(ByVal sCommand As String, ByVal sArguments As String) As String
        Dim psi As New ProcessStartInfo(sCommand, sArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            Dim s As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return s
        End Using
    End Function

    ' Under Mono every window and label is an X window named after its text; the id of the
    ' viewable one (the test's own hidden pages are left out).
    Private Shared Function WindowId(ByVal sText As String, ByVal nSeconds As Integer) As String
        Dim until As Date = Now.AddSeconds(nSeconds)
        Do
            Dim visible As String() = Run("xdotool", "search --onlyvisible --name """"").Split()
            For Each m As Match In Regex.Matches(Run("xwininfo", "-root -tree"), "(0x[0-9a-f]+) ""([^""]*)""")
                Dim sId As String = Convert.ToInt64(m.Groups(1).Value.Substring(2), 16).ToString()
                If m.Groups(2).Value = sText AndAlso visible.Contains(sId) Then Return sId
            Next
            If Now > until Then Return Nothing
            Threading.Thread.Sleep(250)
        Loop
    End Function

    Private Shared Sub Click(ByVal sText As String)
        Dim sInfo As String = Run("xwininfo", "-id " & WindowId(sText, 30))
        Dim Value = Function(sName As String) CInt(Regex.Match(sInfo, sName & ":\s+(-?\d+)").Groups(1).Value)
        Run("xdotool", "mousemove " & (Value("Absolute upper-left X") + Value("Width") \ 2) & " " & (Value("Absolute upper-left Y") + Value("Height") \ 2) & " click 1")
    End Sub

    Private Shared Function Title(ByVal sFolder As String) As String
        Return "メンテナンス 2026年4月分 for " & GetXmlSettingStr(sFolder & "kit/LpInst.xml", "Bootstrap", "ExeTitle")
    End Function

    Private Shared Function Page2Caption(ByVal sFolder As String) As String
        Return "更新する" & GetXmlSettingStr(sFolder & "kit/LpInst.xml", "Bootstrap", "ExeTitle") & "のデータフォルダを指定してください｡"
    End Function

    Private Shared Sub SetUpdateDay(ByVal sFolder As String, ByVal day As Date)
        Dim sXml As String = sFolder & "LandPlan/LpML2000.xml"
        File.WriteAllText(sXml, Regex.Replace(File.ReadAllText(sXml), "<UpdateDay>.*</UpdateDay>", "<UpdateDay>" & day.ToString("yyyy/MM/dd") & "</UpdateDay>"))
    End Sub

    <Fact>
    Public Sub WelcomePageOpensAndAdvancesByItselfOnTheUpdateDay()
        ' UpdateDay tomorrow, less than a day away: the page waits for a click.
        Dim sFolder As String = MakeSample()
        SetUpdateDay(sFolder, Today.AddDays(1))
        Dim p As Process = Start(sFolder)
        Try
            Assert.NotNull(WindowId(Title(sFolder), 60))
            Threading.Thread.Sleep(1000)
            Assert.Null(WindowId(Page2Caption(sFolder), 0))
        Finally
            p.Kill()
        End Try

        ' UpdateDay today, with the product's exe present: auto mode advances to page 2 without a
        ' click, where the licence check stops it with its message; after OK the page shows.
        SetUpdateDay(sFolder, Today)
        p = Start(sFolder)
        Try
            Click("OK")
            Assert.NotNull(WindowId(Page2Caption(sFolder), 60))
        Finally
            p.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub CancelEndsTheProgram()
        Dim sFolder As String = MakeSample()
        Dim p As Process = Start(sFolder)
        Try
            Assert.NotNull(WindowId(Title(sFolder), 60))
            Click("キャンセル")
            Assert.True(p.WaitForExit(30000))
        Finally
            If Not p.HasExited Then p.Kill()
        End Try
    End Sub

End Class
