' Stands in for the Silverlight SDK and Silverlight Toolkit controls (ChildWindow, TabControl,
' DataGrid, GridSplitter, NumericUpDown, DomainUpDown, BusyIndicator, ContextMenu, MenuItem,
' ScrollViewerExtensions): plain objects that keep their values; no drawing.

Namespace System.Windows.Controls

    ' Show puts the window in the (invisible) plug-in's popup layer: it gets its Loaded; setting
    ' DialogResult or Close takes it away and raises Closed.
    Public Class ChildWindow
        Inherits ContentControl
        Private Shared ReadOnly _open As New List(Of ChildWindow)
        Private _dialogResult As Boolean?

        Public Property Title As Object
        Public Event Closed As EventHandler

        ' The windows shown and not closed, oldest first.
        Public Shared ReadOnly Property OpenWindows As IList(Of ChildWindow)
            Get
                Return _open.AsReadOnly()
            End Get
        End Property

        Public Property DialogResult As Boolean?
            Get
                Return _dialogResult
            End Get
            Set(value As Boolean?)
                _dialogResult = value
                Close()
            End Set
        End Property

        Public Sub Show()
            If _open.Contains(Me) Then Return
            _open.Add(Me)
            LoadTree()
        End Sub

        ''' <summary>
        ''' No Closing event comes before Closed, so closing cannot be cancelled here; Silverlight's
        ''' ChildWindow raises a cancellable Closing first, and Close goes no further when a handler
        ''' cancels it.
        ''' </summary>
        Public Sub Close()
            If Not _open.Contains(Me) Then Return
            _open.Remove(Me)
            UnloadTree()
            RaiseEvent Closed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class TabControl
        Inherits Selector
    End Class

    Public Class TabItem
        Inherits ContentControl
        Public Property Header As Object
    End Class

    Public Class DataGrid
        Inherits Control
        Public Property ItemsSource As IEnumerable
    End Class

    Public Class GridSplitter
        Inherits Control
    End Class

    Public Class BusyIndicator
        Inherits ContentControl
        Public Property IsBusy As Boolean
    End Class

    Public Class NumericUpDown
        Inherits Control
        ''' <summary>
        ''' Value keeps whatever is set, with no Minimum or Maximum; the Toolkit's NumericUpDown
        ''' coerces Value into its range, which is 0 to 100 by default.
        ''' </summary>
        Public Property Value As Double
    End Class

    Public Class DomainUpDown
        Inherits Control
        Public ReadOnly Property Items As New ObservableCollection(Of Object)
        Public Property CurrentIndex As Integer = -1

        Public Property Value As Object
            Get
                Return If(CurrentIndex >= 0 AndAlso CurrentIndex < Items.Count, Items(CurrentIndex), Nothing)
            End Get
            Set(value As Object)
                CurrentIndex = Items.IndexOf(value)
            End Set
        End Property
    End Class

    ' Opening and closing raise Opened and Closed.
    Public Class ContextMenu
        Inherits ItemsControl
        Private _isOpen As Boolean
        Public Property HorizontalOffset As Double
        Public Property VerticalOffset As Double
        Public Event Opened As RoutedEventHandler
        Public Event Closed As RoutedEventHandler

        Public Property IsOpen As Boolean
            Get
                Return _isOpen
            End Get
            Set(value As Boolean)
                If value = _isOpen Then Return
                _isOpen = value
                Dim e As New RoutedEventArgs With {.OriginalSource = Me}
                If value Then
                    RaiseEvent Opened(Me, e)
                Else
                    RaiseEvent Closed(Me, e)
                End If
            End Set
        End Property
    End Class

    Public Class MenuItem
        Inherits ItemsControl
        Public Property Header As Object
        Public Event Click As RoutedEventHandler

        Public Sub RaiseClick()
            If Not IsEnabled Then Return
            RaiseEvent Click(Me, New RoutedEventArgs With {.OriginalSource = Me})
        End Sub
    End Class

    Public NotInheritable Class ScrollViewerExtensions
        Public Shared Sub ScrollToBottom(viewer As ScrollViewer)
            viewer.ScrollToVerticalOffset(viewer.ScrollableHeight)
        End Sub
    End Class

End Namespace
