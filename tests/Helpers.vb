Imports System.IO
Imports System.Threading
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Test helpers: the sample of stubs/sample, one UI thread, MsgBox closing and reading the screen.
Friend Module Helpers

    Friend ReadOnly RepoRoot As String = FindRoot()

    Private Function FindRoot() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(d, "stubs", "sample", "make-sample.sh"))
            d = Path.GetDirectoryName(d.TrimEnd("/"c))
        Loop
        Return d
    End Function

    ' Makes the sample kit and installation in a new folder; LandPlan goes to that folder too.
    Friend Function MakeSample() As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "lpinstm-" & Guid.NewGuid().ToString("N"))
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(RepoRoot, "stubs", "sample", "make-sample.sh") & """ """ & sFolder & """ """ & AppDomain.CurrentDomain.BaseDirectory & """")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.EnvironmentVariables("TMPDIR") = sFolder
        Using p As Process = Process.Start(psi)
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
        Return sFolder & "/"
    End Function

    ' The globals as ModuleMain.Main sets them for the sample, and the pages it creates.
    Friend Function StartLikeMain() As String
        Dim sFolder As String = MakeSample()
        gsAppPath = sFolder & "kit/"
        gsXmlPath = gsAppPath & "LpInst.xml"
        gnYear = 2025
        glInstModel = GetXmlSettingInteger(gsXmlPath, "Bootstrap", "InstModel")
        gsAppType = "ML"
        gsAppTitle = GetXmlSettingStr(gsXmlPath, "Bootstrap", "DispDlgCaption")
        gsTargetPath = sFolder & "inst/"
        gsToday = FormatDate(Now, "yyyyMMddHHmm")
        gbExecAuto = False
        OnUi(Sub()
                 DialogAgree = New FormAgree
                 DialogCri = New FormCri
                 DialogPath = New FormPath
                 DialogWait = New FormWait
             End Sub)
        Return sFolder
    End Function

    ' The pages as page 2 leaves them when it accepts File\2025年度\ (behind the licence check).
    Friend Function PassedPage2() As String
        Dim sFolder As String = StartLikeMain()
        gsDbPath = gsTargetPath & "File\2025年度\"
        Return sFolder
    End Function

    Private ReadOnly UiQueue As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private ReadOnly UiThread As Thread = StartUiThread()

    Private Function StartUiThread() As Thread
        Dim t As New Thread(Sub()
                                For Each a As Action In UiQueue.GetConsumingEnumerable()
                                    a()
                                Next
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    ' Runs the action on the one thread that owns every form of the tests.
    Friend Sub OnUi(ByVal action As Action)
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim()
            UiQueue.Add(Sub()
                            Try
                                action()
                            Catch ex As Exception
                                failure = ex
                            End Try
                            done.Set()
                        End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ' Runs the action (on the UI thread) and closes every MsgBox it shows; returns each box's
    ' title and text.
    Friend Function ClosingMsgBoxes(ByVal action As Action) As List(Of String)
        Dim seen As New List(Of String)
        Using timer As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                           If f.GetType().Assembly IsNot GetType(FormHello).Assembly AndAlso f.Visible Then
                                               seen.Add(f.Text & ":" & MessageText(f))
                                               f.Close()
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            action()
            timer.Stop()
        End Using
        Return seen
    End Function

    ' Mono's message box keeps its text in a field of its own form.
    Private Function MessageText(ByVal f As Form) As String
        Dim texts As New List(Of String)
        For Each fi As Reflection.FieldInfo In f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If fi.FieldType Is GetType(String) Then texts.Add(CStr(fi.GetValue(f)))
        Next
        Return String.Join("|", texts)
    End Function

    ' Opens a sample database through the stand-in.
    Friend Function OpenDb(ByVal sPath As String) As ClassHandleDatabase
        Dim db As New ClassHandleDatabase With {.ConnectionPath = sPath}
        db.ConnectionOpen()
        Return db
    End Function

End Module
