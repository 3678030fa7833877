' Runs the desktop shell around the game's web pages. It picks a reachable server, loads either
' the local home page or a multiplayer room page in the browser control, and keeps window, zoom,
' sound and language settings in My.Settings. Commands go to the page through OOExec, which writes
' the command and its arguments into the title attribute of the silverlightControlHost element and
' then calls the page's OOExec script function. The page calls back through the public members,
' since the form is the browser's scripting object. The constructor must call SetBaseUrl before
' CheckUpdate and before the first page load, because both build addresses from BaseURL.
Imports System.Threading
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Runtime.InteropServices
Imports System.Timers
Imports System.IO.Compression
Imports ICSharpCode.SharpZipLib
Imports ComponentFactory.Krypton.Toolkit

''' <summary>
''' ComVisible lets the browser expose this form to page script as its scripting object, so public
''' members such as ReadSetting, WriteSetting, SetSoundFromClient and CheckWord can be called from
''' the page.
''' </summary>
<ComVisible(True)>
Public Class frmMain
    Inherits MyForm

    ''' <summary>
    ''' Verdicts for the word-check box; Reset clears the typed word as well as the colour and
    ''' image.
    ''' </summary>
    Enum CheckEnum
        Accept
        Reject
        Reset
    End Enum

    ''' <summary>
    ''' Candidate servers, tried in this order by SetBaseUrl.
    ''' </summary>
    Dim Sites = { _
        "http://site1.example", _
        "http://site2.example", _
        "http://site3.example" _
    }
    ''' <summary>
    ''' Server chosen by SetBaseUrl; every room, player-count and version address is built on it.
    ''' </summary>
    Dim BaseURL As String
    ''' <summary>
    ''' Index into each localized StringCollection setting, set from My.Settings.Language by
    ''' TraduireUI; it is Shared so the Shared LnString can read it.
    ''' </summary>
    Public Shared IdLangue As Integer

    ' Affaires de localisation (Home = accueil 1 jeu en solo / celui dire ou un jeu pas commence)
    Dim Salle As String ' nom de la salle en cours
    Private Enum LocEnum
        Home
        SingleGame
        MultiGame
    End Enum
    ''' <summary>
    ''' Home for the local page, SingleGame after EnterRoom with no language, MultiGame after
    ''' LoadSalle; it decides whether reload, language change and the player count act on the page
    ''' or on the room.
    ''' </summary>
    Dim Loc As LocEnum
    ''' <summary>
    ''' Read by GoHome; the constructor sets it only around the first load when StartRoom is oo.
    ''' </summary>
    Dim AutoStart = False ' 1 si la fin du chargement de la page de jeu on demarre le jeu automatiquement
    ''' <summary>
    ''' Language reported by RoomEntered; GetDef uses it to pick the definition page.
    ''' </summary>
    Dim LangueSolo As String
    ''' <summary>
    ''' True while the page reports its options panel open through EnableOptions; it blocks a second
    ''' ShowOptions.
    ''' </summary>
    Dim OptionsShown As Boolean
    ''' <summary>
    ''' Kept by Activated and Deactivate; notifications pop up only while the window lacks focus.
    ''' </summary>
    Dim HasFocus As Boolean

    ' Player count
    Dim WithEvents PlayerCountClient As New WebClient
    ''' <summary>
    ''' Time of the last player-count request; Nothing until the first ShowBrowser.
    ''' </summary>
    Dim Maintenant As Date
    Dim IntervUpdatePlayerCount As TimeSpan = TimeSpan.FromMinutes(5)
    ''' <summary>
    ''' Last count received, resent to the page between refreshes.
    ''' </summary>
    Dim PrevPlayerCount As String

    ' Pour debugguer
    Dim Erreur500 As Boolean
    Dim DebugOK As Boolean = False

#Region "Wrappers et propriétés"

    ' Wrapper
    Private Class TimeoutWebclient
        Inherits WebClient
        ''' <summary>
        ''' Milliseconds applied to each request this client makes; set it before calling
        ''' DownloadString.
        ''' </summary>
        Public Timeout As Integer = 5000
        Public Sub New()
            ' Bypassing the cache makes every alive check reach the server instead of reusing an
            ' earlier answer.
            CachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.BypassCache)
        End Sub
        Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
            Dim objWebRequest As WebRequest = MyBase.GetWebRequest(address)
            objWebRequest.Timeout = Timeout
            Return objWebRequest
        End Function
    End Class

    ''' <summary>
    ''' Persists the flag and swaps the speaker icon; it does not tell the page, so callers send
    ''' SetVol themselves.
    ''' </summary>
    Private Property SoundOn() As Boolean
        Get
            Return My.Settings.SoundOn
        End Get
        Set(ByVal value As Boolean)
            My.Settings.SoundOn = value
            With splitSound
                .Image = If(value, My.Resources.sound, My.Resources.nosound)
            End With
        End Set
    End Property

    ''' <summary>
    ''' Setting it also shows or hides the tray icon, so turning notifications off removes the icon
    ''' while the window is visible.
    ''' </summary>
    Private Property DisplayNotifications() As Boolean
        Get
            Return My.Settings.DisplayNotifications
        End Get
        Set(ByVal value As Boolean)
            My.Settings.DisplayNotifications = value
            NotifyIcon1.Visible = value
        End Set
    End Property

#End Region

#Region "Load and set title"

    Public Sub New()
        InitializeComponent()
        Me.WindowState = My.Settings.PrevState
        If Me.WindowState = FormWindowState.Normal Then
            ' A saved width of 100000, or an X of 100000 on the next line, keeps the designer size
            ' or default position; Manual start is needed or the saved Location would be
            ' overridden when shown.
            If My.Settings.PrevSize.Width <> 100000 Then Me.Size = My.Settings.PrevSize
            If My.Settings.PrevLocation.X <> 100000 Then Me.StartPosition = FormStartPosition.Manual : Me.Location = My.Settings.PrevLocation
        End If
        ' Attached only after the restore, so restoring size and location does not write them
        ' back.
        AddHandler SizeChanged, AddressOf frmMain_SizeChanged
        AddHandler LocationChanged, AddressOf frmMain_LocationChanged
        TextExtra = Application.ProductVersion.Substring(0, Application.ProductVersion.LastIndexOf("."))

        ' Cherche les urls de base
        SetBaseUrl()

        ' Vérifie s'il y a une mise à jour
        CheckUpdate(False)

        ' Bouton tray icon
        DisplayNotifications = My.Settings.DisplayNotifications

        ' Add items to zoom dropdown
        For i = 120 To 100 Step -1
            ' The Tag is the trackbar value, ten times the percent: 110% is 1100, and ZoomFactor
            ' is that divided by 1000.
            dropZoom.DropDownItems.Add(i & "%").Tag = i * 10
        Next

        ' Add items to sound dropdown
        For i = 100 To 0 Step -10
            ' Volume steps from 100% down to 0% by 10; the Tag is the level itself.
            splitSound.DropDownItems.Add(i & "%").Tag = i
        Next

        ' Speaker
        SoundOn = My.Settings.SoundOn

        ' Add controls to statusbar
        Dim soundtrb = New ToolStripControlHost(trbSound)
        With soundtrb
            .AutoSize = False
            .Margin = New Padding(0, 0, 10, 0)
            .Alignment = ToolStripItemAlignment.Right
        End With
        Dim zoomtrb = New ToolStripControlHost(trbZoom)
        With zoomtrb
            .AutoSize = False
            .Margin = New Padding(0, 0, 20, 0)
            .Alignment = ToolStripItemAlignment.Right
        End With
        With StatusBar
            ' Every item starts hidden; ShowBrowser later reveals the ones aligned right, and
            ' ShowCheck controls the three word-check items.
            .Items.AddRange({soundtrb, splitSound, zoomtrb, dropZoom, lblCheck, txtCheck, lblImgCheck})
            For Each item As ToolStripItem In .Items
                item.Visible = False
            Next
        End With

        ' Valeur zoom et sound par défaut
        trbZoom.Value = My.Settings.ZoomFactor * 1000
        dropZoom.Text = Int(trbZoom.Value / 10) & "%"
        splitSound.Text = trbSound.Value & "%"

        ' Charge première page
        Select Case My.Settings.StartRoom
            Case "home"
                ChangeLangue()
            Case "oo"
                AutoStart = True
                ChangeLangue()
                AutoStart = False
            Case Else
                ' Only the texts are translated, because ChangeLangue would also navigate home
                ' while Loc is still Home.
                TraduireUI()        ' changer langue ne marche pas pour ça
                LoadSalle(My.Settings.StartRoom)
        End Select

        ' Update statut
        lblWait.Text = LnString(My.Settings.Wait)

        ' Permet l'accès à la classe depuis JS
        Browser.ObjectForScripting = Me

        ' Premier icone
        NotifyIcon1.Icon = My.Resources.offline

    End Sub

    ''' <summary>
    ''' Keeps the first site whose alive.php answers exactly 1; errors and timeouts just move on to
    ''' the next. If none answers, BaseURL is left at the last site tried.
    ''' </summary>
    Private Sub SetBaseUrl()
        For Each sCurrSite In Sites
            BaseURL = sCurrSite
            Try
                Dim objWebClient As New TimeoutWebclient()
                ' Addresses matching this pattern get 30 seconds instead of 5.
                If BaseURL Like "*.herokuapp.com" Then objWebClient.Timeout = 30000
                Dim TestAlive = objWebClient.DownloadString(BaseURL & "/alive.php")
                If TestAlive = "1" Then Exit For
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' fr, en and de map to indexes 0, 1 and 2; any other code leaves IdLangue as it was. Button
    ''' texts index the collections directly, other texts go through LnString.
    ''' </summary>
    Private Sub TraduireUI()
        ' Conversion des langues
        Select Case My.Settings.Language
            Case "fr" : IdLangue = LangueEnum.Francais
            Case "en" : IdLangue = LangueEnum.Anglais
            Case "de" : IdLangue = LangueEnum.Allemand
        End Select

        ' Traduction des trucs
        btnOptions.Text = My.Settings.Options(IdLangue)
        btnActualiser.Text = My.Settings.Recharger(IdLangue)
        btnAccueil.Text = My.Settings.Accueil(IdLangue)
        btnAide.Text = My.Settings.Aide(IdLangue)

        lblCheck.Text = LnString(My.Settings.Check)
    End Sub

    ''' <summary>
    ''' Reloads the home page so it shows the new language; in a room or solo game only the shell
    ''' texts change.
    ''' </summary>
    Private Sub ChangeLangue()
        TraduireUI()
        If Loc = LocEnum.Home Then GoHome()
    End Sub

#End Region

#Region "Focus et position"

    ''' <summary>
    ''' Focus goes down from the browser to its document and then to the plug-in host element; in a
    ''' room the page is also asked to take focus. Without the host element only the browser and
    ''' document get focus.
    ''' </summary>
    Private Sub frmMain_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        HasFocus = True
        Dim SilverlightHost As HtmlElement
        With Browser
            .Focus()
            With .Document
                .Focus()
                SilverlightHost = .GetElementById("silverlightControlHost")
                If SilverlightHost IsNot Nothing Then
                    SilverlightHost.Focus()
                    If Loc = LocEnum.MultiGame Then OOExec("SetFocus")
                End If
            End With
        End With
    End Sub

    Private Sub frmMain_Deactivate(sender As Object, e As System.EventArgs) Handles Me.Deactivate
        HasFocus = False
    End Sub

    ''' <summary>
    ''' Sends a Tab keystroke to whatever has focus.
    ''' </summary>
    Public Sub SetFocus()
        SendKeys.Send("{TAB}")
    End Sub

    Private Sub frmMain_SizeChanged(sender As Object, e As System.EventArgs)
        ' Minimizing is not saved, so PrevState keeps Normal or Maximized for restore; the size is
        ' saved only in Normal so it stays the restore size.
        If Me.WindowState <> FormWindowState.Minimized Then
            My.Settings.PrevState = Me.WindowState
            If Me.WindowState <> FormWindowState.Maximized Then My.Settings.PrevSize = Me.Size
        End If
    End Sub

    Private Sub frmMain_LocationChanged(sender As Object, e As System.EventArgs)
        If Me.WindowState = FormWindowState.Normal Then My.Settings.PrevLocation = Me.Location
    End Sub

#End Region

#Region "Navigate to game page"

    ''' <summary>
    ''' Shows or hides the word-check label, verdict image and text box together.
    ''' </summary>
    Private Sub ShowCheck(value As Boolean)
        For Each item As ToolStripItem In {lblCheck, lblImgCheck, txtCheck}
            item.Visible = value
        Next
    End Sub

    ''' <summary>
    ''' Opens Cynevex-{Room}.html from the program folder, with separators turned into forward
    ''' slashes for the file URL. A foreign room forces autostart; vol is the saved volume, or 0
    ''' while muted. The check items stay visible only when the page starts a game.
    ''' </summary>
    Sub GoHome(Optional ForeignRoom As String = "")
        Loc = LocEnum.Home
        Dim Room = If(ForeignRoom = "", My.Settings.Language, ForeignRoom)
        Dim RoomAutoStart = If(ForeignRoom = "", AutoStart, True)
        If Not RoomAutoStart Then ShowCheck(False)
        Browser.Navigate(String.Format("file:///{0}/Cynevex-{1}.html?oo=1&autostart={2}&vol={3}", Application.StartupPath.Replace(Path.DirectorySeparatorChar, "/"), Room, RoomAutoStart, If(SoundOn, My.Settings.Volume, 0)))
    End Sub

    Sub LoadSalle(Nom As String)
        Salle = Nom
        Loc = LocEnum.MultiGame
        ' The handler removes itself on the first Navigated, so only this room page load is
        ' checked.
        AddHandler Browser.Navigated, AddressOf Browser_Navigated
        ' The server is chosen again before each room load.
        SetBaseUrl()
        ' zoom is sent as a percent (1.1 gives 110); vol is the volume while sound is on, its
        ' negative while muted, and -101 when muted at 0, which SetSoundFromClient reads back.
        ' dummy makes each address unique.
        Browser.Navigate(String.Format("{0}/{1}/index.php?lng={2}&start={3}&not={4}&zoom={5}&vol={6}&status={7}&check={8}&dummy={9}", BaseURL, Nom, My.Settings.Language, My.Settings.StartRoom, My.Settings.DisplayNotifications, My.Settings.ZoomFactor * 100, If(SoundOn, My.Settings.Volume, If(My.Settings.Volume <> 0, -My.Settings.Volume, -101)), My.Settings.ShowStatusbar, My.Settings.CheckVersion, Now.Ticks))
    End Sub

    Private Sub Browser_Navigated(sender As Object, e As WebBrowserNavigatedEventArgs)
        RemoveHandler Browser.Navigated, AddressOf Browser_Navigated
        ShowBrowser()
        ' Any address outside BaseURL/room/ is treated as a failed room load; Erreur500 makes the
        ' next ShowBrowser skip its player-count work once.
        If Not e.Url.AbsoluteUri.StartsWith(String.Format("{0}/{1}/", BaseURL, Salle)) Then
            KryptonMessageBox.Show(LnString(My.Settings.ErreurSalle), "Cynevex", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Erreur500 = True
            GoHome()
        End If
    End Sub

#End Region

#Region "Sound management"

    Public Sub EnableSound(value As Boolean)
        splitSound.Enabled = value
        trbSound.Enabled = value
    End Sub

    ''' <summary>
    ''' Reads the same encoding LoadSalle sends: -40 means muted at 40, -101 muted at 0, 40 playing
    ''' at 40. SendToClient is False so the value is not echoed back.
    ''' </summary>
    Public Sub SetSoundFromClient(Value As Integer)
        EnableSound(True)
        If Value < 0 Then
            SoundOn = False
            If Value = -101 Then Value = 0
        Else
            SoundOn = True
        End If
        SetSoundAndControls(Math.Abs(Value), False)
    End Sub

    ''' <summary>
    ''' Saves the level; a nonzero level unmutes only when the change comes from the shell, and only
    ''' then is SetVol sent.
    ''' </summary>
    Private Sub SetSound(Value As Integer, SendToClient As Boolean)
        My.Settings.Volume = Value
        If Value <> 0 Then
            If Not SoundOn Then
                If SendToClient Then SoundOn = True
            End If
        End If
        If SendToClient Then OOExec("SetVol", Value)
    End Sub

    Private Sub SetSoundAndControls(Value As Integer, SendToClient As Boolean)
        SetSound(Value, SendToClient)
        trbSound.Value = Value
        splitSound.Text = Value & "%"
    End Sub

    ''' <summary>
    ''' Dragging sends each position to the page.
    ''' </summary>
    Private Sub trbSound_Scroll(sender As Object, e As System.EventArgs) Handles trbSound.Scroll
        SetSound(trbSound.Value, True)
        splitSound.Text = trbSound.Value & "%"
    End Sub

    Private Sub btnSound_ButtonClick(sender As Object, e As System.EventArgs) Handles splitSound.ButtonClick
        SoundOn = Not SoundOn
        ' Muting at 40 sends -40, the same encoding as LoadSalle's vol.
        OOExec("SetVol", If(SoundOn, My.Settings.Volume, -My.Settings.Volume))
    End Sub

    Private Sub splitSound_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles splitSound.DropDownItemClicked
        SetSoundAndControls(e.ClickedItem.Tag, True)
    End Sub

