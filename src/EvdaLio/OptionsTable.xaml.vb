' Builds the table-options panel whose constructor fills the chrono, bot rating and bot speed
' lists and loads each value from AppSettings. The control is its own DataContext, so every setter
' raises PropertyChanged for the bound controls, and some setters also announce dependent flags
' such as NoVidageFirstEnabled. Save copies the values onto Lobby.ActiveTable when one exists and
' then writes them to AppSettings. saveOption, called through IVisibilityTarget, is the entry
' point for saving.
Imports System.ComponentModel
Imports System.Windows.Controls

Public Class OptionsTable : Inherits UserControl
Implements IVisibilityTarget, INotifyPropertyChanged
    Sub New()
        Me.DataContext = Me
        InitializeComponent()
        ' Chrono choices start at 15 seconds and grow in 5-second steps; ToString gives "hh:mm:ss"
        ' and Substring(3) keeps "mm:ss". Inserting at index 0 leaves the list descending: the
        ' first entry, "00:15", ends at the bottom, and the 117th, 15 + 116×5 = 595 s, shows as
        ' "09:55" at the top.
        Dim Tc As New TimeSpan(0, 0, 15)
        Dim t1sec As New TimeSpan(0, 0, 5)
        With UpdChrono.Items
            For i As Integer = 1 To 117
                .Insert(0, Tc.ToString.Substring(3))
                Tc = Tc.Add(t1sec)
            Next
        End With
        _botcote = CStr(AppSettings.GetOrAddSetting(AppSettings.BotCoteKey, Nothing))
        With cbxBotCote.Items
            ' Offers 19 ratings from 3000 down to 1200 in steps of 100, stored as strings because
            ' BotCote is a string; Save turns it back into an Integer with CInt.
            For i As Integer = 3000 To 1200 Step -100
                .Add(CStr(i))
            Next
        End With
        With cbxBotSpeed.Items
            ' Speed labels come from one resource string split on '|', one item per label.
            For Each itm As String In My.Resources.Strings.GameOptionsBotSpeeds.Split("|"c)
                .Add(itm)
            Next
        End With
        BotSpeed = CInt(AppSettings.GetOrAddSetting(AppSettings.BotSpeedKey, 2))


        PlayerName = CStr(AppSettings.GetOrAddSetting(AppSettings.PlayerNameKey, Nothing))
        ' CInt and CBool turn a Nothing value into 0 and False, so these conversions yield zero
        ' defaults when nothing is stored.
        Score = CInt(AppSettings.GetOrAddSetting(AppSettings.PointsKey, Nothing))
        Chrono = CStr(AppSettings.GetOrAddSetting(AppSettings.MaxChronoKey, Nothing))
        _avecS = CBool(AppSettings.GetOrAddSetting(AppSettings.AvecSKey, Nothing))
        _vidage = CBool(AppSettings.GetOrAddSetting(AppSettings.VidageKey, Nothing))
        _novidagefirst = AppSettings.GetOrAddSetting(AppSettings.NoVidageFirstKey, Nothing)
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Établissement du statut activé/désactivé de façon globale ou individuelle"
    Private _isLoaded As Boolean
    Public Function IsLoaded() As Boolean
        Return _isLoaded
    End Function
    ''' <summary>
    ''' Implements IVisibilityTarget.refreshOption under another name; it only records the flag that
    ''' IsLoaded returns.
    ''' </summary>
    Public Sub SetLoaded(ByVal value As Boolean) Implements IVisibilityTarget.refreshOption
        _isLoaded = value
    End Sub
    Private Sub OptionsTable_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetLoaded(True)
    End Sub
    Private _optEnabled As Boolean = True
    ''' <summary>Établit si la fenêtre est activée de façon globale.
    ''' <para>Les états individuels des fonctionnalités doivent obligatoirement être également consultés.</para></summary>
    Public Property OptEnabled As Boolean
        Get
            Return _optEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Besides OptEnabled itself, change notices go out for the dependent enabled flags so
            ' their bindings re-read them when the global state flips.
            _optEnabled = value
            NotifyPropertyChanged("VidageEnabled")
            NotifyPropertyChanged("NoVidageFirstEnabled")
            NotifyPropertyChanged("BotCoteEnabled")
            NotifyPropertyChanged("OptEnabled")
        End Set
    End Property
    Private _vidageEnabled As Boolean
    ''' <summary>
    ''' True only when both the individual flag set by SetActive and the global OptEnabled are True.
    ''' </summary>
    Public Function IsActive() As Boolean
        If _vidageEnabled = False OrElse OptEnabled = False Then Return False
        Return True
    End Function
    Public Sub SetActive(ByVal value As Boolean)
        _vidageEnabled = value
        NotifyPropertyChanged("NoVidageFirstEnabled")
    End Sub
    Public ReadOnly Property NoVidageFirstEnabled() As Boolean
        Get
            ' Enabled only when the panel is globally enabled and Vidage is checked; OptEnabled
            ' True with Vidage False gives False.
            If OptEnabled = False OrElse Vidage = False Then Return False
            Return True
        End Get
    End Property
#End Region
#Region "Espace central"
    Private _nom As String
    Public Property PlayerName As String
        Get
            Return _nom
        End Get
        Set(ByVal value As String)
            _nom = value
            NotifyPropertyChanged("PlayerName")
        End Set
    End Property
    Private _score As Integer
    Public Property Score As Integer
        Get
            Return _score
        End Get
        Set(ByVal value As Integer)
            _score = value
            NotifyPropertyChanged("Score")
        End Set
    End Property
    Private _chrono As String
    Public Property Chrono As String
        Get
            Return _chrono
        End Get
        Set(ByVal value As String)
            _chrono = value
            NotifyPropertyChanged("Chrono")
        End Set
    End Property
    Private _avecS As Boolean
    Public Property AvecS As Boolean
        Get
            Return _avecS
        End Get
        Set(ByVal value As Boolean)
            _avecS = value
            NotifyPropertyChanged("AvecS")
        End Set
    End Property
#End Region
#Region "Droite"
    Private _vidage As Boolean
    Public Property Vidage As Boolean
        Get
            Return _vidage
        End Get
        Set(ByVal value As Boolean)
            _vidage = value
            NotifyPropertyChanged("Vidage")
            ' NoVidageFirstEnabled is computed from Vidage, so it must be re-announced whenever
            ' Vidage changes.
            NotifyPropertyChanged("NoVidageFirstEnabled")
        End Set
    End Property
    Private _novidagefirst As Boolean
    Public Property NoVidageFirst As Boolean
        Get
            Return _novidagefirst
        End Get
        Set(ByVal value As Boolean)
            _novidagefirst = value
            NotifyPropertyChanged("NoVidageFirst")
        End Set
    End Property
    Private _showPoints As Boolean
    Public Function ShowPoints() As Boolean
        Return _showPoints
    End Function
    Public Sub SetShowPoints(ByVal value As Boolean)
        _showPoints = value
        ' The property name reported is loaded from EncryptedResources rather than written inline.
        NotifyPropertyChanged(EncryptedResources.LoadString(-2087665283))
    End Sub
    Private _showTimer As Boolean
    Public Function ShowTimer() As Boolean
        Return _showTimer
    End Function
    Public Sub SetShowTimer(ByVal value As Boolean)
        _showTimer = value
        NotifyPropertyChanged(EncryptedResources.LoadString(-2087665395))
    End Sub
    Private _botcote As String
    Public Property BotCote As String
        Get
            Return _botcote
        End Get
        Set(ByVal value As String)
            _botcote = value
            NotifyPropertyChanged("BotCote")
        End Set
    End Property
    Private _botSpeed As Integer
    Public Property BotSpeed As Integer
        Get
            Return _botSpeed
        End Get
        Set(ByVal value As Integer)
            _botSpeed = value
            NotifyPropertyChanged("BotSpeed")
        End Set
    End Property
#End Region


    Public Sub Save()
        ' The active table, if any, receives the new values at once; the settings below are
        ' written either way.
        If Lobby.ActiveTable IsNot Nothing Then
            With Lobby.ActiveTable
                .SetTableName(PlayerName)
                .Points = Score
                .Chrono = Chrono
                .MaxChronoStr = Chrono
                ' Chrono holds "mm:ss", so prefixing "00:" gives an "hh:mm:ss" string; "09:55"
                ' parses to 9 minutes 55 seconds.
                ._maxChronoSpan = TimeSpan.Parse("00:" & Chrono)
                .AvecS = AvecS
                .Vidage = Vidage
                .NoVidageFirst = NoVidageFirst

                ' BotCote must hold an integer string, as the list items do, for CInt to succeed;
                ' it is assigned before RefreshBotCote so the refresh uses the new value.
                .BotCote = CInt(BotCote)

                .RefreshBotCote()
            End With
        End If

        AppSettings.SetSetting(AppSettings.PlayerNameKey, PlayerName)
        AppSettings.SetSetting(AppSettings.PointsKey, Score)
        AppSettings.SetSetting(AppSettings.MaxChronoKey, Chrono)
        AppSettings.SetSetting(AppSettings.AvecSKey, AvecS)
        AppSettings.SetSetting(AppSettings.VidageKey, Vidage)
        AppSettings.SetSetting(AppSettings.NoVidageFirstKey, NoVidageFirst)
        AppSettings.SetSetting(AppSettings.BotCoteKey, BotCote)
        AppSettings.SetSetting(AppSettings.BotSpeedKey, BotSpeed)
    End Sub

    ''' <summary>
    ''' Stores the panel's choices when the Options window is validated.
    ''' </summary>
    Public Function saveOption() As Boolean Implements IVisibilityTarget.saveOption
        ' Reports success whenever Save returns without an exception.
        Save()
        Return True
    End Function

    Public Sub Refresh() Implements IVisibilityTarget.Refresh
    End Sub

    Private Sub NotifyPropertyChanged(ByVal nom As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(nom))
    End Sub
End Class
