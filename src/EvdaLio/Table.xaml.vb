' Hosts one game table for a four-seat word game: it keeps the game settings in AppSettings,
' raises PropertyChanged for the XAML bindings, and tracks seats, turns, scores and a one-second
' turn clock. A game starts when InitStartPartie picks a random active seat and sets Started.
' StartTurn then restarts the clock and either enables input for seat 0 or runs the robot path:
' the solver on a BackgroundWorker, then PlayBotMove, then dtRobotValide, then SubmitTurn.
' FinishTurn scores a played word and either ends the game through ComputeWinner or moves to the
' next active seat. AdvanceTurn records passes. All turn methods share _currentPlayer, the
' pass-tracking pair and _chronoRemaining.
Imports Microsoft.VisualBasic.DateAndTime
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Data
Imports System.Windows.Threading
Imports System.Windows.Browser
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging
Imports System.Globalization
Imports System.Windows.Media
Partial Public NotInheritable Class Table
    Inherits UserControl
    Implements INotifyPropertyChanged
#Region "Declaration de variables"
    Protected _isInitialized As Boolean
    Private _chronoRunning As Boolean
    Private tChrono As New DispatcherTimer
    ''' <summary>
    ''' Confirmation dialog created by btnQuitter_Click when a game is running; its Closed handler
    ''' is attached by hand and removed again in dlgQuitterTable_Closed.
    ''' </summary>
    Private WithEvents dlgQuitterTable As QuitterTable
    ''' <summary>
    ''' Time left in the current turn. BeginTurn resets it and OnChronoTick lowers it by
    ''' unitTimeChrono under _timerLock.
    ''' </summary>
    Public _chronoRemaining As New TimeSpan
    ''' <summary>
    ''' Full length of a turn, parsed from a resource prefix followed by MaxChronoStr in the
    ''' constructor and in ApplySettings; BeginTurn copies it into _chronoRemaining.
    ''' </summary>
    Public _maxChronoSpan As TimeSpan
    ''' <summary>
    ''' Contient le delai (toujours 1 sec) entre deux ticks du timer
    ''' </summary>
    ''' <remarks></remarks>
    Private unitTimeChrono As New TimeSpan(0, 0, 1)
    ''' <summary>
    ''' Backing field of Started.
    ''' </summary>
    Private mStarted As Boolean
    ''' <summary>
    ''' Indique si le vidage est active
    ''' </summary>
    ''' <remarks></remarks>
    Private VidageFlag As Boolean
    ''' <summary>
    ''' True only while cell labels are applied, that is, while both NoVidageFirst and Vidage were
    ''' on at the last setter call that changed state.
    ''' </summary>
    Private NoVidageFirstFlag As Boolean
    Private AvecSFlag As Boolean
    Private ChronoFlag As Integer
    ''' <summary>
    ''' When True, the next Actif = True clears it and skips the turn sound once.
    ''' </summary>
    Private RestartTimerFlag As Boolean
    Public _chronoDisplay As String
    Private _hostPlayer As Joueur
    ''' <summary>
    ''' Les joueurs participant, rangés par ordre des positions
    ''' </summary>
    ''' <remarks></remarks>
    Friend _players(3) As Joueur
    ''' <summary>
    ''' Set through SetRoundIndex; the value zero also marks the round as pending.
    ''' </summary>
    Private _roundIndex As Integer
    Private _pendingRound As Boolean
    ''' <summary>
    ''' Index du premier joueur, -1 si pas commence
    ''' </summary>
    ''' <remarks></remarks>
    Protected _startingPlayer As Integer = -1
    ''' <summary>
    ''' Counts nothing in the members below.
    ''' </summary>
    Private NbUserEvents As Integer = 0
    Public _scoreBase As Integer
    Private mActif As Boolean
    ''' <summary>
    ''' Seat index 0 to 3 whose turn it is. StartTurn gives input only to seat 0 and sends every
    ''' other seat down the robot solver path.
    ''' </summary>
    Public _currentPlayer As Integer
    ''' <summary>
    ''' Number of seats that have been given a name through SetPlayerName; drives Quota before the
    ''' game starts.
    ''' </summary>
    Private _quotaCount As Integer
    Private QuotaFlag As Boolean
    ''' <summary>
    ''' Set by ComputeWinner each time it is called, even when _finished makes it return early.
    ''' </summary>
    Public _endRequested As Boolean
    ''' <summary>
    ''' One-second turn clock. OnChronoTick is attached through Handles and detached by
    ''' UnsubscribeChronoTick.
    ''' </summary>
    Protected WithEvents DtChrono As New DispatcherTimer
    Friend _pendingReset As Boolean
    ''' <summary>
    ''' Piece the human is dragging. On timeout, OnChronoTick puts it back at its origin before
    ''' submitting.
    ''' </summary>
    Friend _selectedPiece As Piece
    ''' <summary>
    ''' Pass tracking. Set by the first pass after a played word and cleared by any played word or
    ''' by a completed round of passes.
    ''' </summary>
    Friend _waitingForSecondClick As Boolean
    ''' <summary>
    ''' Seat that made the first pass of the current pass streak, or -1 when there is none.
    ''' </summary>
    Friend _firstClickedPlayer As Integer = -1
    Private _robotBusy As Boolean = False
    ''' <summary>
    ''' When True, ComputeWinner with compareTop False calls a draw if all named seats total zero
    ''' points.
    ''' </summary>
    Public _tieBreakEnabled As Boolean
    ''' <summary>
    ''' When True, ComputeWinner stops the clock but shows no result dialog.
    ''' </summary>
    Public _finished As Boolean
    Private mChrono As String
    Private mStatusText As String
    Private _auxFlag As Boolean
    Private _extraFlag As Boolean
    Private _lastWinner As String
    Private _resultDialog As Resultat
    ''' <summary>
    ''' Chat row height as a fraction of GridLeft's height. The default is 0.2; it is saved when the
    ''' splitter is released and applied on Loaded.
    ''' </summary>
    Private CoeffHauteurRow As Double
    ''' <summary>
    ''' Background colour for each seat, indexed by Joueur.Pos. The clock blink and
    ''' ResetPlayerColors compare against these values.
    ''' </summary>
    Private BgColors(3) As Color
    Public WithEvents DlgOptions As Options
    ''' <summary>
    ''' Interval dtRobotPlay uses when a calculation was flagged through _calcPending.
    ''' </summary>
    Private _pauseInterval As TimeSpan
    ''' <summary>
    ''' Minimum time a robot turn appears to think, taken from the bot speed setting by
    ''' PrepareBotTurn.
    ''' </summary>
    Private _robotDelay As TimeSpan
    ''' <summary>
    ''' Created lazily by PrepareBotTurn and reused for every later robot turn.
    ''' </summary>
    Public _solver As WordGrid
    ''' <summary>
    ''' Runs _solver.RunSearch off the UI thread. Its completion handler decides when the move is
    ''' placed.
    ''' </summary>
    Public WithEvents Calculator As New BackgroundWorker
    Public Shared _calcPending As Boolean
    Private WithEvents dtRobotPlay As New DispatcherTimer
    Private WithEvents dtRobotValide As New DispatcherTimer
    ''' <summary>
    ''' Start of the current solver run. It is used for total timing and for the think-time delay.
    ''' </summary>
    Private _calcStart As DateTime
    ''' <summary>
    ''' Sum of the elapsed time of every completed solver run, across all tables.
    ''' </summary>
    Public Shared _totalCalcTime As TimeSpan
    Public Shared _totalCalcLimit As TimeSpan
    ''' <summary>
    ''' Incremented by StartSolver for each solver run started.
    ''' </summary>
    Public Shared _calcRunCount As Integer
    Private Shared _syncLock As New Object
    ''' <summary>
    ''' Shared lock for the decrement of _chronoRemaining in OnChronoTick.
    ''' </summary>
    Public Shared _timerLock As New Object
#End Region
    Public Sub New()
        ' DataContext is set before InitializeComponent, so bindings in the loaded XAML resolve
        ' against this table's properties.
        Me.DataContext = Me
        InitializeComponent()
        ' Only posts a notice to the chat; table setup goes on whether or not the robot dictionary
        ' is ready.
        If Not Lobby.IsRobotDictReady() Then
            TchatTable.AppendStyled(My.Resources.Strings.RobotDictLoading, False, False, False, Nothing)
        End If
        ' Gives the board and the rack a back-reference so their events can call into this table.
        PlayGrid.GameTable = Me
        Rack.Board = Me
        Rack.SetValue(Grid.ColumnSpanProperty, 2)
        ' stocker les joueurs
        _players(0) = Joueur1
        _players(1) = Joueur2
        _players(2) = Joueur3
        _players(3) = Joueur4
        ' All seats start inactive; SetPlayerName activates a seat when it gets a name.
        For Each aP As Joueur In _players
            aP.SetActive(False)
        Next
        ' Robot seats 1 to 3 get a checkbox label made of a resource prefix and the seat number,
        ' for example the prefix followed by 2 for seat 2.
        For i As Integer = 1 To 3
            CType(Me._players(i).RobotCheckBox, ContentControl).Content = EncryptedResources.LoadString(-2087661087) & i
        Next
        DtChrono.Interval = unitTimeChrono
        ' Restores the chat-to-board height ratio, default 0.2; RestoreSplitterPosition applies it
        ' after layout.
        CoeffHauteurRow = CDbl(AppSettings.GetOrAddSetting(AppSettings.CoeffHauteurRowKey, 0.2))
        Me.BgColors(0) = Color.FromArgb(255, 200, 0, 0)
        Me.BgColors(1) = Color.FromArgb(255, 0, 100, 0)
        Me.BgColors(2) = Color.FromArgb(255, 0, 0, 151)
        Me.BgColors(3) = Color.FromArgb(255, 255, 183, 0)
        ' Seat 0 takes the saved player name. SetPlayerName also activates it and raises the quota
        ' count to 1.
        SetPlayerName(CStr(AppSettings.GetOrAddSetting(AppSettings.PlayerNameKey, EncryptedResources.LoadString(-2087662728))), 0)
        ' The handler is attached after SelectedItem is set, so the initial selection does not
        ' reach CbxCote_SelectionChanged.
        For Each aJoueur As Joueur In _players.Skip(1)
            CType(aJoueur.CoteComboBox, Selector).SelectedItem = CStr(BotCote)
            AddHandler CType(aJoueur.CoteComboBox, Selector).SelectionChanged, AddressOf aJoueur.CbxCote_SelectionChanged
        Next
        ' MaxChronoStr must parse as a TimeSpan once the prefix is added, or construction throws
        ' FormatException.
        _maxChronoSpan = TimeSpan.Parse(EncryptedResources.LoadString(-2087665356) & MaxChronoStr)
        ' Each property is assigned its own stored value so that its setter runs: the S image,
        ' board tiles, bonus colours and cell labels then match the saved settings. NoVidageFirst
        ' is applied only when Vidage is on.
        AvecS = AvecS
        Vidage = Vidage
        If Vidage Then NoVidageFirst = NoVidageFirst
        With Rack
            ' Six command pieces fill rack slots 0 to 5 and are locked so they cannot be played.
            ' The Started setter removes them from the same slots.
            Dim cmds As String() = {EncryptedResources.LoadString(-2087662841), _
                                    EncryptedResources.LoadString(-2087662833), _
                                    EncryptedResources.LoadString(-2087662825), _
                                    EncryptedResources.LoadString(-2087662817), _
                                    EncryptedResources.LoadString(-2087662311), _
                                    EncryptedResources.LoadString(-2087661298)}
            For i As Integer = 0 To 5
                .AddPiece(cmds(i), i, True).SetLocked(True)
            Next
        End With
    End Sub
#Region "Gestion du data binding"
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
        Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every property in this class reports its name through this method; several setters raise two
    ''' names so dependent bindings refresh too.
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region
#Region "Initialisation de la table"
    ''' <summary>
    ''' Detaches the clock handler so later ticks no longer update this table; btnQuitter_Click
    ''' calls it before ClearBoard.
    ''' </summary>
    Public Sub UnsubscribeChronoTick()
        RemoveHandler DtChrono.Tick, AddressOf OnChronoTick
    End Sub

    Public Sub ClearBoard()
        ' DataContext is dropped first, so bindings detach before the controls they feed are
        ' emptied from the tree.
        Me.DataContext = Nothing
        PlayGrid.ClearBoard()
        Rack.ClearRack()
        For Each aP As Joueur In _players
            aP.RefreshView()
        Next
        btnCommencer.Content = Nothing
        btnOptions.Content = Nothing
        btnQuitter.Content = Nothing
        btnValider.Content = Nothing
        GridCmd.Children.Clear()
        gridJoueurs.Children.Clear()
        GridOptions.Children.Clear()
        GridParticipants.Children.Clear()
        ConteneurChevalet.Children.Clear()
        GridJeu.Children.Clear()
        MainGrid.Children.Clear()
        LayoutRoot.Child = Nothing
    End Sub

    ''' <summary>
    ''' uriFormat holds a {0} placeholder that receives onName when isOn is True and offName
    ''' otherwise; the result may be relative or absolute.
    ''' </summary>
    Private Sub UpdateSImage(ByVal img As Image, ByVal isOn As Boolean, ByVal uriFormat As String, _
                             ByVal onName As String, ByVal offName As String)
        Dim path As String = String.Format(uriFormat, If(isOn, onName, offName))
        img.Source = New BitmapImage(New Uri(path, UriKind.RelativeOrAbsolute))
    End Sub

    Private Function GetChronoText() As String
        Return mChrono
    End Function

    Private Sub SetChronoText(ByVal value As String)
        mChrono = value
    End Sub

    Private Function GetStatusText() As String
        Return mStatusText
    End Function

    Private Sub SetStatusText(ByVal value As String)
        mStatusText = value
    End Sub

    Public Function GetAuxFlag() As Boolean
        Return _auxFlag
    End Function

    Public Sub SetAuxFlag(ByVal value As Boolean)
        _auxFlag = value
    End Sub

    Public Function GetExtraFlag() As Boolean
        Return _extraFlag
    End Function

    Public Sub SetExtraFlag(ByVal value As Boolean)
        _extraFlag = value
    End Sub

    ''' <summary>
    ''' Reads the same setting key as the constructor, so the table name and seat 0's name share one
    ''' stored value.
    ''' </summary>
    Public Function GetTableName() As String
        Return CStr(AppSettings.GetOrAddSetting(AppSettings.PlayerNameKey, EncryptedResources.LoadString(-2087662728)))
    End Function

    ''' <summary>
    ''' Persists the name, shows it on seat 0 and notifies the binding.
    ''' </summary>
    Public Sub SetTableName(ByVal value As String)
        AppSettings.SetSetting(AppSettings.PlayerNameKey, value)
        Joueur1.PlayerName = value
        OnPropertyChanged(EncryptedResources.LoadString(-2087662502))
    End Sub

    Public Property Points() As Integer
        Get
            ' Target score, default 40. FinishTurn ends the game once any named seat reaches it.
            Return CInt(AppSettings.GetOrAddSetting(AppSettings.PointsKey, 40))
        End Get
        Set(ByVal value As Integer)
            AppSettings.SetSetting(AppSettings.PointsKey, value)
            OnPropertyChanged(EncryptedResources.LoadString(-2087662150))
            OnPropertyChanged(EncryptedResources.LoadString(-2087662809))
        End Set
    End Property

    ''' <summary>
    ''' Clock text shown on the table. It is always the mm:ss part of a TimeSpan string, for example
    ''' "01:30" from "00:01:30".
    ''' </summary>
    Public Property Chrono() As String
        Get
            Return GetChronoText()
        End Get
        Set(ByVal value As String)
            SetChronoText(value)
            OnPropertyChanged(EncryptedResources.LoadString(-2087657956))
            OnPropertyChanged(EncryptedResources.LoadString(-2087662789))
        End Set
    End Property

    ''' <summary>
    ''' Stored turn length. BeginTurn shows it as the starting clock text and the parsers above turn
    ''' it into _maxChronoSpan.
    ''' </summary>
    Public Property MaxChronoStr() As String
        Get
            Return CStr(AppSettings.GetOrAddSetting(AppSettings.MaxChronoKey, EncryptedResources.LoadString(-2087662641)))
        End Get
        Set(ByVal value As String)
            AppSettings.SetSetting(AppSettings.MaxChronoKey, value)
            OnPropertyChanged(EncryptedResources.LoadString(-2087662519))
        End Set
    End Property

    Public Property AvecS() As Boolean
        Get
            Return CBool(AppSettings.GetOrAddSetting(AppSettings.AvecSKey, False))
        End Get
        Set(ByVal value As Boolean)
            AppSettings.SetSetting(AppSettings.AvecSKey, value)
            UpdateSImage(ImgOptionS, value, EncryptedResources.LoadString(-2087662629), EncryptedResources.LoadString(-2087662604), _
            EncryptedResources.LoadString(-2087662719))
            OnPropertyChanged(EncryptedResources.LoadString(-2087665315))
            OnPropertyChanged(EncryptedResources.LoadString(-2087662710))
        End Set
    End Property

    ''' <summary>
    ''' The setter saves the value, shows or hides board tiles and pushes the value to every seat.
    ''' </summary>
    Public Property Vidage() As Boolean
        Get
            Return CBool(AppSettings.GetOrAddSetting(AppSettings.VidageKey, False))
        End Get
        Set(ByVal value As Boolean)
            AppSettings.SetSetting(AppSettings.VidageKey, value)
            PlayGrid.ShowTiles = value
            For Each aP As Joueur In _players
                aP.Vidage = value
            Next
            ' Bonus squares are recoloured only when the value differs from the last one applied.
            ' VidageFlag starts False, so an initial False does not recolour but an initial True
            ' does.
            If VidageFlag <> value Then PlayGrid.ColorBonusSquares()
            Me.VidageFlag = value
        End Set
    End Property

    Public Property NoVidageFirst() As Boolean
        Get
            Return CBool(AppSettings.GetOrAddSetting(AppSettings.NoVidageFirstKey, False))
        End Get
        Set(ByVal value As Boolean)
            ' Not binds tighter than AndAlso, and OrElse is evaluated last. The flag keeps whether
            ' the labels were applied (value and Vidage both on), so the block runs when that
            ' differs from value, and also when True is set while Vidage is off, so the board state
            ' follows Vidage even without a change.
            If value <> NoVidageFirstFlag OrElse Not Vidage AndAlso value <> False Then
                NoVidageFirstFlag = value AndAlso Vidage
                AppSettings.SetSetting(AppSettings.NoVidageFirstKey, value)
                PlayGrid.HasPendingRemoval = value AndAlso Vidage
                If value AndAlso Vidage Then
                    PlayGrid.AddCellLabels()
                Else
                    PlayGrid.RemoveCellLabels()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Initialise les parametres de jeu
    ''' </summary>
    ''' <param name="Pt">Nombre de points requis</param>
    ''' <param name="Ch">Chrono utilisé pour une partie</param>
    ''' <param name="SecAv">Indique si la securite des "S" est active</param>
    ''' <param name="VidAv">Indique si le vidage est utilisable</param>
    ''' <param name="VNo1st">Indique si les joueurs doivent d'abord épuiser leurs jetons avant d'entamer le vidage</param>
    ''' <param name="BE">Indique si le bonus a l'echange est utilisable</param>
    ''' <param name="TP">Indique si la régle des 3 pases est utilisable</param>
    ''' <remarks></remarks>
    Public Sub ApplySettings(ByVal Pt As Integer, ByVal Ch As String, ByVal SecAv As Boolean, _
                         ByVal VidAv As Boolean, ByVal VNo1st As Boolean, _
                         ByVal BE As Boolean, ByVal TP As Boolean, ByVal MxCh As Integer, ByVal Niveau As Integer)
        ' Order matters: Vidage is set before NoVidageFirst because the NoVidageFirst setter reads
        ' Vidage to decide whether labels go on.
        Points = Pt
        Chrono = Ch
        AvecS = SecAv
        Vidage = VidAv
        NoVidageFirst = VNo1st
        SetAuxFlag(BE)
        SetExtraFlag(TP)
        MaxChronoStr = Ch
        ' Initialiser le chrono de la table
        _maxChronoSpan = TimeSpan.Parse(EncryptedResources.LoadString(-2087665356) & Ch)
        AppSettings.SetSetting(AppSettings.BotSpeedKey, Niveau)
    End Sub

    Public Function GetRoundIndex() As Integer
        Return _roundIndex
    End Function

    ''' <summary>
    ''' Round 0 marks a pending round; any other index clears it.
    ''' </summary>
    Public Sub SetRoundIndex(ByVal value As Integer)
        _roundIndex = value
        SetPendingRound(value = 0)
    End Sub

    Public Function GetPendingRound() As Boolean
        Return _pendingRound
    End Function

    Public Sub SetPendingRound(ByVal value As Boolean)
        _pendingRound = value
    End Sub

    Protected Friend Sub EndRound()
        EndGame()
    End Sub

    ''' <summary>
    ''' Asks the lobby to refresh its table list.
    ''' </summary>
    Protected Sub UpdateLobbyState(ByVal value As Boolean)
        Lobby.Current.RequestTableRefresh()
    End Sub

    Private Sub cbxCote_Completed(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' The setter resets the score of each active seat, disables the start button and, when
    ''' starting, plays the start sound unless the round index equals the starting seat.
    ''' </summary>
    Public Property Started() As Boolean
        Get
            Return mStarted
        End Get
        Set(ByVal value As Boolean)
            mStarted = value
            For Each aP As Joueur In _players
                If aP.IsBotActive() Then
                    aP.Score = EncryptedResources.LoadString(-2087661306)
                End If
            Next
            btnCommencer.IsEnabled = False
            tChrono.Stop()
            If value AndAlso GetRoundIndex() <> _startingPlayer Then
                UiHelpers.RestartMedia(Lobby.Current.SndStart)
            End If
            ' On round 0 every seat refreshes two bound properties so its display starts clean.
            If value AndAlso GetRoundIndex() = 0 Then
                For Each aP As Joueur In _players
                    aP.NotifyPropertyChanged(EncryptedResources.LoadString(-2087661149))
                    aP.NotifyPropertyChanged(EncryptedResources.LoadString(-2087661168))
                Next
            End If
            ' Removes the six command pieces added in the constructor from slots 0 to 5. This runs
            ' whatever value is set.
            With Rack
                For i As Integer = 0 To 5
                    .RemovePiece(.FindPieceBySlot(i))
                Next
            End With
            OnPropertyChanged(EncryptedResources.LoadString(-2087662689))
        End Set
    End Property

    Public Function IsNotStarted() As Boolean
        Return Not Started
    End Function

    ''' <summary>
    ''' Setting Actif toggles board input for the local player. On activation it stops the previous
    ''' pass sound and plays the turn sound, unless RestartTimerFlag asks to skip it once.
    ''' </summary>
    Public Property Actif() As Boolean
        Get
            Return mActif
        End Get
        Set(ByVal value As Boolean)
            mActif = value
            If Not value Then
                PlayGrid.SetInputEnabled(False)
            Else
                PlayGrid.SetInputEnabled(True)
            End If
            Rack.SetAllPiecesEnabled(Not value)
            If value Then
                Lobby.Current.SndRate.Stop()
                If RestartTimerFlag Then
                    RestartTimerFlag = False
                Else
                    UiHelpers.RestartMedia(Lobby.Current.SndTour)
                End If
            End If
            OnPropertyChanged(EncryptedResources.LoadString(-2087662675))
        End Set
    End Property

    ''' <summary>
    ''' Raised in the binding whenever set; SetQuotaCount sets it only before the game starts.
    ''' </summary>
    Public Property Quota() As Boolean
        Get
            Return QuotaFlag
        End Get
        Set(ByVal value As Boolean)
            QuotaFlag = value
            OnPropertyChanged(EncryptedResources.LoadString(-2087662663))
        End Set
    End Property

    Public Function GetQuotaCount() As Integer
        Return _quotaCount
    End Function

    ''' <summary>
    ''' For example, naming a second seat raises the count to 2, so Quota becomes True; once the
    ''' game has started, Quota no longer changes.
    ''' </summary>
    Public Sub SetQuotaCount(ByVal value As Integer)
        _quotaCount = value
        If Not Started Then
            Quota = value > 1
        End If
    End Sub
