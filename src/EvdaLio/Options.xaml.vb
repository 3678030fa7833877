Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Partial Public NotInheritable Class Options
    Inherits ChildWindow
    Implements INotifyPropertyChanged

    ' Boolean qui informe si l'utilisateur veut acceder aux options de table depuis le jeu
    ' Pour au cours de la partie ne pas afficher l'onglet "Generales"
    Private _Partie As Boolean = True

    ' Le TabItem selectionne a l'ouverture de la fenetre
    Private gSelectedTabItem As TabItem

    ' Evénement notifiant de la modification de n'importe quelle option
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Constructeur principal
    ''' </summary>
    ''' <param name="Partie">Indique si c'est la fenetre d'options de partie</param>
    Public Sub New(Optional ByVal Partie As Boolean = False)

        ' DataContext de la fenetre
        Me.DataContext = Me
        _Partie = Partie

        ' Interface utilisateur
        ' Initialisation des composants
        InitializeComponent()

        ' Appel de script
        UiHelpers.EvaluateScript(EncryptedResources.LoadString(-2087664735))

        ' Titre de la fenetre
        Me.Title = My.Resources.Strings.btnOptions

        ' Si l'utilisateur est a partir de la page d'accueil
        If Not Partie Then
            ' Obtient le pointeur sur le ctrl TabControl
            Dim oTabCtrl As TabControl = TabCtrl

            ' Si c'est la page d'attente de partie
            If (Lobby.ActiveTable Is Nothing) Then

                ' Affiche l'onglet 'General'
                oTabCtrl.SelectedItem = GeneralTab

                ' Sinon
            Else

                ' Si le partie a commencé
                If (Lobby.ActiveTable.Started) Then

                    ' Affiche l'onglet 'General' grise l'onglet 'Partie'
                    oTabCtrl.SelectedItem = GeneralTab
                    ' The general tab is selected before the game tab is disabled, so it is the
                    ' tab left showing; only the game tab is greyed.
                    GameTab.IsEnabled = False

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Permet de savoir si l'utilisateur veut acceder aux options de table depuis le jeu
    ''' Pour au cours de la partie ne pas afficher l'onglet "Generales"
    ''' </summary>
    ''' <returns>True si c'est la fenetre d'options de partie</returns>
    Public Function GetCanSelectTabs() As Boolean
        ' The constructor's Partie argument sets _Partie; SetCanSelectTabs changes it later.
        Return _Partie
    End Function

    ''' <summary>
    ''' Indique si l'utilisateur veut acceder aux options de table depuis le jeu
    ''' </summary>
    Public Sub SetCanSelectTabs(ByVal value As Boolean)
        ' Index 1 depends on the tab order in the XAML, where GameTab is 0 and GeneralTab is 1. If
        ' the tabs are reordered, this would select the game tab instead.
        _Partie = value

        ' Si c'est qu'on veut afficher les options pendant le jeu
        If Not value Then

            ' On affiche l'onglet 'General'
            TabCtrl.SelectedIndex = 1

        End If

        ' Notification du changement
        NotifyPropertyChanged(EncryptedResources.LoadString(-2087664710))

    End Sub

    ''' <summary>
    ''' Quitte la fenetre
    ''' </summary>
    Private Sub vider()

        ' Si la table existe
        If Not IsNothing(Lobby.ActiveTable) Then

            ' vider runs for both OK and Cancel, so the table's tabOptions is re-enabled whichever
            ' of these buttons closes the window. When there is no active table, only the script
            ' call and the close happen.
            Dim oldt As Table = Lobby.ActiveTable

            ' Active le TabControl Options
            oldt.btnOptions.IsEnabled = True

        End If

        ' Appel de script
        UiHelpers.EvaluateScript(EncryptedResources.LoadString(-2087665069))

        ' Fermeture de la fenetre
        Me.Close()

    End Sub

    ''' <summary>
    ''' Envoi des changements d'options
    ''' </summary>
    Private Sub btnValider_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' Every TabItem content must implement IVisibilityTarget, or the CType below throws
        ' InvalidCastException. All tabs are saved, including tabs never opened in this session.
        Dim oItems As ItemCollection = TabCtrl.Items
        Dim oItem As TabItem
        Dim oControl As IVisibilityTarget

        ' Parcours des TabItems
        For Each oItem In oItems

            ' Recup des controles
            oControl = CType(oItem.Content, IVisibilityTarget)

            ' Si le controle dispose de la méthode
            If (oControl IsNot Nothing) Then

                ' Appel de la méthode
                oControl.saveOption()

            End If

        Next

        ' Purge et fermeture
        Call vider()

    End Sub

    ''' <summary>
    ''' Annulation
    ''' </summary>
    Private Sub btnAnnuler_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' Purge et fermeture
        Call vider()

    End Sub

    ''' <summary>
    ''' Selection d'un nouvel onglet
    ''' </summary>
    Private Sub tabCtrl_SelectionChanged(ByVal sender As System.Object, ByVal e As SelectionChangedEventArgs) Handles TabCtrl.SelectionChanged

        ' Obtient le pointeur sur le TabItem selectionne
        Dim oSelectedTab As TabItem = CType(TabCtrl.SelectedItem, TabItem)

        ' Si c'est le meme que le TabItem stocke
        If (oSelectedTab Is gSelectedTabItem) Then

            ' Ne fait rien
            Exit Sub

        Else

            ' Stocke le TabItem
            gSelectedTabItem = oSelectedTab

            ' Initialise le controle
            CType(oSelectedTab.Content, IVisibilityTarget).refreshOption(True)

        End If

    End Sub

    ''' <summary>
    ''' Notification de changement de propriete
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)

        ' On notifie
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

    End Sub

    ''' <summary>
    ''' Initialisation du focus
    ''' </summary>
    Private Sub Options_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded

        ' Met le focus sur le champs de saisie
        Me.Dispatcher.BeginInvoke(New Action(AddressOf InitFocus))

    End Sub

    ''' <summary>
    ''' Initialisation du focus
    ''' </summary>
    Private Sub InitFocus()

        ' Timer de 500 ms
        Dim oDispatchTimer As New DispatcherTimer()
        ' Loaded first defers through the Dispatcher, then this timer waits another 500 ms before
        ' focusing the text field. The tick handler removes itself, so focus and select-all run
        ' once per opening. With empty text, the selection has zero length.
        oDispatchTimer.Interval = TimeSpan.FromMilliseconds(500)

        ' Ajout d'un gestionnaire d'evenement
        AddHandler oDispatchTimer.Tick, AddressOf OnDispatchDelayTick

        ' Lancement du timer
        oDispatchTimer.Start()

    End Sub

    ''' <summary>
    ''' Execute une fois le timer termine : Focus sur champs de saisie
    ''' </summary>
    Private Sub OnDispatchDelayTick(ByVal sender As Object, ByVal e As EventArgs)

        ' Retrait du gestionnaire d'evenement
        RemoveHandler CType(sender, DispatcherTimer).Tick, AddressOf OnDispatchDelayTick
        CType(sender, DispatcherTimer).Stop()

        ' Pointeur sur le champs de saisie
        Dim obj As TextBox = OptTable.txtNom

        ' Focus
        obj.Focus()

        ' Selectionne la totalite du texte
        obj.Select(0, obj.Text.Length)

    End Sub

End Class
