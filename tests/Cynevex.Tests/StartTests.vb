' The start and the settings kept: the program's own start, My.Application, which creates frmMain,
' run on the tests' window thread until the test closes the window.
Public Class StartTests

    Shared Sub New()
        ' Runs once, before any test of the class.
        Harness.Init()
    End Sub

    ' Starts the program as mono Cynevex.exe does, calls check with its main window once it is shown, then closes it.
    Private Shared Sub RunProgram(check As Action(Of frmMain))
        ' Exceptions thrown on the window thread cannot fail the test directly, so the first one
        ' is kept here and rethrown at the end.
        Dim failure As Exception = Nothing
        Dim t = OnUI(
            Sub()
                ' Application.Run blocks until the window closes, so a timer polls every 200 ms
                ' until frmMain exists and is visible.
                Dim timer As New Timer With {.Interval = 200}
                AddHandler timer.Tick,
                    Sub()
                        Dim frm = Application.OpenForms.OfType(Of frmMain).FirstOrDefault
                        If frm Is Nothing OrElse Not frm.Visible Then Return
                        ' Stopped before the check so the check runs only once.
                        timer.Stop()
                        Try
                            check(frm)
                        Catch ex As Exception
                            failure = ex
                        End Try
                        ' Closing ends Application.Run and completes t even when the check failed.
                        frm.Close()
                    End Sub
                timer.Start()
                ' Runs the program's own start with an empty command line.
                Global.Cynevex.My.MyProject.Application.Run({})
            End Sub)
        ' If the window is still open after 60 seconds, the test fails instead of hanging.
        Assert.True(t.Wait(TimeSpan.FromSeconds(60)), "the window did not close")
        If failure IsNot Nothing Then Throw New Exception("check failed", failure)
    End Sub

    <Fact>
    Public Sub Start_ShowsTitledWindowWithCaptionButtonsStatusBarAndWaitText()
        RunProgram(
            Sub(frm)
                Assert.Equal("Cynevex", frm.Text)
                Dim v = GetType(frmMain).Assembly.GetCustomAttributes(GetType(Reflection.AssemblyInformationalVersionAttribute), False).Cast(Of Reflection.AssemblyInformationalVersionAttribute).Single.InformationalVersion
                Assert.Equal(v.Substring(0, v.LastIndexOf(".")), frm.TextExtra)
                Assert.Equal({"Aide", "Options", "Actualiser", "Accueil"}, frm.ButtonSpecs.Take(4).Select(Function(b) b.Text))
                ' The fifth caption button is the hide button.
                Assert.Same(frm.btnMasquer, frm.ButtonSpecs(4))
                Assert.True(frm.StatusBar.Visible)
                Assert.Equal("Chargement en cours, veuillez patienter...", frm.lblWait.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub Start_FindsTheLiveServer_AndOpensTheStartRoom()
        For Each c In {"home|^file://.*/Cynevex-fr\.html\?oo=1&autostart=False&", "oo|^file://.*/Cynevex-fr\.html\?oo=1&autostart=True&",
                       "salon1|^http://site2\.example/salon1/index\.php\?lng=fr&start=salon1&"}.Select(Function(x) x.Split("|"c))
            ' The start room setting decides the first page the window opens.
            Settings.StartRoom = c(0)
            RunProgram(Sub(frm) Assert.Matches(c(1), frm.Browser.Url.AbsoluteUri))
        Next
        ' Restored to the home page for the tests that follow.
        Settings.StartRoom = "home"
    End Sub

    <Fact>
    Public Sub SizeAndPlaceChanged_AreReadBackAtNextStart()
        Dim size As New Size(1000, 700), place As New Point(40, 30)
        ' (Mono's Reload in the same process gives "" for the strings never set)
        Settings.Language = "fr"
        Settings.StartRoom = "home"
        RunProgram(
            Sub(frm)
                frm.Size = size
                frm.Location = place
            End Sub)
        ' Reload makes the second start read size and place back from the saved settings rather
        ' than from memory.
        Global.Cynevex.My.MySettings.Default.Reload()
        RunProgram(
            Sub(frm)
                Assert.Equal(size, frm.Size)
                Assert.Equal(place, frm.Location)
            End Sub)
    End Sub

End Class