#End Region

#Region "Zoom management"

    Public Sub EnableZoom(value As Boolean)
        dropZoom.Enabled = value
        trbZoom.Enabled = value
    End Sub

    ''' <summary>
    ''' The page gives a factor: 1.5 becomes 1500 on the trackbar and 150% in the menu.
    ''' </summary>
    Public Sub SetZoomFromClient(Value As Double)
        EnableZoom(True)
        SetZoomAndControls(CInt(Int(Value * 1000)), False)
    End Sub

    Private Sub SetZoom(Value As Integer, SendToClient As Boolean)
        My.Settings.ZoomFactor = Value / 1000
        If SendToClient Then OOExec("SetZoom", Value)
    End Sub

    Private Sub SetZoomAndControls(Value As Integer, SendToClient As Boolean)
        SetZoom(Value, SendToClient)
        trbZoom.Value = Value
        ' Value / 10 is not truncated here: 1005 shows 100.5%.
        dropZoom.Text = Value / 10 & "%"
    End Sub

    Private Sub trbZoom_Scroll(sender As Object, e As System.EventArgs) Handles trbZoom.Scroll
        SetZoom(trbZoom.Value, True)
        ' Int drops the fraction: 1005 shows 100%.
        dropZoom.Text = Int(trbZoom.Value / 10) & "%"
    End Sub

    Private Sub dropZoom_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles dropZoom.DropDownItemClicked
        With e.ClickedItem
            ' Tag holds the trackbar value, so the 110% item sends 1100.
            SetZoom(.Tag, True)
            trbZoom.Value = .Tag
            dropZoom.Text = .Text
        End With
    End Sub

#End Region

#Region "Infos du client"

    ''' <summary>
    ''' Errors and an answer of 0 leave the page unchanged; otherwise every character but digits and
    ''' commas is removed, so 1,234 users becomes 1,234, which is kept for later ShowBrowser calls.
    ''' </summary>
    Private Sub PlayerCount_DownloadStringCompleted(sender As Object, e As System.Net.DownloadStringCompletedEventArgs) Handles PlayerCountClient.DownloadStringCompleted
        Try
            If e.Error Is Nothing AndAlso e.Result <> "0" Then
                PrevPlayerCount = New Regex("[^\d,]").Replace(e.Result, "")
                OOExec("UpdatePlayerCount", PrevPlayerCount)
            End If
        Catch
        Finally
        End Try
    End Sub

#End Region


#Region "ShowBrowser"

    ''' <summary>
    ''' The first call reveals the browser and the status items aligned right.
    ''' </summary>
    Public Sub ShowBrowser()
        With Browser
            If Not .Visible Then
                .Show()
                .BringToFront()

                ' Voilà ! pas besoin de write setting chaque fois ;-p
                For Each item As ToolStripItem In StatusBar.Items
                    If item.Alignment = ToolStripItemAlignment.Right Then item.Visible = True
                Next
            End If
        End With
        ' Set by a failed room load; this call only clears it.
        If Erreur500 Then
            Erreur500 = False
            Return
        End If
        ' Outside a room the count is fetched at most every five minutes; in between the last
        ' count is resent.
        If Loc <> LocEnum.MultiGame Then

            ' Force le rafraichissement du compte
            If Maintenant = Nothing Then Maintenant = Now.Subtract(IntervUpdatePlayerCount).Subtract(TimeSpan.FromSeconds(10))
            If Now.Subtract(Maintenant) >= IntervUpdatePlayerCount Then
                Maintenant = Now
                PlayerCountClient.DownloadStringAsync(New Uri(String.Format("{0}/roomstats/connected.txt", BaseURL), UriKind.RelativeOrAbsolute))
            Else
                OOExec("UpdatePlayerCount", PrevPlayerCount)
            End If

        End If
    End Sub

    ' HELPERS

    Private Sub IfDebug()
        If DebugOK Then MsgBox("OK", , "Cynevex")
    End Sub

    ''' <summary>
    ''' OOExec("SetVol", 40) sets the title to SetVol¤40; with no arguments it is just the command.
    ''' The title must be set before the page's OOExec function runs, and the document must contain
    ''' the silverlightControlHost element.
    ''' </summary>
    Private Sub OOExec(cmd As String, ParamArray args() As Object)
        With Browser.Document
            .GetElementById("silverlightControlHost").SetAttribute("title", cmd & If(args.Count <> 0, "¤" & String.Join("¤", args), ""))
            .InvokeScript("OOExec")
        End With
    End Sub

    ''' <summary>
    ''' Picks the current language's entry and fills {0}, {1} and so on from Params; UpdateAlert,
    ''' for example, gets the version and a line feed.
    ''' </summary>
    Public Shared Function LnString(TabMsg As System.Collections.Specialized.StringCollection, ParamArray Params() As String) As Object
        Return String.Format(TabMsg(IdLangue), Params)
    End Function

#End Region

#Region "Boutons gauche"

    Private Sub btnActualiser_Click(sender As Object, e As System.EventArgs) Handles btnActualiser.Click
        IfDebug()
        ' In a room the page is loaded again from a freshly chosen server; elsewhere the page is
        ' asked to reload itself.
        If Loc <> LocEnum.MultiGame Then
            OOExec("Reload")
        Else
            LoadSalle(Salle)
        End If
    End Sub

    Private Sub btnAccueil_Click(sender As Object, e As System.EventArgs) Handles btnAccueil.Click
        IfDebug()
        GoHome()
    End Sub

    Private Sub btnAide_Click(sender As Object, e As System.EventArgs) Handles btnAide.Click
        IfDebug()
        ShowHelp()
    End Sub

    Private Sub btnMasquer_Click(sender As Object, e As System.EventArgs) Handles btnMasquer.Click
        IfDebug()
        ' PrevState is saved so ActivateApp restores the same state; the first hide forces the
        ' tray hint even when notifications are off.
        My.Settings.PrevState = Me.WindowState
        Me.Visible = False
        NotifyIcon1.Visible = True
        If Not My.Settings.TrayIconWarningOK Then
            My.Settings.TrayIconWarningOK = True
            ShowNotification(My.Settings.TrayIconWarningText(IdLangue), ToolTipIcon.Info, True)
        End If
    End Sub

    Private Sub btnOptions_Click(sender As Object, e As System.EventArgs) Handles btnOptions.Click
        IfDebug()
        ' While the page reports the options open, the button does nothing.
        If OptionsShown Then Return
        OOExec("ShowOptions")
    End Sub

#End Region

#Region "Gestion des parametres (appels de fonctions depuis JS)"

    ''' <summary>
    ''' An unknown key or any failure gives Nothing.
    ''' </summary>
    Public Function ReadSetting(ByVal key As String) As Object
        Try
            Return My.Settings.PropertyValues(key).PropertyValue
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Errors, including an unknown key, are swallowed. A changed Language returns after
    ''' ChangeLangue, since the property already saved it; DisplayNotifications and ShowStatusbar
    ''' also act at once, then the key reaches the generic write. A False ShowStatusbar only saves
    ''' the value.
    ''' </summary>
    Public Sub WriteSetting(ByVal key As String, ByVal value As Object)
        Try
            Select Case key
                Case "Language"
                    If value <> My.Settings.Language Then
                        My.Settings.Language = value
                        ChangeLangue()
                        Return
                    End If
                Case "DisplayNotifications" : DisplayNotifications = value
                Case "ShowStatusbar"
                    My.Settings.ShowStatusbar = value
                    If value AndAlso Not StatusBar.Visible Then StatusBar.Visible = True
            End Select
            My.Settings.PropertyValues(key).PropertyValue = value
        Catch
        End Try
    End Sub

