Partial Public NotInheritable Class Options

    Friend WithEvents LayoutRoot As Grid
    Friend WithEvents TabCtrl As TabControl
    Friend WithEvents GameTab As TabItem
    Friend WithEvents OptTable As OptionsTable
    Friend WithEvents GeneralTab As TabItem
    Friend WithEvents OptGen As OptionsUI
    Friend WithEvents ValidateButton As Button
    Friend WithEvents CancelButton As Button

    Private _contentLoaded As Boolean

    ''' <summary>
    ''' Builds what Options.xaml declares: the game and general tabs, then OK and Cancel.
    ''' </summary>
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Me.Width = 500
        Me.Height = 400
        Me.LayoutRoot = New Grid() With {.Name = "LayoutRoot", .Margin = New Thickness(2)}
        Me.LayoutRoot.RowDefinitions.Add(New RowDefinition())
        Me.LayoutRoot.RowDefinitions.Add(New RowDefinition() With {.Height = GridLength.Auto})
        Me.TabCtrl = New TabControl() With {.Name = "TabCtrl"}
        Me.OptTable = New OptionsTable() With {.Name = "OptTable"}
        Me.GameTab = New TabItem() With {.Name = "GameTab", .Header = "Partie", .Content = Me.OptTable}
        Me.OptGen = New OptionsUI() With {.Name = "OptGen"}
        Me.GeneralTab = New TabItem() With {.Name = "GeneralTab", .Header = "Générales", .Content = Me.OptGen}
        Me.TabCtrl.Items.Add(Me.GameTab)
        Me.TabCtrl.Items.Add(Me.GeneralTab)
        Me.ValidateButton = New Button() With {.Name = "ValidateButton", .Content = "OK", .Width = 75, .Height = 23,
            .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(0, 12, 79, 0)}
        Me.CancelButton = New Button() With {.Name = "CancelButton", .Content = "Annuler", .Width = 75, .Height = 23,
            .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(0, 12, 0, 0)}
        AddHandler Me.ValidateButton.Click, AddressOf btnValider_Click
        AddHandler Me.CancelButton.Click, AddressOf btnAnnuler_Click
        Me.ValidateButton.SetValue(Grid.RowProperty, 1)
        Me.CancelButton.SetValue(Grid.RowProperty, 1)
        Me.LayoutRoot.Children.Add(Me.TabCtrl)
        Me.LayoutRoot.Children.Add(Me.ValidateButton)
        Me.LayoutRoot.Children.Add(Me.CancelButton)
        Me.Content = Me.LayoutRoot
    End Sub
End Class
