Option Strict On
Option Explicit On


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class Joueur
    Inherits System.Windows.Controls.UserControl

    Private _isInitialized As Boolean

    '''<summary>
    '''LayoutRoot Nom de contrôle.
    '''</summary>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid

    '''<summary>
    '''MainGrid Nom de contrôle.
    '''</summary>
    Friend WithEvents MainGrid As Global.System.Windows.Controls.Grid

    '''<summary>
    '''NameBorder Nom de contrôle.
    '''</summary>
    Friend WithEvents NameBorder As Global.System.Windows.Controls.Border

    '''<summary>
    '''InfoGrid Nom de contrôle.
    '''</summary>
    Friend WithEvents InfoGrid As Global.System.Windows.Controls.Grid

    '''<summary>
    '''RobotCheckBox Nom de contrôle.
    '''</summary>
    Friend WithEvents RobotCheckBox As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CoteComboBox Nom de contrôle.
    '''</summary>
    Friend WithEvents CoteComboBox As Global.System.Windows.Controls.ComboBox

    '''<summary>
    '''TitleBar Nom de contrôle.
    '''</summary>
    Friend WithEvents TitleBar As Global.System.Windows.Controls.StackPanel

    '''<summary>
    '''SexeIcon Nom de contrôle.
    '''</summary>
    Friend WithEvents SexeIcon As Global.System.Windows.Controls.Image

    '''<summary>
    '''NomText Nom de contrôle.
    '''</summary>
    Friend WithEvents NomText As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''BotCoteText Nom de contrôle.
    '''</summary>
    Friend WithEvents BotCoteText As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''ScoreText Nom de contrôle.
    '''</summary>
    Friend WithEvents ScoreText As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''BonusStack Nom de contrôle.
    '''</summary>
    Friend WithEvents BonusStack As Global.System.Windows.Controls.StackPanel

    '''<summary>
    '''BonusLabel Nom de contrôle.
    '''</summary>
    Friend WithEvents BonusLabel As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''BonusText Nom de contrôle.
    '''</summary>
    Friend WithEvents BonusText As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''ScrollHost Nom de contrôle.
    '''</summary>
    Friend WithEvents ScrollHost As Global.System.Windows.Controls.ScrollViewer

    '''<summary>
    '''WordListGrid Nom de contrôle.
    '''</summary>
    Friend WithEvents WordListGrid As Global.System.Windows.Controls.Grid

    '''<summary>
    '''WordsGrid Nom de contrôle.
    '''</summary>
    Friend WithEvents WordsGrid As Global.System.Windows.Controls.DataGrid

    '''<summary>
    ''' InitializeComponent()
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _isInitialized Then
            Return
        End If
        _isInitialized = True
        Global.System.Windows.Application.LoadComponent(Me, New System.Uri(EncryptedResources.LoadString(-2087661434), Global.System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName(EncryptedResources.LoadString(-2087660298)), Global.System.Windows.Controls.Grid)
        Me.MainGrid = CType(Me.FindName(EncryptedResources.LoadString(-2087661396)), Global.System.Windows.Controls.Grid)
        Me.NameBorder = CType(Me.FindName(EncryptedResources.LoadString(-2087661379)), Global.System.Windows.Controls.Border)
        Me.InfoGrid = CType(Me.FindName(EncryptedResources.LoadString(-2087657653)), Global.System.Windows.Controls.Grid)
        Me.RobotCheckBox = CType(Me.FindName(EncryptedResources.LoadString(-2087657637)), Global.System.Windows.Controls.CheckBox)
        Me.CoteComboBox = CType(Me.FindName(EncryptedResources.LoadString(-2087657624)), Global.System.Windows.Controls.ComboBox)
        Me.TitleBar = CType(Me.FindName(EncryptedResources.LoadString(-2087657610)), Global.System.Windows.Controls.StackPanel)
        Me.SexeIcon = CType(Me.FindName(EncryptedResources.LoadString(-2087657719)), Global.System.Windows.Controls.Image)
        Me.NomText = CType(Me.FindName(EncryptedResources.LoadString(-2087657705)), Global.System.Windows.Controls.TextBlock)
        Me.BotCoteText = CType(Me.FindName(EncryptedResources.LoadString(-2087657694)), Global.System.Windows.Controls.TextBlock)
        Me.ScoreText = CType(Me.FindName(EncryptedResources.LoadString(-2087657675)), Global.System.Windows.Controls.TextBlock)
        Me.BonusStack = CType(Me.FindName(EncryptedResources.LoadString(-2087657534)), Global.System.Windows.Controls.StackPanel)
        Me.BonusLabel = CType(Me.FindName(EncryptedResources.LoadString(-2087657515)), Global.System.Windows.Controls.TextBlock)
        Me.BonusText = CType(Me.FindName(EncryptedResources.LoadString(-2087657502)), Global.System.Windows.Controls.TextBlock)
        Me.ScrollHost = CType(Me.FindName(EncryptedResources.LoadString(-2087660714)), Global.System.Windows.Controls.ScrollViewer)
        Me.WordListGrid = CType(Me.FindName(EncryptedResources.LoadString(-2087657485)), Global.System.Windows.Controls.Grid)
        Me.WordsGrid = CType(Me.FindName(EncryptedResources.LoadString(-2087657593)), Global.System.Windows.Controls.DataGrid)
    End Sub
End Class