#End Region

#Region "Notifications"

    ''' <summary>
    ''' Brings the window back from the tray; the icon is hidden again unless notifications are on.
    ''' </summary>
    Private Sub ActivateApp()
        If Not Visible Then
            Visible = True
            If Not DisplayNotifications Then NotifyIcon1.Visible = False
        End If
        Me.WindowState = My.Settings.PrevState
        Activate()
    End Sub

    Private Sub NotifyIcon1_BalloonTipClicked(sender As Object, e As System.EventArgs) Handles NotifyIcon1.BalloonTipClicked
        ActivateApp()
    End Sub

    Private Sub NotifyIcon1_Click(sender As Object, e As System.EventArgs) Handles NotifyIcon1.Click
        ActivateApp()
    End Sub

    Private Sub ShowNotification(Msg As String, Icone As ToolTipIcon, Optional Force As Boolean = False)
        ' Force shows the balloon regardless; otherwise it appears only when notifications are on
        ' and the window lacks focus.
        If Force OrElse (DisplayNotifications AndAlso Not HasFocus) Then
            NotifyIcon1.ShowBalloonTip(5000, "Cynevex", Msg, Icone)
        End If
    End Sub

    Public Sub Connected()
        NotifyIcon1.Icon = My.Resources.online
    End Sub

    Public Sub Disconnected()
        NotifyIcon1.Icon = My.Resources.offline
        ShowNotification(My.Settings.Disconnected(IdLangue), ToolTipIcon.Warning)
    End Sub

    Public Sub Invite(Demandeur As String)
        ShowNotification(String.Format(My.Settings.Invite(IdLangue), Demandeur), ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Splits at the first colon: nick: hello gives the title nick: and the text hello, skipping
    ''' the character after the colon.
    ''' </summary>
    Public Sub GetPV(Msg As String)
        Dim PosDu = Msg.IndexOf(":")
        Dim Nom = Msg.Substring(0, PosDu + 1)
        Dim MsgPV = Msg.Substring(PosDu + 2)
        ShowNotification(Nom + vbCrLf + MsgPV, ToolTipIcon.Info)
    End Sub

#End Region

#Region "Verification de mot"

    ''' <summary>
    ''' Accept and Reject colour the box and set the verdict image; Reset clears the word, the image
    ''' and the colour. SelectAll lets the next typed word replace the old one.
    ''' </summary>
    Public Sub ValidateCheckWord(Value As CheckEnum)
        Dim BImage As Image = Nothing
        Dim FColor As Color
        Select Case Value
            Case CheckEnum.Accept
                BImage = My.Resources.accept
                FColor = Color.Green
            Case CheckEnum.Reject
                BImage = My.Resources.reject
                FColor = Color.Red
            Case CheckEnum.Reset
                txtCheck.Text = ""
                FColor = Color.White
        End Select
        lblImgCheck.Image = BImage
        With txtCheck
            .BackColor = FColor
            .SelectAll()
        End With
    End Sub

    ''' <summary>
    ''' result is converted to Boolean; True gives Accept, False gives Reject.
    ''' </summary>
    Public Sub CheckWord(result)
        ValidateCheckWord(If(result, CheckEnum.Accept, CheckEnum.Reject))
    End Sub

    Private Sub txtCheck_LostFocus(sender As Object, e As System.EventArgs) Handles txtCheck.LostFocus
        ValidateCheckWord(CheckEnum.Reset)
    End Sub

    ''' <summary>
    ''' Any key clears the last verdict; Enter sends the lowercased word only when it has at least
    ''' two characters.
    ''' </summary>
    Private Sub txtCheck_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCheck.KeyDown
        lblImgCheck.Image = Nothing
        With txtCheck
            .BackColor = Color.White
            If e.KeyCode = Keys.Enter AndAlso .TextLength > 1 Then OOExec("CheckWord", .Text.ToLower)
        End With
    End Sub

