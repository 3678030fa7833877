Partial Public NotInheritable Class Grille

    Friend Grille As Grid

    Private _contentLoaded As Boolean

    ''' <summary>
    ''' Builds what Grille.xaml declares: the board's grid, named Grille, as the content.
    ''' </summary>
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Me.Grille = New Grid() With {.Name = "Grille"}
        Me.Content = Me.Grille
    End Sub
End Class