#End Region
#Region "Gestion des parties"
    ''' <summary>
    ''' Scores a validated play for _currentPlayer. The board's committed words go to that seat's
    ''' word list, and an emptied board (HasEnded) adds the seat's bonus count and wipes every
    ''' active seat's words and bonus.
    ''' </summary>
    Friend Sub FinishTurn()
        Dim winnerName As String = String.Empty
        PlayGrid.CommitTurn()
        Lobby.Current.SndChrono.Stop()
        With _players(_currentPlayer)
            For Each aWord As String In PlayGrid.WordsFormed
                ._words.AddWord(aWord)
            Next
            If Not PlayGrid.HasEnded Then
                .RefreshWords()
                UiHelpers.RestartMedia(Lobby.Current.SndValide)
            End If
        End With
        If PlayGrid.HasEnded Then
            Lobby.Current.SndTour.Stop()
            UiHelpers.RestartMedia(Lobby.Current.SndVidage)
            With _players(_currentPlayer)
                .Score = CStr(UiHelpers.ParseIntOrZero(.Score) + PlayGrid.BonusCounts(_currentPlayer))
            End With
            For Each aP As Joueur In _players
                If aP.IsBotActive() Then
                    aP._words.Clear()
                    aP.RefreshWords()
                    aP.Bonus = String.Empty
                    PlayGrid.BonusCounts(aP.Pos) = 0
                End If
            Next
        End If
        ' TileCounts(4) is added to the current seat. Then each named seat loses its own
        ' TileCounts entry, so one board result can move all scores at once.
        _players(_currentPlayer).Score = CStr(CDbl(_players(_currentPlayer).Score) + PlayGrid.TileCounts(4))
        For i As Integer = 0 To 3
            With _players(i)
                If .PlayerName <> String.Empty Then
                    .Score = CStr(UiHelpers.ParseIntOrZero(.Score) - PlayGrid.TileCounts(i))
                    If Vidage AndAlso Not PlayGrid.HasEnded Then
                        .Bonus = CStr(PlayGrid.BonusCounts(i))
                    End If
                    ' winnerName only decides whether the game ends; ComputeWinner names the
                    ' top-scoring active seat itself. For example, with Points 40, seat 1 at 42
                    ' and seat 3 at 45, seat 3 is shown.
                    If UiHelpers.ParseIntOrZero(.Score) >= Points Then
                        winnerName = .PlayerName
                    End If
                End If
            End With
        Next
        If winnerName <> String.Empty Then
            ComputeWinner(winnerName, False)
            Return
        End If
        ' A word was played, so any pass streak is cleared before the turn moves on.
        _waitingForSecondClick = False
        _firstClickedPlayer = -1
        PlayGrid.HasEnded = False
        _currentPlayer = GetNextPlayer(_currentPlayer)
        ' Deferred to the dispatcher, so it runs after this handler returns. With 0 it asks the
        ' rack for tiles and never ends the game.
        Me.Dispatcher.BeginInvoke(Sub()
                                      ShowWinner(0)
                                  End Sub)
    End Sub

    ''' <summary>
    ''' Handles a pass: it announces it, with the seat name prefix for robot seats only, and moves
    ''' the turn on.
    ''' </summary>
    Protected Friend Sub AdvanceTurn()
        UiHelpers.RestartMedia(Lobby.Current.SndRate)
        TchatTable.AppendMessage(If(_currentPlayer <> 0, _players(_currentPlayer).PlayerName & EncryptedResources.LoadString(-2087663035), String.Empty) & _
                                 UiHelpers.SharedInstance.GetPassText(), False, BrushPalette.BorderBrush, FontWeights.Normal, False, False)
        Dim previousPlayer As Integer = _currentPlayer
        _currentPlayer = GetNextPlayer(previousPlayer)
        ' A full round of passes ends the game check. For example, with seats 0, 1 and 2 active,
        ' seat 0 passes and is recorded; seats 1 and 2 pass; the turn returns to seat 0, which
        ' matches the first passer, so ShowWinner(1) runs instead of StartTurn.
        If _waitingForSecondClick Then
            If _firstClickedPlayer = _currentPlayer Then
                _waitingForSecondClick = False
                _firstClickedPlayer = -1
                ShowWinner(1)
            Else
                StartTurn()
            End If
        Else
            _waitingForSecondClick = True
            _firstClickedPlayer = previousPlayer
            StartTurn()
        End If
    End Sub

    ''' <summary>
    ''' Stops the clock and restores colours, then blocks input before the board validates the play.
    ''' </summary>
    Friend Sub SubmitTurn()
        EndGame()
        Actif = False
        PlayGrid.ValidatePlay()
    End Sub

    ''' <summary>
    ''' value is -1 at game start, 0 after a played word and 1 after a full round of passes. Any
    ''' non-zero value draws with True and may end the game.
    ''' </summary>
    Protected Sub ShowWinner(ByVal value As Integer)
        Dim tiles As String = Rack.DrawTiles(value <> 0)
        ' When the rack drawing returns fewer than two characters, the named active seat with the
        ' highest score is passed on, with compareTop so that equal top scores give a draw.
        If tiles.Length < 2 AndAlso value <> 0 Then
            Dim ranking = _players.Where(Function(p) p.PlayerName <> String.Empty AndAlso p.IsBotActive()) _
                                  .OrderByDescending(Function(p) UiHelpers.ParseIntOrZero(p.Score))
            ComputeWinner(ranking.ElementAtOrDefault(0).PlayerName, True)
        End If
    End Sub

    ''' <summary>
    ''' The clock always restarts at full length. Seat 0 gets input; any other seat goes inactive
    ''' and starts the robot solver.
    ''' </summary>
    Public Sub StartTurn()
        BeginTurn(Nothing, True)
        If _currentPlayer <> 0 Then
            Actif = False
            PrepareBotTurn()
            StartSolver()
        Else
            Actif = True
        End If
    End Sub

    ''' <summary>
    ''' A non-empty rack string refills the rack and ends any pass streak. An empty one only
    ''' restarts the turn clock.
    ''' </summary>
    Private Sub SetTurnState(ByVal player As Integer, ByVal rackLetters As String, ByVal drawFlag As Integer)
        _currentPlayer = player
        If rackLetters <> String.Empty Then
            Rack.FillRack(rackLetters, drawFlag <> 0)
            _waitingForSecondClick = False
            _firstClickedPlayer = -1
        Else
            ResetTurn()
        End If
    End Sub

    Public Sub ResetTurn()
        BeginTurn(Nothing, True)
    End Sub

    ''' <summary>
    ''' True when index is the active seat just before the round index; negative indexes are always
    ''' False.
    ''' </summary>
    Protected Function IsRoundPlayer(ByVal index As Integer) As Boolean
        Return index >= 0 AndAlso GetPreviousPlayer(GetRoundIndex()) = index
    End Function

    ''' <summary>
    ''' Walks backwards through gridJoueurs.Children, wrapping from 0 to 3, until it finds an active
    ''' seat. For example, with seats 0 and 2 active, starting at 0 it visits 3 and returns 2. The
    ''' child order must match seat order, and at least one seat must be active or the loop never
    ''' ends.
    ''' </summary>
    Private Function GetPreviousPlayer(ByVal start As Integer) As Integer
        Dim idx As Integer = start
        With gridJoueurs.Children
            Do
                idx = If(idx <> 0, idx - 1, 3)
            Loop While Not CType(.Item(idx), Joueur).IsBotActive()
        End With
        Return idx
    End Function

    ''' <summary>
    ''' Walks forwards from the seat after start, wrapping from 3 to 0, until it finds an active
    ''' seat. For example, 3 with seats 0 and 1 active returns 0. If start is the only active seat,
    ''' it returns start after a full loop.
    ''' </summary>
    Public Function GetNextPlayer(ByVal start As Integer) As Integer
        Dim idx As Integer = start
        Do
            idx = If(idx = 3, 0, idx + 1)
        Loop While Not _players(idx).IsBotActive()
        Return idx
    End Function

    Private Sub PlayerMoved(ByVal row As Integer, ByVal col As Integer, ByVal letter As String)
    End Sub

    ''' <summary>
    ''' With remaining set to Nothing, the turn gets the full length. Otherwise remaining must be a
    ''' full "hh:mm:ss" TimeSpan string, for example "00:00:45", which gives 45 seconds and shows
    ''' "00:45".
    ''' </summary>
    Protected Sub BeginTurn(ByVal remaining As String, ByVal resetRack As Boolean)
        Lobby.Current.SndChrono.Stop()
        If IsNothing(remaining) Then
            Chrono = MaxChronoStr
            _chronoRemaining = _maxChronoSpan
        Else
            _chronoRemaining = TimeSpan.Parse(remaining)
            Chrono = remaining.Substring(3)
        End If
        SetChronoRunning(True)
        TchatTable.AppendStyled(String.Format(My.Resources.Strings.Turn, _players(_currentPlayer).PlayerName), False, False, False, Nothing)
    End Sub

    ''' <summary>
    ''' Called at the end of every turn as well as at game end: it only restores seat colours and
    ''' stops the clock.
    ''' </summary>
    Public Sub EndGame()
        ResetPlayerColors()
        SetChronoRunning(False)
    End Sub

    ''' <summary>
    ''' Undoes the clock blink for each active seat. Style 0 also resets the text brushes to white;
    ''' styles 1 and 2 restore only the background.
    ''' </summary>
    Private Sub ResetPlayerColors()
        For Each aP As Joueur In _players.Where(Function(p) p.IsBotActive())
            With aP
                Select Case App.Difficulty
                    Case 0
                        If .Couleur <> BgColors(.Pos) Then
                            .Couleur = BgColors(.Pos)
                            CType(.NomText.Foreground, SolidColorBrush).Color = Colors.White
                            CType(.BotCoteText.Foreground, SolidColorBrush).Color = Colors.White
                            CType(.ScoreText.Foreground, SolidColorBrush).Color = Colors.White
                            CType(.BonusLabel.Foreground, SolidColorBrush).Color = Colors.White
                            CType(.BonusText.Foreground, SolidColorBrush).Color = Colors.White
                        End If
                    Case 1, 2
                        If .Couleur <> BgColors(.Pos) Then
                            .Couleur = BgColors(.Pos)
                        End If
                End Select
            End With
        Next
    End Sub

    Protected Function GetChronoRunning() As Boolean
        Return _chronoRunning
    End Function

    ''' <summary>
    ''' Stopping also silences the ten-second warning sound.
    ''' </summary>
    Protected Sub SetChronoRunning(ByVal value As Boolean)
        _chronoRunning = value
        If value Then
            DtChrono.Start()
        Else
            Lobby.Current.SndChrono.Stop()
            DtChrono.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Runs once a second on the UI thread while the clock runs.
    ''' </summary>
    Protected Sub OnChronoTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DtChrono.Tick
        SyncLock _timerLock
            _chronoRemaining = _chronoRemaining - unitTimeChrono
        End SyncLock
        ' Drops the "hh:" part of the TimeSpan text, so 00:01:05 shows as "01:05".
        Chrono = _chronoRemaining.ToString().Substring(3)
        ' The exact comparisons at 0 and 10 seconds hold because the clock starts on whole seconds
        ' and drops one second per tick. At zero a human turn is submitted, with any dragged piece
        ' snapped back first. Otherwise only the clock stops, and robot timers are left running.
        If _chronoRemaining.TotalSeconds = 0 Then
            If Actif Then
                If Not IsNothing(_selectedPiece) Then
                    With _selectedPiece
                        With .GetTrs()
                            .X = 0
                            .Y = 0
                        End With
                        .CancelDrag()
                    End With
                End If
                SubmitTurn()
            Else
                EndGame()
            End If
        End If
        If _chronoRemaining.TotalSeconds = 10 Then
            If Actif OrElse Lobby.Current.HasFocus() Then
                UiHelpers.RestartMedia(Lobby.Current.SndChrono)
            End If
        End If
        ' Makes the current seat blink on every tick. In style 0, Not on a Byte gives 255 minus
        ' the value, so red (200,0,0) becomes (55,255,255) and then returns. Styles 1 and 2 switch
        ' between the seat colour and black or dim grey.
        With _players(_currentPlayer)
            Select Case Lobby.InitialSetting
                Case 0
                    .Couleur = Color.FromArgb(255, Not .Couleur.R, Not .Couleur.G, Not .Couleur.B)
                    Dim inverted As Color
                    With CType(.NomText.Foreground, SolidColorBrush)
                        inverted = Color.FromArgb(255, Not .Color.R, Not .Color.G, Not .Color.B)
                        .Color = inverted
                    End With
                    CType(.BotCoteText.Foreground, SolidColorBrush).Color = inverted
                    CType(.ScoreText.Foreground, SolidColorBrush).Color = inverted
                    CType(.BonusLabel.Foreground, SolidColorBrush).Color = inverted
                    CType(.BonusText.Foreground, SolidColorBrush).Color = inverted
                Case 1
                    If .Couleur = BgColors(_currentPlayer) Then
                        .Couleur = Colors.Black
                    Else
                        .Couleur = BgColors(_currentPlayer)
                    End If
                Case 2
                    If .Couleur = BgColors(_currentPlayer) Then
                        .Couleur = Color.FromArgb(255, 105, 105, 105)
                    Else
                        .Couleur = BgColors(_currentPlayer)
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Getting focus, not a click, submits the turn.
    ''' </summary>
    Private Sub btnValider_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnValider.GotFocus
        SubmitTurn()
    End Sub

    ''' <summary>
    ''' While visible, the table locks the chat input and replaces each chat hyperlink with a plain
    ''' Run that copies the first inline's text and formatting. The loop runs backwards so RemoveAt
    ''' and Insert at i never shift entries not yet visited.
    ''' </summary>
    Protected Sub ShowResultDialog(ByVal isDraw As Boolean, ByVal winner As String)
        If Me.Visibility = Visibility.Visible Then
            TchatTable.MessageInput.IsEnabled = False
            TchatTable.MessageInput.IsReadOnly = True
            With TchatTable.ChatParagraph.Inlines
                For i As Integer = .Count - 1 To 0 Step -1
                    If TypeOf .Item(i) Is Hyperlink Then
                        Dim aRun As New Run
                        With CType(CType(.Item(i), Hyperlink).Inlines(0), Run)
                            aRun.Text = .Text
                            aRun.FontStyle = .FontStyle
                            aRun.FontSize = .FontSize
                            aRun.FontStretch = .FontStretch
                            aRun.FontWeight = .FontWeight
                            aRun.TextDecorations = .TextDecorations
                            aRun.Foreground = .Foreground
                        End With
                        .RemoveAt(i)
                        .Insert(i, aRun)
                    End If
                Next
            End With
        End If
        EndRound()
        _resultDialog = New Resultat(Me)
        With _resultDialog
            With .tbkResultat
                If isDraw Then
                    ' The draw text is padded with 15 spaces.
                    .Text = My.Resources.Strings.GameResultDlgEq & Space(15)
                Else
                    .Text = String.Format(My.Resources.Strings.GameResultDlg, winner)
                End If
            End With
            _resultDialog.Show()
        End With
    End Sub

    ''' <summary>
    ''' Deferred so the lobby refresh runs after the current event has finished.
    ''' </summary>
    Friend Sub ScheduleRefresh()
        Me.Dispatcher.BeginInvoke(Sub()
                                      UpdateLobbyState(False)
                                  End Sub)
    End Sub

    ''' <summary>
    ''' winnerName is not read: the dialog always names the highest-scoring active seat.
    ''' </summary>
    Public Sub ComputeWinner(ByVal winnerName As String, ByVal compareTop As Boolean)
        EndGame()
        _endRequested = True
        If _finished Then Return
        Dim ranking = _players.Where(Function(p) p.IsBotActive()).OrderByDescending(Function(p) UiHelpers.ParseIntOrZero(p.Score))
        Dim named = _players.OrderByDescending(Function(p) UiHelpers.ParseIntOrZero(p.Score)).Where(Function(p) p.PlayerName <> String.Empty)
        Dim isDraw As Boolean = False
        ' Several active seats and compareTop: it is a draw when the top two Score strings are
        ' equal, for example "12" and "12". Without compareTop it is a draw only with tie-break
        ' enabled and zero total among named seats. One active seat or none: it is a draw when
        ' named seats total zero.
        If ranking.Count() > 1 Then
            If compareTop Then
                isDraw = ranking.ElementAtOrDefault(0).Score = ranking.ElementAtOrDefault(1).Score
            ElseIf _tieBreakEnabled Then
                isDraw = named.Sum(Function(p) UiHelpers.ParseIntOrZero(p.Score)) = 0
            End If
        ElseIf named.Sum(Function(p) UiHelpers.ParseIntOrZero(p.Score)) = 0 Then
            isDraw = True
        End If
        ShowResultDialog(isDraw, ranking.ElementAtOrDefault(0).PlayerName)
    End Sub

    Private Sub btnAide_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnAide.Click
        Lobby.Current.AddHelpPanel(EncryptedResources.LoadString(-2087660347))
    End Sub

    ''' <summary>
    ''' Robot rating setting, default 3000. Setting it refreshes the bound rating of seats 1 to 3.
    ''' </summary>
    Public Property BotCote() As Integer
        Get
            Return CInt(AppSettings.GetOrAddSetting(AppSettings.BotCoteKey, 3000))
        End Get
        Set(ByVal value As Integer)
            AppSettings.SetSetting(AppSettings.BotCoteKey, value)
            For Each aP As Joueur In From j In _players.Skip(1) Select j
                aP.NotifyPropertyChanged(EncryptedResources.LoadString(-2087661497))
            Next
        End Set
    End Property

    ''' <summary>
    ''' The handler is detached while SelectedItem is set, so this programmatic change does not run
    ''' each seat's selection handler; it is then attached again.
    ''' </summary>
    Public Sub RefreshBotCote()
        For Each Player As Joueur In _players.Skip(1)
            RemoveHandler CType(Player.CoteComboBox, Selector).SelectionChanged, AddressOf Player.CbxCote_SelectionChanged
            CType(Player.CoteComboBox, Selector).SelectedItem = CStr(BotCote)
            AddHandler CType(Player.CoteComboBox, Selector).SelectionChanged, AddressOf Player.CbxCote_SelectionChanged
        Next
    End Sub

    Public Sub SetBotCoteAndRefresh(ByVal aLevel As Integer)
        BotCote = aLevel
        RefreshBotCote()
    End Sub

    ''' <summary>
    ''' Rack spacing setting, default 20.
    ''' </summary>
    Public Property RackGap() As Double
        Get
            Return CDbl(AppSettings.GetOrAddSetting(AppSettings.RackGapKey, 20))
        End Get
        Set(ByVal value As Double)
            AppSettings.SetSetting(AppSettings.RackGapKey, value)
        End Set
    End Property

    ''' <summary>
    ''' Keeps the board size in step with its container.
    ''' </summary>
    Private Sub rint_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) _
                Handles Rint.SizeChanged
        PlayGrid.ResizeBoard()
    End Sub

    ''' <summary>
    ''' Deferred so GridLeft has an ActualHeight before the saved ratio is applied.
    ''' </summary>
    Private Sub Table_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Me.Dispatcher.BeginInvoke(New Action(AddressOf RestoreSplitterPosition))
    End Sub

    ''' <summary>
    ''' Keeps the root border at the control's full size.
    ''' </summary>
    Private Sub Table_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles MyBase.SizeChanged
        With LayoutRoot
            .Width = e.NewSize.Width
            .Height = e.NewSize.Height
        End With
    End Sub

    Private Sub Splitter_MouseLeftButtonUp(ByVal sender As Object, _
                                           ByVal e As System.Windows.Input.MouseButtonEventArgs) _
                                           Handles Splitter.MouseLeftButtonUp
        ' For example, a chat of 150 in a GridLeft of 600 saves the ratio 0.25.
        CoeffHauteurRow = TchatTable.ActualHeight / GridLeft.ActualHeight
        AppSettings.SetSetting(AppSettings.CoeffHauteurRowKey, CoeffHauteurRow)
    End Sub

    ''' <summary>
    ''' For example, GridLeft at 600 with the default 0.2 sets row 1 to 120.
    ''' </summary>
    Private Sub RestoreSplitterPosition()
        GridLeft.RowDefinitions(1).Height = New GridLength(GridLeft.ActualHeight * CoeffHauteurRow)
    End Sub

    ''' <summary>
    ''' Names and activates a seat; every seat except 0 is flagged. Each call raises the quota count
    ''' by one, so naming the same seat twice counts twice.
    ''' </summary>
    Protected Sub SetPlayerName(ByVal aName As String, ByVal aNO As Integer)
        With _players.ElementAt(aNO)
            .PlayerName = aName
            .IsFlagged = aNO <> 0
            .NotifyPropertyChanged(EncryptedResources.LoadString(-2087661497))
            .SetActive(True)
        End With
        SetQuotaCount(GetQuotaCount() + 1)
    End Sub

    ''' <summary>
    ''' Getting focus starts the game.
    ''' </summary>
    Private Sub btnCommencer_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCommencer.GotFocus
        InitStartPartie()
    End Sub

    ''' <summary>
    ''' Initialiser le numero du premier joueur
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitStartPartie()
        Dim vList As New List(Of Integer)
        For i As Integer = 0 To 3
            If _players(i).IsBotActive() Then
                vList.Add(i)
            Else
                ' Inactive seats lose their name, so the scoring loops, which skip empty names,
                ' leave them out.
                _players(i).PlayerName = String.Empty
            End If
        Next
        Dim r As New Random
        ' Random.Next's upper bound is exclusive: with 3 active seats the index is 0, 1 or 2, and
        ' the starting seat is the active seat at that index.
        _startingPlayer = vList(r.Next(0, vList.Count))
        _currentPlayer = _startingPlayer
        TchatTable.FocusInput()
        Started = True
        ' -1 is non-zero, so the first rack draw uses the same end check as a full round of
        ' passes.
        ShowWinner(-1)
    End Sub
#End Region
#Region "Gestion des options"
    ''' <summary>
    ''' Opens the options dialog and disables the button after it opens.
    ''' </summary>
    Private Sub btnOptions_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnOptions.Click
        DlgOptions = New Options(False)
        DlgOptions.Show()
        btnOptions.IsEnabled = False
    End Sub

    Private Sub dlgQuitterTable_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The handler is removed first, so each dialog instance is handled once. A DialogResult of
        ' Nothing counts as False in the If, so only a confirmed close leaves the table.
        With dlgQuitterTable
            RemoveHandler .Closed, AddressOf dlgQuitterTable_Closed
            If .DialogResult Then
                Lobby.Current.Dispatcher.BeginInvoke(Sub()
                                                         UiHelpers.EvaluateScript(EncryptedResources.LoadString(-2087663210))
                                                     End Sub)
            End If
        End With
    End Sub

    ''' <summary>
    ''' During a game, leaving needs confirmation. Otherwise the clock is detached and the board
    ''' cleared before the lobby script runs on the lobby's dispatcher.
    ''' </summary>
    Private Sub btnQuitter_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnQuitter.Click
        If Started Then
            dlgQuitterTable = New QuitterTable
            With dlgQuitterTable
                AddHandler .Closed, AddressOf dlgQuitterTable_Closed
                .Show()
            End With
        Else
            UnsubscribeChronoTick()
            ClearBoard()
            Lobby.Current.Dispatcher.BeginInvoke(Sub()
                                                     UiHelpers.EvaluateScript(EncryptedResources.LoadString(-2087663210))
                                                 End Sub)
        End If
    End Sub