#End Region

#Region "Recherche de definition"

    ''' <summary>
    ''' Each lookup gets its own client, and the word travels as UserState so the answer names it;
    ''' LangueSolo picks the definition page and the ticks keep the address unique.
    ''' </summary>
    Public Sub GetDef(Word As String)
        Dim WC As New WebClient
        AddHandler WC.DownloadStringCompleted, AddressOf DefClient_DownloadStringCompleted
        WC.DownloadStringAsync(New Uri(String.Format("http://dictionary.example/Querydef_{0}.php?mot={1}&{2}", LangueSolo, Word, Now.Ticks)), Word)
    End Sub

    Private Sub DefClient_DownloadStringCompleted(sender As Object, e As DownloadStringCompletedEventArgs)
        RemoveHandler DirectCast(sender, WebClient).DownloadStringCompleted, AddressOf DefClient_DownloadStringCompleted
        Dim Definition As String
        If e.Error Is Nothing Then
            Dim Res = e.Result
            ' Text from the marker on, plus the two characters before it, is dropped; a result of
            ' 800 characters or more, or a failed request, is sent as -1.
            Dim PosCR = Res.IndexOf("<!-- ")
            If PosCR > 1 Then Res = Res.Substring(0, PosCR - 2)
            If Res.Length >= 800 Then Res = -1
            Definition = Res
        Else
            Definition = -1
        End If
        OOExec("GetDef", e.UserState, Definition)
    End Sub

