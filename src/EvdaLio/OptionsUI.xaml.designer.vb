Partial Public NotInheritable Class OptionsUI
    Inherits System.Windows.Controls.UserControl

    Private _contentLoaded As Boolean

    '''<summary>
    '''cbxLangue element.
    '''</summary>
    Friend WithEvents cbxLangue As System.Windows.Controls.ComboBox

    '''<summary>
    '''cbxStart element.
    '''</summary>
    Friend WithEvents cbxStart As System.Windows.Controls.ComboBox

    '''<summary>
    '''btnUpdate element.
    '''</summary>
    Friend WithEvents btnUpdate As System.Windows.Controls.Button

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        System.Windows.Application.LoadComponent(Me, New System.Uri("/EvdaLio;component/Settings/GameSettings/OptionsUI.xaml", System.UriKind.Relative))
        Me.cbxLangue = CType(Me.FindName("cbxLangue"), System.Windows.Controls.ComboBox)
        Me.cbxStart = CType(Me.FindName("cbxStart"), System.Windows.Controls.ComboBox)
        Me.btnUpdate = CType(Me.FindName("btnUpdate"), System.Windows.Controls.Button)
    End Sub
End Class
