' C1 (start) and C17 (settings kept): the program's own start, My.Application, which creates frmMain,
' run on a thread of its own until the test closes the window.
Public Class StartTests

    Shared Sub New()
        ' No server here: requests fail at once on a closed local port. Settings go to a folder of the test's own.
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:9")
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", IO.Path.Combine(IO.Path.GetTempPath(), "Cynevex.Tests-" & Process.GetCurrentProcess().Id))
    End Sub

    ' Starts the program as mono Cynevex.exe does, calls check with its main window once it is shown, then closes it.
    Private Shared Sub RunProgram(check As Action(Of frmMain))
        Dim failure As Exception = Nothing
        Dim t As New Threading.Thread(
            Sub()
                Dim timer As New Timer With {.Interval = 200}
                AddHandler timer.Tick,
                    Sub()
                        Dim frm = Application.OpenForms.OfType(Of frmMain).FirstOrDefault
                        If frm Is Nothing OrElse Not frm.Visible Then Return
                        timer.Stop()
                        Try
                            check(frm)
                        Catch ex As Exception
                            failure = ex
                        End Try
                        frm.Close()
                    End Sub
                timer.Start()
                Global.Cynevex.My.MyProject.Application.Run({})
            End Sub)
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        Assert.True(t.Join(TimeSpan.FromSeconds(60)), "the window did not close")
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
                Assert.Same(frm.btnMasquer, frm.ButtonSpecs(4))
                Assert.True(frm.StatusBar.Visible)
                Assert.Equal("Chargement en cours, veuillez patienter...", frm.lblWait.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub SizeAndPlaceChanged_AreReadBackAtNextStart()
        Dim size As New Size(1000, 700), place As New Point(40, 30)
        RunProgram(
            Sub(frm)
                frm.Size = size
                frm.Location = place
            End Sub)
        Global.Cynevex.My.MySettings.Default.Reload()
        RunProgram(
            Sub(frm)
                Assert.Equal(size, frm.Size)
                Assert.Equal(place, frm.Location)
            End Sub)
    End Sub

End Class
