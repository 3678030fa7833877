Partial Public NotInheritable Class OptionsTable
    Inherits System.Windows.Controls.UserControl

    Private _contentLoaded As Boolean

    '''<summary>
    '''txtNom element.
    '''</summary>
    Friend WithEvents txtNom As System.Windows.Controls.TextBox

    '''<summary>
    '''updScore element.
    '''</summary>
    Friend WithEvents updScore As System.Windows.Controls.NumericUpDown

    '''<summary>
    '''UpdChrono element.
    '''</summary>
    Friend WithEvents UpdChrono As System.Windows.Controls.DomainUpDown

    '''<summary>
    '''chkVidage element.
    '''</summary>
    Friend WithEvents chkVidage As System.Windows.Controls.CheckBox

    '''<summary>
    '''chkNoVidageFirst element.
    '''</summary>
    Friend WithEvents chkNoVidageFirst As System.Windows.Controls.CheckBox

    '''<summary>
    '''cbxBotCote element.
    '''</summary>
    Friend WithEvents cbxBotCote As System.Windows.Controls.ComboBox

    '''<summary>
    '''cbxBotSpeed element.
    '''</summary>
    Friend WithEvents cbxBotSpeed As System.Windows.Controls.ComboBox

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        System.Windows.Application.LoadComponent(Me, New System.Uri("/EvdaLio;component/Settings/GameSettings/OptionsTable.xaml", System.UriKind.Relative))
        Me.txtNom = CType(Me.FindName("txtNom"), System.Windows.Controls.TextBox)
        Me.updScore = CType(Me.FindName("updScore"), System.Windows.Controls.NumericUpDown)
        Me.UpdChrono = CType(Me.FindName("UpdChrono"), System.Windows.Controls.DomainUpDown)
        Me.chkVidage = CType(Me.FindName("chkVidage"), System.Windows.Controls.CheckBox)
        Me.chkNoVidageFirst = CType(Me.FindName("chkNoVidageFirst"), System.Windows.Controls.CheckBox)
        Me.cbxBotCote = CType(Me.FindName("cbxBotCote"), System.Windows.Controls.ComboBox)
        Me.cbxBotSpeed = CType(Me.FindName("cbxBotSpeed"), System.Windows.Controls.ComboBox)
    End Sub
End Class
