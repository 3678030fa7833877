Option Strict On
Option Explicit On


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class QuitterTable
    Inherits System.Windows.Controls.ChildWindow

    '''<summary>
    '''LayoutRoot Grid.
    '''</summary>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid

    '''<summary>
    '''tbkDemande TextBlock.
    '''</summary>
    Friend WithEvents tbkDemande As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''btnAccepter Button.
    '''</summary>
    Friend WithEvents btnAccepter As Global.System.Windows.Controls.Button

    '''<summary>
    '''btnRefuser Button.
    '''</summary>
    Friend WithEvents btnRefuser As Global.System.Windows.Controls.Button

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Global.System.Windows.Application.LoadComponent(Me, New System.Uri(EncryptedResources.LoadString(-2087661907), System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName(EncryptedResources.LoadString(-2087660298)), System.Windows.Controls.Grid)
        Me.tbkDemande = CType(Me.FindName(EncryptedResources.LoadString(-2087662235)), System.Windows.Controls.TextBlock)
        Me.btnAccepter = CType(Me.FindName(EncryptedResources.LoadString(-2087662220)), System.Windows.Controls.Button)
        Me.btnRefuser = CType(Me.FindName(EncryptedResources.LoadString(-2087662330)), System.Windows.Controls.Button)
    End Sub
End Class
