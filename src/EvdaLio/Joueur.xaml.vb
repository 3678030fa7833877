' A WPF user control that shows one player seat at a game table and binds to itself, so the XAML
' reads its name, score, bonus, colour and robot state straight from the properties below. Each
' setter raises PropertyChanged with a name loaded through EncryptedResources. The PlayerName
' setter also raises names for the values computed from it, because those have no setter of their
' own. The robot checkbox turns the seat's bot on or off and adjusts the quota count on the shared
' GameTable, which has to be assigned before those handlers or the table-dependent getters run.
' RefreshView detaches the bindings and handlers when the player leaves.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public NotInheritable Class Joueur
    Inherits UserControl
    Implements INotifyPropertyChanged

    'Permet de connaitre la propriété changée, pour mettre à jour le xaml
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' DataContext is set to the control itself before InitializeComponent, so every binding in the
    ''' XAML resolves against this instance. WordsGrid is then given the very WordList held in
    ''' _words.
    ''' </summary>
    Sub New()
        Me.DataContext = Me

        'Initialise le score à rien, sinon plantage
        Score = String.Empty

        ' This call is required by the designer.
        InitializeComponent()

        'On lie aussitôt la grille à sa pile de mots
        WordsGrid.ItemsSource = _words

    End Sub
    'Ce RefreshView se justifie dans la mesure ou quand un joueur "quit" la table
    'il faut lui retourner son control => la mémoire

    Public Sub RefreshView()
        ' Each step drops a link from the visual tree back to this control or its data: the self
        ' DataContext, the info panel children, the word grid source and the scroll host content
        ' and context, then the event handlers in NoHandlers.
        Me.DataContext = Nothing
        InfoGrid.Children.Clear()

        WordsGrid.ItemsSource = Nothing
        WordListGrid.Children.Clear()

        ScrollHost.Content = Nothing
        ScrollHost.DataContext = Nothing

        NoHandlers()

    End Sub

    ''' <summary>
    ''' Removes both mouse handlers from the four name-area elements, plus the robot checkbox and
    ''' odds combo handlers. Afterwards the control ignores clicks, robot toggles and odds changes.
    ''' </summary>
    Private Sub NoHandlers()
        RemoveHandler NameBorder.MouseLeftButtonDown, AddressOf bordNom_MouseLeftButtonDown
        RemoveHandler NomText.MouseLeftButtonDown, AddressOf bordNom_MouseLeftButtonDown
        RemoveHandler ScoreText.MouseLeftButtonDown, AddressOf bordNom_MouseLeftButtonDown
        RemoveHandler BonusText.MouseLeftButtonDown, AddressOf bordNom_MouseLeftButtonDown
        RemoveHandler NameBorder.MouseRightButtonDown, AddressOf bordNom_MouseRightButtonDown
        RemoveHandler NomText.MouseRightButtonDown, AddressOf bordNom_MouseRightButtonDown
        RemoveHandler ScoreText.MouseRightButtonDown, AddressOf bordNom_MouseRightButtonDown
        RemoveHandler BonusText.MouseRightButtonDown, AddressOf bordNom_MouseRightButtonDown

        RemoveHandler RobotCheckBox.Checked, AddressOf chkRobot_Checked
        RemoveHandler RobotCheckBox.Unchecked, AddressOf chkRobot_Unchecked
        RemoveHandler CoteComboBox.SelectionChanged, AddressOf CbxCote_SelectionChanged
    End Sub

    'Particularité ici, c'est le faite qu'il s'agit d'un userControl. 
    Public GameTable As Table

    ''' <summary>
    ''' An empty string is the "no player" state tested by SexeIcon, SexeImg and the right-click
    ''' handler.
    ''' </summary>
    Private _playerName As String = String.Empty
    Property PlayerName As String
        Get
            Return _playerName

        End Get
        Set(ByVal value As String)
            _playerName = value

            'Affiche l'image 
            With SexeIcon
                ' An empty name clears the icon's context and a name with the resource prefix
                ' binds the icon to this control. Any other name leaves the icon's previous
                ' DataContext in place.
                If PlayerName = String.Empty Then
                    .DataContext = Nothing
                ElseIf PlayerName.StartsWith(EncryptedResources.LoadString(-2087661087)) Then
                    .DataContext = Me
                End If
            End With

            ' The getters below (NomVisible, RobotVisible, BotPresent, BotCoteStr, SexeImg)
            ' compute from PlayerName, so a name change must announce several property names for
            ' the bindings to re-read them.
            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661076))

            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661066))
            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661180))
            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661168))
            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661149))
            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661132))

            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661497))
        End Set

    End Property

    Private _sexeImage As BitmapImage
    Public ReadOnly Property SexeImg As BitmapImage
        Get
            ' With no player there is no image. Otherwise a new BitmapImage is built from the same
            ' resource URI on every read.
            If PlayerName = String.Empty Then Return Nothing

            Return New BitmapImage(New Uri(EncryptedResources.LoadString(-2087661482), UriKind.RelativeOrAbsolute))
        End Get
    End Property

    Private _pos As Integer
    Property Pos As Integer
        Get
            Return _pos
        End Get
        Set(ByVal value As Integer)
            _pos = value

            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661458))
        End Set
    End Property

    Private _score As String
    Property Score As String
        Get
            Return _score

        End Get
        Set(ByVal value As String)
            _score = value

            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661448))
        End Set
    End Property

    Private _bonus As String
    Property Bonus As String
        Get
            Return _bonus
        End Get
        Set(ByVal value As String)
            _bonus = value
            ' In VB, Nothing compares equal to String.Empty, so both Nothing and "" hide the
            ' bonus, while any other text shows it.
            BonusVisible = value <> String.Empty

            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661564))
        End Set
    End Property

    Private _vidage As Boolean
    Property Vidage As Boolean
        Get
            Return _vidage
        End Get
        Set(ByVal value As Boolean)
            _vidage = value

            ' The header row grows by exactly the bonus strip's height: 40 = 25 + 15 when Vidage
            ' is on, and back to 25 with the strip collapsed to 0 when it is off.
            If value Then
                Me.MainGrid.RowDefinitions(0).Height = New GridLength(40)
                Me.BonusStack.Height = 15
            Else
                Me.MainGrid.RowDefinitions(0).Height = New GridLength(25)
                Me.BonusStack.Height = 0
            End If

            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661552))
        End Set
    End Property

    Private _bonusVisible As Boolean = False
    Property BonusVisible As Boolean
        Get
            Return _bonusVisible
        End Get
        Set(ByVal value As Boolean)
            _bonusVisible = value
            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661537))
        End Set
    End Property

    Public ReadOnly Property NomVisible As Boolean
        Get
            ' Only before the table has started, and only for a name matching the Like pattern, is
            ' the name hidden, which makes RobotVisible true. GameTable must be set before this is
            ' read.
            If Not GameTable.Started AndAlso PlayerName Like EncryptedResources.LoadString(-2087661520) Then
                Return False
            Else
                Return True
            End If

        End Get
    End Property

    'Exactement l'inverse, donc
    Public ReadOnly Property RobotVisible As Boolean
        Get
            Return Not NomVisible
        End Get
    End Property

    Public Function IsBotActive() As Boolean
        Return _botActive
    End Function

    Private _activeDefault As Boolean = True
    Private _botActive As Boolean = False
    ''' <summary>
    ''' Sets _botActive, which BotPresent reads. An inactive seat is drawn at 0.66 opacity, an
    ''' active one at 1.
    ''' </summary>
    Sub SetActive(ByVal active As Boolean)
        'Grise complètement le control
        _botActive = active
        Me.Opacity = If(active, 1, 0.66)

        NotifyPropertyChanged(EncryptedResources.LoadString(-2087661132))
    End Sub

    Private _presentDefault As Boolean = True
    ReadOnly Property BotPresent As Boolean
        Get
            ' True only when the name matches the pattern, the table has not started (through
            ' RobotVisible) and SetActive(True) was the last call.
            If PlayerName Like EncryptedResources.LoadString(-2087661520) Then
                If RobotVisible AndAlso IsBotActive() Then Return True
            End If
            Return False
        End Get

    End Property

    Public ReadOnly Property BotCoteStr As String
        Get
            ' For names matching this second pattern, the table's current BotCote is formatted
            ' into the resource format string. Every other name gets an empty string.
            If PlayerName Like EncryptedResources.LoadString(-2087661505) Then Return String.Format(EncryptedResources.LoadString(-2087661363), GameTable.BotCote)

            Return String.Empty
        End Get
    End Property

    Private _brush As New SolidColorBrush 'Pour la couleur du joueur
    Property Brush As SolidColorBrush
        Get
            Return _brush
        End Get
        Set(ByVal value As SolidColorBrush)
            _brush = value

            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661351))
        End Set
    End Property

    ''' <summary>
    ''' Changes the colour of the existing brush rather than swapping it, so anything already
    ''' holding _brush sees the new colour. It raises the same property name as Brush.
    ''' </summary>
    Property Couleur As Color
        Get
            Return _brush.Color
        End Get
        Set(ByVal value As Color)
            _brush.Color = value

            NotifyPropertyChanged(EncryptedResources.LoadString(-2087661351))
        End Set
    End Property

    Private Sub bordNom_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles NameBorder.MouseLeftButtonDown, NomText.MouseLeftButtonDown, ScoreText.MouseLeftButtonDown, BonusText.MouseLeftButtonDown

    End Sub

    Public IsFlagged As Boolean = False
    Public IsActive As Boolean
    Private _extraFlag As Boolean
    ''' <summary>
    ''' The list shown by WordsGrid. Code outside can change it directly and then call RefreshWords
    ''' to get it displayed.
    ''' </summary>
    Public _words As New WordList
    Public Shared DefaultText As String

    Private Sub bordNom_MouseRightButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles NameBorder.MouseRightButtonDown, NomText.MouseRightButtonDown, ScoreText.MouseRightButtonDown, BonusText.MouseRightButtonDown

        If PlayerName <> String.Empty Then
            If PlayerName Like EncryptedResources.LoadString(-2087661505) Then

            End If
        End If

        ' Marking the routed event handled stops the right click from bubbling to parent elements,
        ' whatever the player's name.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Shows the player's word list again after words were added or cleared.
    ''' </summary>
    Public Sub RefreshWords()
        ' Reassigning the same instance after clearing ItemsSource makes the grid rebuild its rows
        ' from the current contents of _words.
        WordsGrid.ItemsSource = Nothing
        WordsGrid.ItemsSource = _words
    End Sub

    Sub NotifyPropertyChanged(ByVal prop As String)
        'Envoie au propriétés liées au control
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

    Private Sub chkRobot_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RobotCheckBox.Checked
        'Un ptit robot ????
        CoteComboBox.SelectedItem = CStr(GameTable.BotCote)
        SetActive(True)
        GameTable.SetQuotaCount(GameTable.GetQuotaCount() + 1)

    End Sub

    Private Sub chkRobot_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RobotCheckBox.Unchecked
        'Un coq de moins ! nooooonnn !

        If PlayerName = EncryptedResources.LoadString(-2087661339) Then 'On ne peut pas si c'est le premier
            With RobotCheckBox
                RemoveHandler .Checked, AddressOf chkRobot_Checked
                .IsChecked = True
                AddHandler .Checked, AddressOf chkRobot_Checked
            End With
        Else
            ' This mirrors the Checked path, so each check followed by an uncheck leaves the table
            ' quota where it started.
            SetActive(False)
            GameTable.SetQuotaCount(GameTable.GetQuotaCount() - 1)
        End If

    End Sub

    Private Sub TextBlock_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        With CType(sender, TextBlock)
            ' TextBlocks with no Cursor set are ignored. For the others, the lowercased text is
            ' inserted into a format string and handed to UiHelpers.EvaluateScript.
            If .Cursor Is Nothing Then Exit Sub

            UiHelpers.EvaluateScript(String.Format(EncryptedResources.LoadString(-2087661325), .Text.ToLower))

        End With

    End Sub

    Sub CbxCote_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' The selected string is parsed with CInt. A cleared selection gives Nothing, which CInt
        ' turns into 0 before it reaches SetBotCoteAndRefresh.
        GameTable.SetBotCoteAndRefresh(CInt(CoteComboBox.SelectedItem))

    End Sub

    Private Sub Image_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
    End Sub
End Class