#End Region
#Region "Gestion de la direction du jeu"
    ''' <summary>
    ''' Readies a robot's turn: the solver is made on the first one (it reads this table, so the table
    ''' must be the active one), and the robot seems to think for the bot speed setting, in seconds.
    ''' </summary>
    Private Sub PrepareBotTurn()
        If _solver Is Nothing Then _solver = New WordGrid()
        _robotDelay = TimeSpan.FromSeconds(CInt(AppSettings.GetOrAddSetting(AppSettings.BotSpeedKey, 2)))
    End Sub

    ''' <summary>
    ''' Each robot turn records its start time, resets and loads the solver, then searches on the
    ''' worker. RunWorkerAsync throws if a previous run has not completed.
    ''' </summary>
    Public Sub StartSolver()
        _calcRunCount += 1
        _calcStart = Now
        _solver.ResetSearch()
        _solver.LoadRack()
        Calculator.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Exceptions are swallowed, so completion always follows with whatever result the solver
    ''' reached.
    ''' </summary>
    Private Sub calculator_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) _
        Handles Calculator.DoWork
        Try
            _solver.RunSearch()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread once the search is done. It adds the run time to the shared total and
    ''' then waits or plays.
    ''' </summary>
    Private Sub calculator_RunWorkerCompleted(ByVal sender As Object, _
                ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Calculator.RunWorkerCompleted
        _totalCalcTime += Now.Subtract(_calcStart)
        If _solver.IsRunning Then
            With dtRobotPlay
                If _calcPending Then
                    _calcPending = False
                    .Interval = _pauseInterval
                    .Start()
                Else
                    ' Think time left is the bot delay minus the search time, and a wait is used
                    ' only when more than one second remains. For example, a 2 s delay and a 0.4 s
                    ' search wait 1.6 s; a 1.2 s search leaves 0.8 s and plays now.
                    Dim t1 As TimeSpan = _robotDelay.Subtract(Now.Subtract(_calcStart))
                    If TimeSpan.Compare(t1, New TimeSpan(0, 0, 1)) = 1 Then
                        .Interval = t1
                        .Start()
                    Else
                        PlayBotMove()
                    End If
                End If
            End With
        Else
            PlayBotMove()
        End If
    End Sub

    ''' <summary>
    ''' Places the solver's best placement letter by letter, only on empty cells, so letters already
    ''' on the board are kept. For example, Column 5, Length 3 and "CAT" with column 6 taken places
    ''' C at 5 and T at 7. Each placed letter removes the first rack slot holding it.
    ''' </summary>
    Private Sub PlayBotMove()
        Try
            Dim aMove As Placement = _solver.Origin
            If aMove IsNot Nothing Then
                Dim word As String = aMove.Text.ToUpper(CultureInfo.CurrentCulture)
                If aMove.IsHorizontal Then
                    For l As Integer = aMove.Column To aMove.Column + aMove.Length - 1
                        If IsNothing(PlayGrid.Cells(aMove.Row, l)) Then
                            Dim sTr As String = word.Substring(l - aMove.Column, 1)
                            PlayGrid.TryPlacePiece(sTr, aMove.Row, l, False, True)
                            Dim jeton As Integer = Array.IndexOf(Rack.Slots, sTr)
                            Rack.RemovePiece(Rack.FindPieceBySlot(jeton))
                        End If
                    Next
                Else
                    For c As Integer = aMove.Row To aMove.Row + aMove.Length - 1
                        If IsNothing(PlayGrid.Cells(c, aMove.Column)) Then
                            Dim sTr As String = word.Substring(c - aMove.Row, 1)
                            PlayGrid.TryPlacePiece(sTr, c, aMove.Column, False, True)
                            Dim jeton As Integer = Array.IndexOf(Rack.Slots, sTr)
                            Rack.RemovePiece(Rack.FindPieceBySlot(jeton))
                        End If
                    Next
                End If
            End If
            ' Validation is delayed 1.5 s for a bingo and 0.5 s otherwise. It is scheduled even
            ' when no placement was found, so the turn is still submitted.
            With dtRobotValide
                .Interval = TimeSpan.FromSeconds(If(aMove IsNot Nothing AndAlso aMove.IsBingo, 1.5, 0.5))
                .Start()
            End With
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dtRobotValide_Tick(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles dtRobotValide.Tick
        ' Stopping first makes the timer fire once per turn.
        dtRobotValide.Stop()
        SubmitTurn()
    End Sub

    Private Sub dtRobotPlay_Tick(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles dtRobotPlay.Tick
        ' One-shot, like dtRobotValide.
        dtRobotPlay.Stop()
        PlayBotMove()
    End Sub
#End Region
#Region "Controles"
    ''' <summary>
    ''' These controls are looked up by name in InitializeComponent after the XAML is loaded.
    ''' </summary>
    Friend WithEvents Can As Canvas
    Friend WithEvents RootGrid As Grid
    Friend WithEvents LayoutRoot As Border
    Friend WithEvents MainGrid As Grid
    Friend WithEvents GridLeft As Grid
    Friend WithEvents GridJeu As Grid
    Friend WithEvents GridGrille As Grid
    Friend WithEvents PlayGrid As Grille
    Friend WithEvents Rint As Grid
    Friend WithEvents GridChevalet As Grid
    Friend WithEvents ConteneurChevalet As Grid
    Friend WithEvents Rack As Chevalet
    Friend WithEvents btnCommencer As System.Windows.Controls.Button
    Friend WithEvents btnValider As System.Windows.Controls.Button
    Friend WithEvents Splitter As System.Windows.Controls.GridSplitter
    Friend WithEvents TchatTable As Tchat
    Friend WithEvents GridRight As Grid
    Friend WithEvents GridParticipants As Grid
    Friend WithEvents gridJoueurs As Grid
    Friend WithEvents Joueur1 As Joueur
    Friend WithEvents Joueur2 As Joueur
    Friend WithEvents Joueur3 As Joueur
    Friend WithEvents Joueur4 As Joueur
    Friend WithEvents GridOptions As Grid
    Friend WithEvents txtChrono As TextBlock
    Friend WithEvents StackPoints As StackPanel
    Friend WithEvents TxtPoints As TextBlock
    Friend WithEvents ImgOptionS As Image
    Friend WithEvents GridCmd As Grid
    Friend WithEvents btnOptions As System.Windows.Controls.Button
    Friend WithEvents btnAide As System.Windows.Controls.Button
    Friend WithEvents btnQuitter As System.Windows.Controls.Button

    ''' <summary>
    ''' Makes InitializeComponent run its XAML load only once, so a second call changes nothing.
    ''' </summary>
    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Application.LoadComponent(Me, New Uri(EncryptedResources.LoadString(-2087663026), UriKind.Relative))
        Me.Can = CType(Me.FindName(EncryptedResources.LoadString(-2087662987)), Canvas)
        Me.RootGrid = CType(Me.FindName(EncryptedResources.LoadString(-2087662977)), Grid)
        Me.LayoutRoot = CType(Me.FindName(EncryptedResources.LoadString(-2087660298)), Border)
        Me.MainGrid = CType(Me.FindName(EncryptedResources.LoadString(-2087661396)), Grid)
        Me.GridLeft = CType(Me.FindName(EncryptedResources.LoadString(-2087663092)), Grid)
        Me.GridJeu = CType(Me.FindName(EncryptedResources.LoadString(-2087663075)), Grid)
        Me.GridGrille = CType(Me.FindName(EncryptedResources.LoadString(-2087663061)), Grid)
        Me.PlayGrid = CType(Me.FindName(EncryptedResources.LoadString(-2087661102)), Grille)
        Me.Rint = CType(Me.FindName(EncryptedResources.LoadString(-2087663046)), Grid)
        Me.GridChevalet = CType(Me.FindName(EncryptedResources.LoadString(-2087662905)), Grid)
        Me.ConteneurChevalet = CType(Me.FindName(EncryptedResources.LoadString(-2087662888)), Grid)
        Me.Rack = CType(Me.FindName(EncryptedResources.LoadString(-2087660894)), Chevalet)
        Me.btnCommencer = CType(Me.FindName(EncryptedResources.LoadString(-2087662864)), System.Windows.Controls.Button)
        Me.btnValider = CType(Me.FindName(EncryptedResources.LoadString(-2087664919)), System.Windows.Controls.Button)
        Me.Splitter = CType(Me.FindName(EncryptedResources.LoadString(-2087662971)), System.Windows.Controls.GridSplitter)
        Me.TchatTable = CType(Me.FindName(EncryptedResources.LoadString(-2087662958)), Tchat)
        Me.GridRight = CType(Me.FindName(EncryptedResources.LoadString(-2087662939)), Grid)
        Me.GridParticipants = CType(Me.FindName(EncryptedResources.LoadString(-2087662923)), Grid)
        Me.gridJoueurs = CType(Me.FindName(EncryptedResources.LoadString(-2087663286)), Grid)
        Me.Joueur1 = CType(Me.FindName(EncryptedResources.LoadString(-2087663268)), Joueur)
        Me.Joueur2 = CType(Me.FindName(EncryptedResources.LoadString(-2087663254)), Joueur)
        Me.Joueur3 = CType(Me.FindName(EncryptedResources.LoadString(-2087663240)), Joueur)
        Me.Joueur4 = CType(Me.FindName(EncryptedResources.LoadString(-2087663354)), Joueur)
        Me.GridOptions = CType(Me.FindName(EncryptedResources.LoadString(-2087663340)), Grid)
        Me.txtChrono = CType(Me.FindName(EncryptedResources.LoadString(-2087663322)), TextBlock)
        Me.StackPoints = CType(Me.FindName(EncryptedResources.LoadString(-2087663306)), StackPanel)
        Me.TxtPoints = CType(Me.FindName(EncryptedResources.LoadString(-2087663160)), TextBlock)
        Me.ImgOptionS = CType(Me.FindName(EncryptedResources.LoadString(-2087663144)), Image)
        Me.GridCmd = CType(Me.FindName(EncryptedResources.LoadString(-2087663125)), Grid)
        Me.btnOptions = CType(Me.FindName(EncryptedResources.LoadString(-2087659100)), System.Windows.Controls.Button)
        Me.btnAide = CType(Me.FindName(EncryptedResources.LoadString(-2087663111)), System.Windows.Controls.Button)
        Me.btnQuitter = CType(Me.FindName(EncryptedResources.LoadString(-2087663225)), System.Windows.Controls.Button)
    End Sub
#End Region

End Class
