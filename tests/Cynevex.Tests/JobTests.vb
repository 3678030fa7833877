' Each job through frmMain as the program starts it, with the stand-ins running. A command to
' the page is silverlightControlHost's title with OOExec invoked (App.Sent); the page's calls are frmMain's
' public methods, called as the page does through window.external.
<Collection("App")>
Public Class JobTests
    ''' <summary>
    ''' The collection's shared fixture, which every test reaches the window through, so tests in
    ''' the "App" collection see one window and one set of settings.
    ''' </summary>
    Private ReadOnly App As AppFixture

    Public Sub New(app As AppFixture)
        Me.App = app
    End Sub

    <Fact>
    Public Sub HomeButton_LoadsTheHomePageInTheCurrentLanguage()
        ' A room is loaded first so that the click has to navigate away from a room page.
        App.Do(Sub(f) f.LoadSalle("salon1"))
        Settings.Language = "en"
        App.Click(App.Frm.btnAccueil)
        ' Reset to French before the assertion, so a failing match still leaves later tests in
        ' French.
        Settings.Language = "fr"
        ' The address must carry autostart=False, the home page rather than a game, and must be
        ' the English page because English was in force at the click.
        Assert.Matches("^file://.*/Cynevex-en\.html\?oo=1&autostart=False&vol=", App.Url)
    End Sub

    <Fact>
    Public Sub ReloadButton_SendsReloadAtHome_ReloadsTheRoomInARoom()
        App.Do(Sub(f) f.GoHome())
        ' At home the button hands the reload to the page as a command.
        Assert.Equal("Reload", App.Sent(Sub(f) App.Click(f.btnActualiser)))
        App.Do(Sub(f) f.LoadSalle("salon1"))
        Dim room = App.Url
        ' In a room nothing is sent to the page; the window reloads the room address itself.
        Assert.Null(App.Sent(Sub(f) App.Click(f.btnActualiser)))
        Assert.StartsWith("http://site2.example/salon1/index.php?", App.Url)
        ' The query differs between loads, so an unchanged address would mean no reload took
        ' place.
        Assert.NotEqual(room, App.Url)
    End Sub

    <Fact>
    Public Sub HelpButtonAndF1_SendShowHelp()
        Assert.Equal("ShowHelp", App.Sent(Sub(f) App.Click(f.btnAide)))
        ' F1 goes through PreProcessMessage, the form's key path, rather than through a click; Key
        ' builds the message for that form.
        Assert.Equal("ShowHelp", App.Sent(Sub(f) f.PreProcessMessage(Key(f, Keys.F1))))
    End Sub

    <Fact>
    Public Sub OptionsButton_SendsShowOptions_NotWhileThePageShowsThem()
        ' The page disables the button while its own options are showing, and a click then sends
        ' nothing.
        App.Do(Sub(f) f.EnableOptions(False))
        Assert.Null(App.Sent(Sub(f) App.Click(f.btnOptions)))
        App.Do(Sub(f) f.EnableOptions(True))
        Assert.Equal("ShowOptions", App.Sent(Sub(f) App.Click(f.btnOptions)))
    End Sub

    <Fact>
    Public Sub HideButton_HidesToTheTrayWithAOneTimeBalloon_IconClickBringsTheWindowBack()
        ' Notifications are off, yet the tray balloon below still appears, so that one-time
        ' warning does not depend on this setting.
        App.Do(Sub(f) f.WriteSetting("DisplayNotifications", False))
        ' Cleared so that this hide counts as the first one.
        Settings.TrayIconWarningOK = False
        App.Click(App.Frm.btnMasquer)
        App.Do(
            Sub(f)
                Assert.False(f.Visible)
                Assert.True(f.NotifyIcon1.Visible)
                ' The flag is set by the hide, which is what keeps the balloon to one time.
                Assert.True(Settings.TrayIconWarningOK)
                Assert.Contains(Settings.TrayIconWarningText(0), Balloons())
                ' Raise calls the icon's protected OnClick, as a real click on the icon would.
                Raise(f.NotifyIcon1, "OnClick", EventArgs.Empty)
                Assert.True(f.Visible)
                Assert.False(f.NotifyIcon1.Visible)
                ' Restored inside the window call so the tests that follow get notifications back.
                f.WriteSetting("DisplayNotifications", True)
            End Sub)
    End Sub

    <Fact>
    Public Sub Sound_MuteListSliderAndThePagesCalls()
        App.Do(Sub(f) f.SetSoundFromClient(60))
        ' Mute sends the volume negated: at 60 the page gets -60, and SoundOn goes False.
        Assert.Equal("SetVol¤-60", App.Sent(Sub(f) f.splitSound.PerformButtonClick()))
        Assert.False(Settings.SoundOn)
        ' The third list entry sends 80 and unmutes.
        Assert.Equal("SetVol¤80", App.Sent(Sub(f) f.splitSound.DropDownItems(2).PerformClick()))
        Assert.True(Settings.SoundOn)
        ' Scroll moves the slider to 40 and raises its scroll event; the stored volume follows it.
        Assert.Equal("SetVol¤40", App.Sent(Sub(f) Scroll(f.trbSound, 40)))
        Assert.Equal(40, Settings.Volume)
        Assert.Equal("SetVol¤0", App.Sent(Sub(f) f.splitSound.DropDownItems(10).PerformClick()))
        App.Do(
            Sub(f)
                ' A negative value from the page means muted at its magnitude: -30 leaves volume
                ' 30, slider 30 and text "30%".
                f.SetSoundFromClient(-30)
                f.EnableSound(False)
                Assert.False(Settings.SoundOn)
                Assert.Equal({30, 30}, {Settings.Volume, f.trbSound.Value})
                Assert.Equal("30%", f.splitSound.Text)
                Assert.False(f.trbSound.Enabled)
                ' Back to 100 and unmuted for the tests that follow.
                f.SetSoundFromClient(100)
            End Sub)
    End Sub

    <Fact>
    Public Sub Zoom_ListSliderAndThePagesCalls()
        ' Zoom travels in thousandths: the eleventh entry sends 1100, stored as the factor 1.1.
        Assert.Equal("SetZoom¤1100", App.Sent(Sub(f) f.dropZoom.DropDownItems(10).PerformClick()))
        Assert.Equal(1.1, Settings.ZoomFactor, 3)
        ' The slider uses the same thousandths, so 1150 shows as "115%".
        Assert.Equal("SetZoom¤1150", App.Sent(Sub(f) Scroll(f.trbZoom, 1150)))
        App.Do(
            Sub(f)
                Assert.Equal("115%", f.dropZoom.Text)
                ' The page's factor 1.05 becomes slider 1050 and text "105%".
                f.SetZoomFromClient(1.05)
                f.EnableZoom(False)
                Assert.Equal(1.05, Settings.ZoomFactor, 3)
                Assert.Equal(1050, f.trbZoom.Value)
                Assert.Equal("105%", f.dropZoom.Text)
                Assert.False(f.dropZoom.Enabled)
                ' Back to a factor of 1 for the tests that follow.
                f.SetZoomFromClient(1)
            End Sub)
    End Sub

    <Fact>
    Public Sub ShowBrowser_SendsThePlayerCount_FetchedAtMostEveryFiveMinutes()
        App.Do(Sub(f) f.GoHome())
        ' The first show starts the fetch, whose result reaches the page later, so the test waits
        ' on the page element's title instead.
        App.Sent(Sub(f) f.ShowBrowser())
        App.Until(Function() App.Frm.Browser.Document.GetElementById("silverlightControlHost").GetAttribute("title") = "UpdatePlayerCount¤12")
        ' Once the count is known, a second show sends it at once.
        Assert.Equal("UpdatePlayerCount¤12", App.Sent(Sub(f) f.ShowBrowser()))
    End Sub

    <Fact>
    Public Sub WordCheck_EnterSendsTheWord_AnswerMarksIt_LeavingResets_F3Focuses()
        ' Entering a room makes the word-check box available.
        App.Do(Sub(f) f.RoomEntered("fr"))
        ' The word is lowercased before it is sent: "Chat" goes out as "chat".
        Assert.Equal("CheckWord¤chat", App.Sent(Sub(f) Enter(f, "Chat")))
        App.Do(
            Sub(f)
                f.CheckWord(True)
                Assert.Equal(Color.Green, f.txtCheck.BackColor)
                Assert.NotNull(f.lblImgCheck.Image)
                f.CheckWord(False)
                Assert.Equal(Color.Red, f.txtCheck.BackColor)
                ' Leaving the box clears its text, its colour and its mark, ready for the next
                ' word.
                Raise(f.txtCheck, "OnLostFocus", EventArgs.Empty)
                Assert.Equal({"", Color.White.Name}, {f.txtCheck.Text, f.txtCheck.BackColor.Name})
                Assert.Null(f.lblImgCheck.Image)
                f.PreProcessMessage(Key(f, Keys.F3))
                Assert.True(f.txtCheck.Focused)
            End Sub)
    End Sub

    <Fact>
    Public Sub GetDef_AsksTheDictionaryAndSendsTheDefinition()
        App.Do(Sub(f) f.RoomEntered("fr"))
        ' A known word goes back with its definition; an unknown one gets -1 in place of the text.
        Assert.Equal("GetDef¤chat¤Petit mammifère carnivore domestique, au pelage doux, qui miaule.", App.Sent(Sub(f) f.GetDef("chat"), True))
        Assert.Equal("GetDef¤inconnu¤-1", App.Sent(Sub(f) f.GetDef("inconnu"), True))
    End Sub

    <Fact>
    Public Sub SettingsFromThePage_ReadWrite_LanguageNotificationsStatusbar()
        Assert.Equal(Settings.Volume, App.Do(Function(f) f.ReadSetting("Volume")))
        ' A name with no setting reads back as Nothing.
        Assert.Null(App.Do(Function(f) f.ReadSetting("NoSuchSetting")))
        App.Do(Sub(f) f.GoHome())
        ' A language change at home reloads the home page in that language.
        App.Do(Sub(f) f.WriteSetting("Language", "en"))
        Assert.Contains("/Cynevex-en.html?", App.Url)
        App.Do(
            Sub(f)
                ' With English in force the button shows the second entry of the help texts.
                Assert.Equal(Settings.Aide(1), f.btnAide.Text)
                f.WriteSetting("Language", "fr")
                f.WriteSetting("DisplayNotifications", False)
                ' Turning notifications off both hides the tray icon and stores the setting.
                Assert.False(f.NotifyIcon1.Visible Or Settings.DisplayNotifications)
                f.WriteSetting("DisplayNotifications", True)
                f.StatusBar.Visible = False
                f.WriteSetting("ShowStatusbar", True)
                Assert.True(f.StatusBar.Visible)
            End Sub)
        ' Checked outside the window call: the language ends back at French.
        Assert.Equal("fr", Settings.Language)
    End Sub

    <Fact>
    Public Sub Notifications_IconAndBalloonsWhileNotFocused()
        App.Do(
            Sub(f)
                Dim icon = f.NotifyIcon1.Icon
                f.Connected()
                ' Connected swaps the tray icon for another one.
                Assert.NotSame(icon, f.NotifyIcon1.Icon)
                f.Disconnected()
                Assert.Equal({Settings.Disconnected(0)}, Balloons())
                f.Invite("Léa")
                Assert.Equal({String.Format(Settings.Invite(0), "Léa")}, Balloons())
                f.GetPV("Léa: bonjour")
                ' A private message "name: text" is split after the colon onto two lines.
                Assert.Equal({"Léa:" & vbCrLf & "bonjour"}, Balloons())
            End Sub)
    End Sub

    <Fact>
    Public Sub Solo_EnterRoomAndRoomEntered_ShowWordCheckAndOptionsTheFirstTime()
        App.Do(Sub(f) f.EnterRoom("en"))
        ' EnterRoom starts the solo game, so the page opens with autostart=True.
        Assert.Contains("/Cynevex-en.html?oo=1&autostart=True&", App.Url)
        Settings.OptionsOK = False
        ' The first RoomEntered while OptionsOK is False asks the page to show its options; the
        ' second sends nothing, so the first must set the flag.
        Assert.Equal("ShowOptions¤True", App.Sent(Sub(f) f.RoomEntered("fr")))
        Assert.Null(App.Sent(Sub(f) f.RoomEntered("fr")))
        App.Do(Sub(f) Assert.True(f.txtCheck.Available))
        ' a solo game going on: a language change keeps the page
        Dim game = App.Url
        App.Do(Sub(f) f.EnterRoom(""))
        App.Do(Sub(f) f.WriteSetting("Language", "de"))
        App.Do(Sub(f) f.WriteSetting("Language", "fr"))
        ' While a solo game runs, neither language change reloads the page.
        Assert.Equal(game, App.Url)
    End Sub

    <Fact>
    Public Sub LoadSalle_OpensTheRoomOnTheLiveServer()
        App.Do(Sub(f) f.LoadSalle("salon2"))
        ' The room opens on the server with the current language and start=home.
        Assert.StartsWith("http://site2.example/salon2/index.php?lng=fr&start=home&", App.Url)
        Assert.True(App.Do(Function(f) f.Browser.Visible))
        Assert.Equal("ShowHelp", App.Sent(Sub(f) App.Click(f.btnAide)))
    End Sub

    <Fact>
    Public Sub Update_AskedExplicitlyAndUpToDate_SaysVersionOK()
        ' Cleared so that only this check's messages are counted.
        App.Boxes.Clear()
        App.Do(Sub(f) f.CheckUpdate(True))
        ' The answer arrives later, so the test waits for the first message box.
        App.Until(Function() App.Boxes.Count > 0)
        Assert.Equal({Settings.VersionOK(0)}, App.Boxes)
    End Sub

    <Fact>
    Public Sub Update_NewerVersion_YesDownloadsAndStartsTheInstaller_AndTheProgramEnds()
        ' The update path ends the program, so it runs in a process of its own under mono with its
        ' output captured.
        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(Dir, "Cynevex.Tests.exe") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' The update check goes through a local server whose reply offers version 9.9.9, newer
        ' than the program's own.
        psi.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & StartServer("Version=9.9.9")
        ' A fresh data folder keeps settings from other runs out of this one.
        psi.EnvironmentVariables("XDG_DATA_HOME") = NewFolder()
        Using p = Process.Start(psi)
            Dim output = p.StandardOutput.ReadToEndAsync()
            ' After 60 seconds the process is killed, so a hung run fails instead of blocking the
            ' tests.
            If Not output.Wait(60000) Then p.Kill()
            Assert.Contains(String.Format(Settings.UpdateAlert(0), "9.9.9", vbLf), output.Result)
            Assert.Contains(String.Format(Settings.DownloadOK(0), vbLf), output.Result)
            Assert.Contains("Installer stand-in started with arguments: /closeapplications", output.Result)
        End Using
    End Sub
End Class
