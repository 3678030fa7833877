Partial Public NotInheritable Class App

    Private _contentLoaded As Boolean

    ''' <summary>
    ''' The application's resources. App.xaml is not among the sources; Startup reads the time bar's
    ''' style from it, whose first setter holds the bar's brush, so that style is made here with a
    ''' blank brush in its place.
    ''' </summary>
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim timeBar As New Style()
        timeBar.Setters.Add(New Setter() With {.Value = New SolidColorBrush()})
        Resources.Add("StyleBarreDeTemps", timeBar)
    End Sub
End Class
