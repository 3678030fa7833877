' Child window whose OK and Cancel buttons close it, reporting True or False through DialogResult.
Imports System.Windows.Controls

Partial Public NotInheritable Class QuitterTable
    Inherits ChildWindow

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Setting DialogResult closes the window.
        Me.DialogResult = False
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.DialogResult = True
    End Sub
End Class
