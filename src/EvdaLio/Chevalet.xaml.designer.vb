Partial Public NotInheritable Class Chevalet

    Friend Chevalet As Grid

    Private _contentLoaded As Boolean

    ''' <summary>
    ''' Builds the rack: a grid named Chevalet with one column per slot, 0 to 7, each holding a
    ''' clear cell that a dropped tile is matched against. Chevalet.xaml is not among the sources.
    ''' </summary>
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Me.Chevalet = New Grid() With {.Name = "Chevalet"}
        For i As Integer = 0 To 7
            Me.Chevalet.ColumnDefinitions.Add(New ColumnDefinition())
            Dim cell As New Rectangle() With {.Fill = New SolidColorBrush(Colors.Transparent)}
            cell.SetValue(Grid.ColumnProperty, i)
            Me.Chevalet.Children.Add(cell)
        Next
        Me.Content = Me.Chevalet
    End Sub
End Class
