Option Strict On
Option Explicit On


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class Resultat
    Inherits System.Windows.Controls.ChildWindow

    '''<summary>
    '''LayoutRoot Grid.
    '''</summary>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid

    '''<summary>
    '''tbkResultat TextBlock.
    '''</summary>
    Friend WithEvents tbkResultat As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''btnOK Button.
    '''</summary>
    Friend WithEvents btnOK As Global.System.Windows.Controls.Button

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
        Global.System.Windows.Application.LoadComponent(Me, New System.Uri(EncryptedResources.LoadString(-2087662092), System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName(EncryptedResources.LoadString(-2087660298)), System.Windows.Controls.Grid)
        Me.tbkResultat = CType(Me.FindName(EncryptedResources.LoadString(-2087662168)), System.Windows.Controls.TextBlock)
        Me.btnOK = CType(Me.FindName(EncryptedResources.LoadString(-2087659112)), System.Windows.Controls.Button)
    End Sub
End Class