#End Region

#Region "Démarrage solo"

    ''' <summary>
    ''' An empty language means a solo game on the current page; otherwise the home page of that
    ''' language is opened with autostart.
    ''' </summary>
    Public Sub EnterRoom(lng As String)
        If lng = "" Then
            Loc = LocEnum.SingleGame
        Else
            GoHome(lng)
        End If
    End Sub

    ''' <summary>
    ''' The options are shown once ever, on the first solo game entered.
    ''' </summary>
    Public Sub RoomEntered(lng As String)
        LangueSolo = lng
        ShowCheck(True)
        If Not My.Settings.OptionsOK Then
            My.Settings.OptionsOK = True
            OOExec("ShowOptions", True)
        End If
    End Sub

#End Region

#Region "Vérification des mises à jour"

    ''' <summary>
    ''' NoNewVersionMsg travels as UserState: True also reports when the version is current. It
    ''' reads BaseURL, so SetBaseUrl must run first.
    ''' </summary>
    Public Sub CheckUpdate(NoNewVersionMsg As Boolean)
        Dim VersionClient As New WebClient
        AddHandler VersionClient.DownloadStringCompleted, AddressOf VersionClient_DownloadStringCompleted
        VersionClient.DownloadStringAsync(New Uri(BaseURL & "/jeu/UIVersion.txt?" & Now.Ticks), NoNewVersionMsg)
    End Sub

    Private Sub VersionClient_DownloadStringCompleted(sender As Object, e As DownloadStringCompletedEventArgs)
        RemoveHandler DirectCast(sender, WebClient).DownloadStringCompleted, AddressOf VersionClient_DownloadStringCompleted
        ' A failed check shows nothing.
        If e.Error Is Nothing Then
            If VersionToNum(e.Result) > VersionToNum(Application.ProductVersion) Then
                Dim Msg = LnString(My.Settings.UpdateAlert, e.Result, vbLf)
                If KryptonMessageBox.Show(Msg, "Cynevex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then DownloadUpdate()
            ElseIf e.UserState Then
                KryptonMessageBox.Show(LnString(My.Settings.VersionOK), "Cynevex", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 1.2.3 gives 1000000 + 20000 + 300 = 1020300; at least three fields are needed and a fourth
    ''' is ignored.
    ''' </summary>
    Private Function VersionToNum(Version As String) As Integer
        Dim Parts = Version.Split("."c)
        Return Parts(2) * 100 + Parts(1) * 10000 + Parts(0) * 1000000
    End Function

    ''' <summary>
    ''' Only a completed download launches the installer; End then stops the program at once.
    ''' </summary>
    Private Sub DownloadUpdate()
        Dim Dial As New dialDownload
        If Dial.ShowDialog(Me) = DialogResult.OK Then
            KryptonMessageBox.Show(LnString(My.Settings.DownloadOK, vbLf), "Cynevex", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Process.Start(Dial.ExeFile, "/closeapplications")
            End
        End If
    End Sub

#End Region

#Region "Raccourcis clavier"

    ''' <summary>
    ''' The page passes False while its options panel is open.
    ''' </summary>
    Public Sub EnableOptions(value As Boolean)
        OptionsShown = Not value
    End Sub

    ''' <summary>
    ''' Reached by Ctrl+F or F3; focus moves only while the check items are shown.
    ''' </summary>
    Protected Overrides Sub SearchWord()
        With txtCheck
            If .Visible Then .Focus()
        End With
    End Sub

    ''' <summary>
    ''' F1 and the help button both ask the page for its help.
    ''' </summary>
    Protected Overrides Sub ShowHelp()
        OOExec("ShowHelp")
    End Sub

#End Region

End Class
