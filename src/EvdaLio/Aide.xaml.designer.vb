Partial Public NotInheritable Class Aide

    Friend WithEvents LayoutRoot As Grid
    Friend WithEvents StackPanel1 As StackPanel
    Friend WithEvents btnPrevious As Button
    Friend WithEvents btnNext As Button
    Friend WithEvents btnHome As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents BusyIndicator1 As BusyIndicator
    Friend WithEvents Scroll As ScrollViewer
    Friend WithEvents txtAide As RichTextBox

    Private _contentLoaded As Boolean

    ''' <summary>
    ''' Builds what Aide.xaml declares: the buttons above the page, which sits in a scroll viewer
    ''' under the busy indicator. The back and forward buttons follow IsNotFirst and IsNotLast, as
    ''' their bindings do.
    ''' </summary>
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Me.Title = "Aide"
        Me.LayoutRoot = New Grid() With {.Name = "LayoutRoot"}
        Me.LayoutRoot.RowDefinitions.Add(New RowDefinition() With {.Height = GridLength.Auto})
        Me.LayoutRoot.RowDefinitions.Add(New RowDefinition())
        Me.StackPanel1 = New StackPanel() With {.Name = "StackPanel1", .Orientation = Orientation.Horizontal}
        Me.btnPrevious = New Button() With {.Name = "btnPrevious", .Content = "<"}
        Me.btnNext = New Button() With {.Name = "btnNext", .Content = ">"}
        Me.btnHome = New Button() With {.Name = "btnHome", .Content = "Accueil"}
        Me.btnClose = New Button() With {.Name = "btnClose", .Content = "Fermer"}
        For Each b As Button In {Me.btnPrevious, Me.btnNext, Me.btnHome, Me.btnClose}
            Me.StackPanel1.Children.Add(b)
        Next
        AddHandler Me.PropertyChanged, Sub(sender, e)
                                           Me.btnPrevious.IsEnabled = IsNotFirst
                                           Me.btnNext.IsEnabled = IsNotLast
                                       End Sub
        Me.txtAide = New RichTextBox() With {.Name = "txtAide", .IsReadOnly = True}
        Me.Scroll = New ScrollViewer() With {.Name = "Scroll", .Content = Me.txtAide}
        Me.BusyIndicator1 = New BusyIndicator() With {.Name = "BusyIndicator1", .Content = Me.Scroll}
        Me.BusyIndicator1.SetValue(Grid.RowProperty, 1)
        Me.LayoutRoot.Children.Add(Me.StackPanel1)
        Me.LayoutRoot.Children.Add(Me.BusyIndicator1)
        Me.Content = Me.LayoutRoot
    End Sub
End Class
