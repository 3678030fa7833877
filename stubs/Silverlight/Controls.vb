' Stands in for the Silverlight runtime (System.Windows.Controls): controls as plain objects that
' keep their values, children and items; events are raised by the Raise... methods or by the
' property changes that raise them in Silverlight. No drawing, no layout.

Namespace System.Windows.Controls

    Public Delegate Sub SelectionChangedEventHandler(sender As Object, e As SelectionChangedEventArgs)
    Public Delegate Sub TextChangedEventHandler(sender As Object, e As TextChangedEventArgs)

    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
        Public Sub New(removedItems As IList, addedItems As IList)
            Me.RemovedItems = removedItems
            Me.AddedItems = addedItems
        End Sub
        Public ReadOnly Property RemovedItems As IList
        Public ReadOnly Property AddedItems As IList
    End Class

    Public NotInheritable Class TextChangedEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Enum Orientation
        Vertical
        Horizontal
    End Enum

    Public Class Control
        Inherits FrameworkElement
        Private Shared _focused As Control

        Public Property IsEnabled As Boolean = True
        Public Property Background As Brush
        Public Property Foreground As Brush = New SolidColorBrush(Colors.Black)
        Public Property BorderBrush As Brush
        Public Property BorderThickness As Thickness
        Public Property Padding As Thickness
        Public Property FontSize As Double = 11
        Public Property FontFamily As FontFamily
        Public Property FontWeight As FontWeight = FontWeights.Normal
        Public Property FontStyle As FontStyle

        ' The focus moves here: the control that had it gets LostFocus, this one GotFocus.
        Public Function Focus() As Boolean
            If Not IsEnabled OrElse Visibility <> Visibility.Visible Then Return False
            If _focused Is Me Then Return True
            Dim old = _focused
            _focused = Me
            If old IsNot Nothing Then old.RaiseFocus(False)
            RaiseFocus(True)
            Return True
        End Function
    End Class

    Public Class ContentControl
        Inherits Control
        Private _content As Object

        Public Property Content As Object
            Get
                Return _content
            End Get
            Set(value As Object)
                SetChild(_content, value)
            End Set
        End Property

        Friend Overrides Function ChildElements() As IEnumerable(Of UIElement)
            Return OneChild(_content)
        End Function
    End Class

    Public Class UserControl
        Inherits Control
        Private _content As UIElement

        Public Property Content As UIElement
            Get
                Return _content
            End Get
            Set(value As UIElement)
                SetChild(_content, value)
            End Set
        End Property

        Friend Overrides Function ChildElements() As IEnumerable(Of UIElement)
            Return OneChild(_content)
        End Function
    End Class

    ' Items that are elements get their parent link: panel children, list items.
    Public MustInherit Class ParentedCollection(Of T)
        Inherits Collection(Of T)
        Private ReadOnly _owner As UIElement
        Friend Sub New(owner As UIElement)
            _owner = owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            _owner.Adopt(item)
            MyBase.InsertItem(index, item)
        End Sub
        Protected Overrides Sub SetItem(index As Integer, item As T)
            _owner.Disown(Me(index))
            _owner.Adopt(item)
            MyBase.SetItem(index, item)
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            _owner.Disown(Me(index))
            MyBase.RemoveItem(index)
        End Sub
        Protected Overrides Sub ClearItems()
            For Each it In Me
                _owner.Disown(it)
            Next
            MyBase.ClearItems()
        End Sub
    End Class

    Public NotInheritable Class UIElementCollection
        Inherits ParentedCollection(Of UIElement)
        Friend Sub New(owner As UIElement)
            MyBase.New(owner)
        End Sub
    End Class

    Public MustInherit Class Panel
        Inherits FrameworkElement
        Public Sub New()
            Children = New UIElementCollection(Me)
        End Sub
        Public ReadOnly Property Children As UIElementCollection
        Public Property Background As Brush
        Friend Overrides Function ChildElements() As IEnumerable(Of UIElement)
            Return Children
        End Function
    End Class

    Public NotInheritable Class RowDefinition
        Inherits DependencyObject
        Public Property Height As New GridLength(1, GridUnitType.Star)
        ''' <summary>
        ''' Only a Pixel height is reported here, and Star or Auto rows give 0 because nothing is
        ''' laid out; in Silverlight, ActualHeight is the height that layout gave the row.
        ''' </summary>
        Public ReadOnly Property ActualHeight As Double
            Get
                Return If(Height.GridUnitType = GridUnitType.Pixel, Height.Value, 0)
            End Get
        End Property
    End Class

    Public NotInheritable Class ColumnDefinition
        Inherits DependencyObject
        Public Property Width As New GridLength(1, GridUnitType.Star)
        ''' <summary>
        ''' Only a Pixel width is reported, and Star or Auto columns give 0; in Silverlight,
        ''' ActualWidth comes from layout.
        ''' </summary>
        Public ReadOnly Property ActualWidth As Double
            Get
                Return If(Width.GridUnitType = GridUnitType.Pixel, Width.Value, 0)
            End Get
        End Property
    End Class

    Public NotInheritable Class RowDefinitionCollection
        Inherits Collection(Of RowDefinition)
    End Class

    Public NotInheritable Class ColumnDefinitionCollection
        Inherits Collection(Of ColumnDefinition)
    End Class

    Public Class Grid
        Inherits Panel
        Public Shared ReadOnly RowProperty As DependencyProperty = DependencyProperty.RegisterAttached("Row", GetType(Integer), GetType(Grid), Nothing)
        Public Shared ReadOnly ColumnProperty As DependencyProperty = DependencyProperty.RegisterAttached("Column", GetType(Integer), GetType(Grid), Nothing)
        Public Shared ReadOnly ColumnSpanProperty As DependencyProperty = DependencyProperty.RegisterAttached("ColumnSpan", GetType(Integer), GetType(Grid), New PropertyMetadata(1))

        Public ReadOnly Property RowDefinitions As New RowDefinitionCollection
        Public ReadOnly Property ColumnDefinitions As New ColumnDefinitionCollection
    End Class

    Public Class Canvas
        Inherits Panel
        Public Shared ReadOnly ZIndexProperty As DependencyProperty = DependencyProperty.RegisterAttached("ZIndex", GetType(Integer), GetType(Canvas), Nothing)
    End Class

    Public Class StackPanel
        Inherits Panel
        Public Property Orientation As Orientation
    End Class

    Public Class Border
        Inherits FrameworkElement
        Private _child As UIElement
        Public Property Background As Brush
        Public Property BorderBrush As Brush
        Public Property BorderThickness As Thickness
        Public Property Padding As Thickness

        Public Property Child As UIElement
            Get
                Return _child
            End Get
            Set(value As UIElement)
                SetChild(_child, value)
            End Set
        End Property

        Friend Overrides Function ChildElements() As IEnumerable(Of UIElement)
            Return OneChild(_child)
        End Function
    End Class

    Public NotInheritable Class Viewbox
        Inherits FrameworkElement
        Private _child As UIElement
        Public Property Stretch As Stretch = Stretch.Uniform

        Public Property Child As UIElement
            Get
                Return _child
            End Get
            Set(value As UIElement)
                SetChild(_child, value)
            End Set
        End Property

        Friend Overrides Function ChildElements() As IEnumerable(Of UIElement)
            Return OneChild(_child)
        End Function
    End Class

    Public NotInheritable Class TextBlock
        Inherits FrameworkElement
        Public Property Text As String = String.Empty
        Public Property Foreground As Brush = New SolidColorBrush(Colors.Black)
        Public Property FontSize As Double = 11
        Public Property FontFamily As FontFamily
        Public Property FontWeight As FontWeight = FontWeights.Normal
        Public Property FontStyle As FontStyle
        Public Property TextAlignment As TextAlignment = TextAlignment.Left
    End Class

    Public Class TextBox
        Inherits Control
        Private _text As String = String.Empty

        Public Property IsReadOnly As Boolean
        Public Property SelectionBackground As Brush
        Public Property SelectionForeground As Brush
        Public Property SelectionStart As Integer
        Public Property SelectionLength As Integer

        Public Event TextChanged As TextChangedEventHandler

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                value = If(value, String.Empty)
                If value = _text Then Return
                _text = value
                [Select](SelectionStart, SelectionLength)
                RaiseEvent TextChanged(Me, New TextChangedEventArgs With {.OriginalSource = Me})
            End Set
        End Property

        ''' <summary>
        ''' Start and length are only capped at the end of the text, so negative values are kept;
        ''' Silverlight throws ArgumentOutOfRangeException for a negative start or length.
        ''' </summary>
        Public Sub [Select](start As Integer, length As Integer)
            SelectionStart = Math.Min(start, _text.Length)
            SelectionLength = Math.Min(length, _text.Length - SelectionStart)
        End Sub
    End Class

    Public NotInheritable Class Image
        Inherits FrameworkElement
        Public Property Source As ImageSource
        Public Property Stretch As Stretch = Stretch.Uniform
    End Class

    ''' <summary>
    ''' There are only three states, and Play goes straight to Playing. There is no Opening or
    ''' Buffering state and no MediaOpened or CurrentStateChanged event, which Silverlight's
    ''' MediaElement has as media opens and plays.
    ''' </summary>
    Public Enum MediaElementState
        Closed
        Playing
        Stopped
    End Enum

    ' Plays nothing: keeps its source, position and state.
    Public NotInheritable Class MediaElement
        Inherits FrameworkElement
        Public Property Source As Uri
        Public Property Position As TimeSpan
        Public Property CurrentState As MediaElementState = MediaElementState.Closed
        Public Sub Play()
            CurrentState = MediaElementState.Playing
        End Sub
        Public Sub [Stop]()
            Position = TimeSpan.Zero
            CurrentState = MediaElementState.Stopped
        End Sub
    End Class

    Public Class Button
        Inherits ButtonBase
    End Class

    Public Class CheckBox
        Inherits ToggleButton
    End Class

    Public NotInheritable Class ItemCollection
        Inherits ParentedCollection(Of Object)
        Friend Sub New(owner As UIElement)
            MyBase.New(owner)
        End Sub
    End Class

    Public Class ItemsControl
        Inherits Control
        Public Sub New()
            Items = New ItemCollection(Me)
        End Sub
        Public ReadOnly Property Items As ItemCollection
        Friend Overrides Function ChildElements() As IEnumerable(Of UIElement)
            Return Items.OfType(Of UIElement)()
        End Function
    End Class

    Public Class ComboBox
        Inherits Selector
        Public Property IsDropDownOpen As Boolean
    End Class

    Public Class ScrollViewer
        Inherits ContentControl
        Public ReadOnly Property VerticalOffset As Double
        ' Nothing is measured, so there is nothing to scroll.
        Public ReadOnly Property ScrollableHeight As Double
        Public Sub ScrollToVerticalOffset(offset As Double)
            _VerticalOffset = Math.Max(0, Math.Min(offset, ScrollableHeight))
        End Sub
    End Class

    Public NotInheritable Class ToolTipService
        Public Shared ReadOnly ToolTipProperty As DependencyProperty = DependencyProperty.RegisterAttached("ToolTip", GetType(Object), GetType(ToolTipService), Nothing)
        Public Shared Sub SetToolTip(element As DependencyObject, value As Object)
            element.SetValue(ToolTipProperty, value)
        End Sub
    End Class

    ' No dialog is shown: the user's choice is FileName, which the host sets beforehand (Nothing
    ' means the user cancels).
    Public NotInheritable Class SaveFileDialog
        Public Shared Property FileName As String
        Public Property DefaultExt As String
        Public Property Filter As String
        Public Function ShowDialog() As Boolean?
            Return FileName IsNot Nothing
        End Function
        Public Function OpenFile() As IO.Stream
            Return IO.File.Create(FileName)
        End Function
    End Class

End Namespace

Namespace System.Windows.Controls.Primitives

    Public MustInherit Class ButtonBase
        Inherits ContentControl
        Public Property Command As ICommand
        Public Property CommandParameter As Object
        Public Event Click As RoutedEventHandler

        Protected Overridable Sub OnClick()
            RaiseEvent Click(Me, New RoutedEventArgs With {.OriginalSource = Me})
            If Command IsNot Nothing AndAlso Command.CanExecute(CommandParameter) Then Command.Execute(CommandParameter)
        End Sub

        ' What a user's click does: nothing while disabled.
        Public Sub RaiseClick()
            If IsEnabled Then OnClick()
        End Sub
    End Class

    Public Class ToggleButton
        Inherits ButtonBase
        Private _isChecked As Boolean? = False

        Public Event Checked As RoutedEventHandler
        Public Event Unchecked As RoutedEventHandler

        Public Property IsChecked As Boolean?
            Get
                Return _isChecked
            End Get
            Set(value As Boolean?)
                If Nullable.Equals(value, _isChecked) Then Return
                _isChecked = value
                Dim e As New RoutedEventArgs With {.OriginalSource = Me}
                If value = True Then
                    RaiseEvent Checked(Me, e)
                ElseIf value = False Then
                    RaiseEvent Unchecked(Me, e)
                End If
            End Set
        End Property

        ''' <summary>
        ''' A click turns False into True and True into False. From Nothing, the lifted comparison
        ''' gives Nothing, so the button stays Nothing. Silverlight's ToggleButton has IsThreeState
        ''' and an Indeterminate event; this stub has neither.
        ''' </summary>
        Protected Overrides Sub OnClick()
            IsChecked = Not _isChecked = True
            MyBase.OnClick()
        End Sub
    End Class

    Public Class Selector
        Inherits ItemsControl
        Private _index As Integer = -1

        Public Event SelectionChanged As SelectionChangedEventHandler

        ''' <summary>
        ''' Adding or removing items does not move _index here, whereas Silverlight's Selector
        ''' adjusts the selection as its items change; SelectedItem's getter checks the index
        ''' against Count.
        ''' </summary>
        Public Property SelectedIndex As Integer
            Get
                Return _index
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= Items.Count Then Throw New ArgumentOutOfRangeException(NameOf(value))
                If value = _index Then Return
                Dim old As Object = SelectedItem
                _index = value
                Dim removed As New List(Of Object)
                Dim added As New List(Of Object)
                If old IsNot Nothing Then removed.Add(old)
                If value >= 0 Then added.Add(Items(value))
                OnSelectionChanged(New SelectionChangedEventArgs(removed, added) With {.OriginalSource = Me})
            End Set
        End Property

        ' An item that the list does not hold is not selected.
        Public Property SelectedItem As Object
            Get
                Return If(_index >= 0 AndAlso _index < Items.Count, Items(_index), Nothing)
            End Get
            Set(value As Object)
                If value Is Nothing Then
                    SelectedIndex = -1
                ElseIf Items.Contains(value) Then
                    SelectedIndex = Items.IndexOf(value)
                End If
            End Set
        End Property

        Protected Overridable Sub OnSelectionChanged(e As SelectionChangedEventArgs)
            RaiseEvent SelectionChanged(Me, e)
        End Sub
    End Class

End Namespace
