' Results window opened over a Table: construction disables that table's chat, and first load
' applies zoom, restarts the applause sound and focuses the active table's message input; OK
' closes it with True.
Imports System.Windows
Imports System.Windows.Controls

Public NotInheritable Partial Class Resultat
    Inherits ChildWindow
    Dim table_par As Table

    Public Sub New(ByVal table_parent As Table)
        InitializeComponent()
        table_par = table_parent
        table_parent.TchatTable.IsEnabled = False
    End Sub

    Private Sub Resultat_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Detaching here keeps this setup to the first Loaded event only.
        RemoveHandler Me.Loaded, AddressOf Resultat_Loaded
        UiHelpers.ApplyZoomTransform(Me)
        UiHelpers.RestartMedia(Lobby.Current.SndApplause)
        Lobby.ActiveTable.TchatTable.MessageInput.Focus()
    End Sub

#Region "Fermeture"
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnOK.Click
        Me.DialogResult = True
    End Sub

#End Region
End Class
