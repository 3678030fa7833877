Imports System.ComponentModel
Imports System.Windows.Browser

''' <summary>
''' The root visual. It holds the layout and the sounds, loads the word list in the background for
''' the word bank and the robot, plays one table at a time, and takes the page's commands.
''' </summary>
Public NotInheritable Class Lobby
    Inherits UserControl

    Public Shared Current As Lobby
    Public Shared ActiveTable As Table
    ''' <summary>The word bank; Nothing until the word list is loaded.</summary>
    Public Shared Bank As IKeyValueStore
    ''' <summary>The word list, in lower case and ordinal order, once loaded.</summary>
    Public Shared Words As New List(Of String)
    Private Shared _robotDictReady As Boolean

    Public LayoutRoot As New Grid()
    Public HelpPanel As Aide
    ''' <summary>The page's zoom, 1 for 100 %.</summary>
    Public ZoomFactor As Double
    ''' <summary>The game's sounds. Their files are art the sources do not hold, so none is set.</summary>
    Public SndApplause, SndChrono, SndRate, SndStart, SndTour, SndValide, SndVidage As New MediaElement()
    Private _hasFocus As Boolean

    ''' <summary>
    ''' Builds the lobby and sets the game going: the sounds, the zoom given by the page, the page's
    ''' access to OOExec, the word list loading, the letter tables, then the table.
    ''' </summary>
    Public Sub New()
        Current = Me
        Content = LayoutRoot
        For Each snd As MediaElement In {SndApplause, SndChrono, SndRate, SndStart, SndTour, SndValide, SndVidage}
            LayoutRoot.Children.Add(snd)
        Next
        ZoomFactor = If(App.HasQueryOverrides, App.ScaleFactor, 1)
        Piece.ZoomFactor = ZoomFactor
        HtmlPage.RegisterScriptableObject("Lobby", Me)
        Dim loader As New BackgroundWorker()
        AddHandler loader.DoWork, AddressOf LoadWords
        AddHandler loader.RunWorkerCompleted, AddressOf WordsLoaded
        loader.RunWorkerAsync()
        InitializeLetterTables()
        RequestTableRefresh()
    End Sub

    ''' <summary>
    ''' The letters of the language and their tile counts, which the racks and the robot read.
    ''' </summary>
    Private Shared Sub InitializeLetterTables()
        Chevalet.InitializeTables()
        Placement.BuildCombinationTable()
        Placement.Alphabet = Chevalet.LetterCodes.ToDictionary(Function(p) p.Key.ToLower(), Function(p) p.Value)
    End Sub

    ''' <summary>
    ''' The colour scheme of the blinking seat: 0, 1 or 2, the difficulty setting read at start.
    ''' </summary>
    Public Shared ReadOnly Property InitialSetting As Integer
        Get
            Return App.Difficulty
        End Get
    End Property

    Public Shared Function IsRobotDictReady() As Boolean
        Return _robotDictReady
    End Function

    ''' <summary>
    ''' Decodes the word list of the interface's language (content/dico/&lt;language&gt;.lzw among
    ''' the application's files), then builds what the robot reads from it: the hook index and the
    ''' two-letter starts and ends of the words.
    ''' </summary>
    Private Sub LoadWords(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim alphabet As New AlphabetTable(UiHelpers.CurrentLanguage)
        Dim decoder As New LzwDecoder(alphabet, 1 << alphabet.GetCodeBits())
        Dim data As New IO.MemoryStream()
        Application.GetResourceStream(New Uri("content/dico/" & UiHelpers.CurrentLanguage & ".lzw", UriKind.Relative)).Stream.CopyTo(data)
        Words = decoder.Decode(data.ToArray())
        Bank = decoder
        Placement.BuildHookIndex()
        Placement.PrefixPatterns = Words.Where(Function(w) w.Length > 2).Select(Function(w) w.Substring(0, 2)).Distinct().ToList()
        Placement.SuffixPatterns = Words.Where(Function(w) w.Length > 2).Select(Function(w) w.Substring(w.Length - 2)).Distinct().ToList()
    End Sub

    ''' <summary>
    ''' The robot can play once the list is in; the table's chat says so. A failed load leaves it not
    ''' ready.
    ''' </summary>
    Private Sub WordsLoaded(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        _robotDictReady = e.Error Is Nothing
        If _robotDictReady AndAlso ActiveTable IsNot Nothing Then
            ActiveTable.TchatTable.AppendStyled(My.Resources.Strings.RobotDictLoaded, False, False, False, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Puts a new table in place of the active one, which is cleared first.
    ''' </summary>
    Public Sub RequestTableRefresh()
        If ActiveTable IsNot Nothing Then
            ActiveTable.UnsubscribeChronoTick()
            ActiveTable.ClearBoard()
            LayoutRoot.Children.Remove(ActiveTable)
        End If
        ActiveTable = New Table()
        LayoutRoot.Children.Add(ActiveTable)
    End Sub

    ''' <summary>
    ''' Opens help on page, or turns the open help window to it.
    ''' </summary>
    Public Sub AddHelpPanel(ByVal page As String)
        If HelpPanel Is Nothing Then
            HelpPanel = New Aide(page)
            LayoutRoot.Children.Add(HelpPanel)
        Else
            HelpPanel.PushPage(page)
        End If
    End Sub

    ''' <summary>
    ''' Whether the player is at the game: the lobby or one of its controls has the focus.
    ''' </summary>
    Public Function HasFocus() As Boolean
        Return _hasFocus
    End Function

    Private Sub Lobby_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.GotFocus
        _hasFocus = True
    End Sub

    Private Sub Lobby_LostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.LostFocus
        _hasFocus = False
    End Sub

    ''' <summary>
    ''' A command of the page: its name, then its arguments, each after a "¤". The game has code for
    ''' SetFocus (the chat's input), SetZoom (per mille), Reload (a new table), ShowOptions (True for
    ''' the game's tab), ShowHelp (the help's home page) and CheckWord (the word bank, answered to the
    ''' client's CheckWord); other commands are not the game's and are ignored.
    ''' </summary>
    <ScriptableMember()>
    Public Sub OOExec(ByVal text As String)
        Dim args As String() = text.Split("¤"c)
        Select Case args(0)
            Case "SetFocus"
                If ActiveTable IsNot Nothing Then ActiveTable.TchatTable.FocusInput()
            Case "SetZoom"
                ZoomFactor = CDbl(args(1)) / 1000
                Piece.ZoomFactor = ZoomFactor
            Case "Reload"
                RequestTableRefresh()
            Case "ShowOptions"
                Dim dlg As New Options(args.Length > 1 AndAlso CBool(args(1)))
                dlg.Show()
            Case "ShowHelp"
                AddHelpPanel("gid32")
            Case "CheckWord"
                UiHelpers.EvaluateScript("window.external.CheckWord(" & If(Bank.Contains(args(1)), "true", "false") & ")")
        End Select
    End Sub
End Class
