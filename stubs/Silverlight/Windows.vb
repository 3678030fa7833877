' Stands in for the Silverlight runtime (System.Windows): plain objects whose properties keep their
' values and whose events can be raised; no drawing, no layout, no XAML reading.

Namespace System.Windows

    Public Delegate Sub RoutedEventHandler(sender As Object, e As RoutedEventArgs)
    Public Delegate Sub SizeChangedEventHandler(sender As Object, e As SizeChangedEventArgs)
    Public Delegate Sub StartupEventHandler(sender As Object, e As StartupEventArgs)
    Public Delegate Sub PropertyChangedCallback(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

    Public Class RoutedEventArgs
        Inherits EventArgs
        Public Property OriginalSource As Object
    End Class

    Public Class SizeChangedEventArgs
        Inherits RoutedEventArgs
        Public Sub New(previousSize As Size, newSize As Size)
            Me.PreviousSize = previousSize
            Me.NewSize = newSize
        End Sub
        Public ReadOnly Property PreviousSize As Size
        Public ReadOnly Property NewSize As Size
    End Class

    Public NotInheritable Class StartupEventArgs
        Inherits EventArgs
        Public Sub New(Optional initParams As IDictionary(Of String, String) = Nothing)
            Me.InitParams = If(initParams, New Dictionary(Of String, String))
        End Sub
        Public ReadOnly Property InitParams As IDictionary(Of String, String)
    End Class

    Public Class ApplicationUnhandledExceptionEventArgs
        Inherits EventArgs
        Public Sub New(ex As Exception, handled As Boolean)
            ExceptionObject = ex
            Me.Handled = handled
        End Sub
        Public Property ExceptionObject As Exception
        Public Property Handled As Boolean
    End Class

    Public NotInheritable Class DependencyPropertyChangedEventArgs
        Inherits EventArgs
        Public Sub New(dp As DependencyProperty, oldValue As Object, newValue As Object)
            [Property] = dp
            Me.OldValue = oldValue
            Me.NewValue = newValue
        End Sub
        Public ReadOnly Property [Property] As DependencyProperty
        Public ReadOnly Property OldValue As Object
        Public ReadOnly Property NewValue As Object
    End Class

    Public Class PropertyMetadata
        Public Sub New(defaultValue As Object)
            Me.DefaultValue = defaultValue
        End Sub
        Public Sub New(propertyChangedCallback As PropertyChangedCallback)
            Me.PropertyChangedCallback = propertyChangedCallback
        End Sub
        Public Sub New(defaultValue As Object, propertyChangedCallback As PropertyChangedCallback)
            Me.DefaultValue = defaultValue
            Me.PropertyChangedCallback = propertyChangedCallback
        End Sub
        Public Property DefaultValue As Object
        Public Property PropertyChangedCallback As PropertyChangedCallback
    End Class

    Public NotInheritable Class DependencyProperty
        Private Sub New(name As String, propertyType As Type, ownerType As Type, metadata As PropertyMetadata)
            Me.Name = name
            Me.PropertyType = propertyType
            Me.OwnerType = ownerType
            Me.Metadata = If(metadata, New PropertyMetadata(Nothing))
        End Sub
        Friend ReadOnly Name As String
        Friend ReadOnly PropertyType As Type
        Friend ReadOnly OwnerType As Type
        Friend ReadOnly Metadata As PropertyMetadata

        Public Shared Function RegisterAttached(name As String, propertyType As Type, ownerType As Type, defaultMetadata As PropertyMetadata) As DependencyProperty
            Return New DependencyProperty(name, propertyType, ownerType, defaultMetadata)
        End Function

        Friend Function DefaultValue() As Object
            If Metadata.DefaultValue IsNot Nothing Then Return Metadata.DefaultValue
            If PropertyType.IsValueType Then Return Activator.CreateInstance(PropertyType)
            Return Nothing
        End Function
    End Class

    Public Class DependencyObject
        Private ReadOnly _values As New Dictionary(Of DependencyProperty, Object)

        Public Function GetValue(dp As DependencyProperty) As Object
            Dim v As Object = Nothing
            If _values.TryGetValue(dp, v) Then Return v
            Return dp.DefaultValue()
        End Function

        Public Sub SetValue(dp As DependencyProperty, value As Object)
            Dim old As Object = GetValue(dp)
            If value IsNot Nothing AndAlso dp.PropertyType.IsValueType AndAlso value.GetType() IsNot dp.PropertyType Then
                value = Convert.ChangeType(value, dp.PropertyType)
            End If
            _values(dp) = value
            If dp.Metadata.PropertyChangedCallback IsNot Nothing AndAlso Not Equals(old, value) Then
                dp.Metadata.PropertyChangedCallback.Invoke(Me, New DependencyPropertyChangedEventArgs(dp, old, value))
            End If
        End Sub

        Public ReadOnly Property Dispatcher As Dispatcher
            Get
                Return Deployment.Current.Dispatcher
            End Get
        End Property
    End Class

    Public NotInheritable Class Deployment
        Inherits DependencyObject
        Private Shared ReadOnly _current As New Deployment
        Private ReadOnly _dispatcher As New Dispatcher
        Public Shared ReadOnly Property Current As Deployment
            Get
                Return _current
            End Get
        End Property
        Public Shadows ReadOnly Property Dispatcher As Dispatcher
            Get
                Return _dispatcher
            End Get
        End Property
    End Class

    ' The host creates the application, then raises Startup (RaiseStartup) as the plug-in would.
    Public Class Application
        Private Shared _current As Application
        Private _rootVisual As UIElement

        Public Sub New()
            _current = Me
        End Sub

        Public Shared ReadOnly Property Current As Application
            Get
                Return _current
            End Get
        End Property

        Public Property Resources As New ResourceDictionary

        Public Property RootVisual As UIElement
            Get
                Return _rootVisual
            End Get
            Set(value As UIElement)
                If _rootVisual IsNot Nothing Then Throw New InvalidOperationException("RootVisual is already set.")
                _rootVisual = value
                If value IsNot Nothing Then value.LoadTree()
            End Set
        End Property

        Public Event Startup As StartupEventHandler
        Public Event [Exit] As EventHandler
        Public Event UnhandledException As EventHandler(Of ApplicationUnhandledExceptionEventArgs)

        Public Sub RaiseStartup(e As StartupEventArgs)
            RaiseEvent Startup(Me, e)
        End Sub

        Public Sub RaiseExit()
            RaiseEvent [Exit](Me, EventArgs.Empty)
        End Sub

        Public Function RaiseUnhandledException(ex As Exception) As ApplicationUnhandledExceptionEventArgs
            Dim e As New ApplicationUnhandledExceptionEventArgs(ex, False)
            RaiseEvent UnhandledException(Me, e)
            Return e
        End Function

        ' No XAML is read: a component is left as its code builds it.
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
        End Sub

        ' The application package's files are the files in the program's folder: "content/a.txt"
        ' is <program folder>/content/a.txt. A missing file gives Nothing.
        Public Shared Function GetResourceStream(uriResource As Uri) As Resources.StreamResourceInfo
            Dim path = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, uriResource.OriginalString.TrimStart("/"c))
            If Not IO.File.Exists(path) Then Return Nothing
            Return New Resources.StreamResourceInfo(IO.File.OpenRead(path), Nothing)
        End Function
    End Class

    Public Class ResourceDictionary
        Inherits DependencyObject
        Implements IEnumerable
        Private ReadOnly _items As New Dictionary(Of Object, Object)

        Default Public Property Item(key As Object) As Object
            Get
                Dim v As Object = Nothing
                _items.TryGetValue(key, v)
                Return v
            End Get
            Set(value As Object)
                _items(key) = value
            End Set
        End Property

        Public Sub Add(key As Object, value As Object)
            _items.Add(key, value)
        End Sub

        Public Function Contains(key As Object) As Boolean
            Return _items.ContainsKey(key)
        End Function

        Public Function Remove(key As Object) As Boolean
            Return _items.Remove(key)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Friend ReadOnly Property Values As IEnumerable(Of Object)
            Get
                Return _items.Values
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public MustInherit Class SetterBase
        Inherits DependencyObject
    End Class

    Public NotInheritable Class Setter
        Inherits SetterBase
        Public Sub New()
        End Sub
        Public Sub New([property] As DependencyProperty, value As Object)
            Me.Property = [property]
            Me.Value = value
        End Sub
        Public Property [Property] As DependencyProperty
        Public Property Value As Object
    End Class

    Public NotInheritable Class SetterBaseCollection
        Inherits Collection(Of SetterBase)
    End Class

    Public NotInheritable Class Style
        Inherits DependencyObject
        Public ReadOnly Property Setters As New SetterBaseCollection
    End Class

    Public NotInheritable Class PropertyPath
        Inherits DependencyObject
        Public Sub New(path As String, ParamArray pathParameters As Object())
            Me.Path = path
        End Sub
        Public ReadOnly Property Path As String
    End Class

    Public Structure Point
        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
        Public Property X As Double
        Public Property Y As Double
    End Structure

    Public Structure Size
        ''' <summary>
        ''' Negative values are accepted here; Silverlight's Size throws ArgumentException for a
        ''' negative width or height.
        ''' </summary>
        Public Sub New(width As Double, height As Double)
            Me.Width = width
            Me.Height = height
        End Sub
        Public Property Width As Double
        Public Property Height As Double
    End Structure

    Public Structure Thickness
        Public Sub New(uniformLength As Double)
            Me.New(uniformLength, uniformLength, uniformLength, uniformLength)
        End Sub
        Public Sub New(left As Double, top As Double, right As Double, bottom As Double)
            Me.Left = left
            Me.Top = top
            Me.Right = right
            Me.Bottom = bottom
        End Sub
        Public Property Left As Double
        Public Property Top As Double
        Public Property Right As Double
        Public Property Bottom As Double
    End Structure

    Public Enum GridUnitType
        Auto
        Pixel
        Star
    End Enum

    Public Structure GridLength
        Public Sub New(pixels As Double)
            Me.New(pixels, GridUnitType.Pixel)
        End Sub
        Public Sub New(value As Double, type As GridUnitType)
            Me.Value = value
            GridUnitType = type
        End Sub
        Public ReadOnly Property Value As Double
        Public ReadOnly Property GridUnitType As GridUnitType
        Public Shared ReadOnly Property Auto As GridLength
            Get
                Return New GridLength(1, GridUnitType.Auto)
            End Get
        End Property
    End Structure

    Public Structure Duration
        Public Sub New(timeSpan As TimeSpan)
            Me.TimeSpan = timeSpan
        End Sub
        Public ReadOnly Property TimeSpan As TimeSpan
        Public Shared Widening Operator CType(timeSpan As TimeSpan) As Duration
            Return New Duration(timeSpan)
        End Operator
    End Structure

    Public Enum Visibility
        Visible
        Collapsed
    End Enum

    Public Enum HorizontalAlignment
        Left
        Center
        Right
        Stretch
    End Enum

    Public Enum VerticalAlignment
        Top
        Center
        Bottom
        Stretch
    End Enum

    Public Enum TextAlignment
        Center
        Left
        Right
        Justify
    End Enum

    Public Structure FontWeight
        Friend Weight As Integer
        Public Shared Operator =(a As FontWeight, b As FontWeight) As Boolean
            Return a.Weight = b.Weight
        End Operator
        Public Shared Operator <>(a As FontWeight, b As FontWeight) As Boolean
            Return a.Weight <> b.Weight
        End Operator
    End Structure

    ''' <summary>
    ''' Only Normal and Bold exist here; Silverlight's FontWeights also has others, such as Light
    ''' and SemiBold.
    ''' </summary>
    Public NotInheritable Class FontWeights
        Private Shared Function W(n As Integer) As FontWeight
            Return New FontWeight With {.Weight = n}
        End Function
        Public Shared ReadOnly Property Normal As FontWeight
            Get
                Return W(400)
            End Get
        End Property
        Public Shared ReadOnly Property Bold As FontWeight
            Get
                Return W(700)
            End Get
        End Property
    End Class

    Public Structure FontStyle
        Friend Italic As Boolean
    End Structure

    Public NotInheritable Class FontStyles
        Public Shared ReadOnly Property Normal As FontStyle
            Get
                Return New FontStyle
            End Get
        End Property
        Public Shared ReadOnly Property Italic As FontStyle
            Get
                Return New FontStyle With {.Italic = True}
            End Get
        End Property
    End Class

    Public Structure FontStretch
        Friend Stretch As Integer
    End Structure

    Public NotInheritable Class TextDecorationCollection
    End Class

    Public NotInheritable Class TextDecorations
        Private Shared ReadOnly _underline As New TextDecorationCollection
        Public Shared ReadOnly Property Underline As TextDecorationCollection
            Get
                Return _underline
            End Get
        End Property
    End Class

    ' Events that bubble (keys, mouse buttons, mouse moves) go from the element to its parents
    ' until one marks them handled. The Raise... methods let a host or a test raise them.
    Public Class UIElement
        Inherits DependencyObject

        Friend ParentElement As UIElement
        Friend IsLoadedInTree As Boolean

        Public Property Visibility As Visibility
        Public Property Opacity As Double = 1
        Public Property RenderTransform As Transform

        Public Event KeyDown As KeyEventHandler
        Public Event KeyUp As KeyEventHandler
        Public Event MouseLeftButtonDown As MouseButtonEventHandler
        Public Event MouseLeftButtonUp As MouseButtonEventHandler
        Public Event MouseRightButtonDown As MouseButtonEventHandler
        Public Event MouseMove As MouseEventHandler
        Public Event MouseEnter As MouseEventHandler
        Public Event MouseLeave As MouseEventHandler
        Public Event GotFocus As RoutedEventHandler
        Public Event LostFocus As RoutedEventHandler

        Protected Overridable Sub OnKeyDown(e As KeyEventArgs)
        End Sub
        Protected Overridable Sub OnKeyUp(e As KeyEventArgs)
        End Sub
        Protected Overridable Sub OnMouseLeftButtonDown(e As MouseButtonEventArgs)
        End Sub
        Protected Overridable Sub OnMouseLeftButtonUp(e As MouseButtonEventArgs)
        End Sub
        Protected Overridable Sub OnMouseRightButtonDown(e As MouseButtonEventArgs)
        End Sub
        Protected Overridable Sub OnMouseMove(e As MouseEventArgs)
        End Sub

        Private Sub Route(e As RoutedEventArgs, fire As Action(Of UIElement))
            If e.OriginalSource Is Nothing Then e.OriginalSource = Me
            Dim el As UIElement = Me
            While el IsNot Nothing
                fire(el)
                If TypeOf e Is KeyEventArgs AndAlso DirectCast(e, KeyEventArgs).Handled Then Exit While
                If TypeOf e Is MouseButtonEventArgs AndAlso DirectCast(e, MouseButtonEventArgs).Handled Then Exit While
                el = el.ParentElement
            End While
        End Sub

        Public Sub RaiseKeyDown(e As KeyEventArgs)
            Route(e, Sub(el)
                         el.OnKeyDown(e)
                         el.FireKey(True, e)
                     End Sub)
        End Sub

        Public Sub RaiseKeyUp(e As KeyEventArgs)
            Route(e, Sub(el)
                         el.OnKeyUp(e)
                         el.FireKey(False, e)
                     End Sub)
        End Sub

        Public Sub RaiseMouseLeftButtonDown(e As MouseButtonEventArgs)
            Route(e, Sub(el)
                         el.OnMouseLeftButtonDown(e)
                         el.FireMouse(1, e)
                     End Sub)
        End Sub

        Public Sub RaiseMouseLeftButtonUp(e As MouseButtonEventArgs)
            Route(e, Sub(el)
                         el.OnMouseLeftButtonUp(e)
                         el.FireMouse(2, e)
                     End Sub)
        End Sub

        Public Sub RaiseMouseRightButtonDown(e As MouseButtonEventArgs)
            Route(e, Sub(el)
                         el.OnMouseRightButtonDown(e)
                         el.FireMouse(3, e)
                     End Sub)
        End Sub

        Public Sub RaiseMouseMove(e As MouseEventArgs)
            Route(e, Sub(el)
                         el.OnMouseMove(e)
                         el.FireMouse(4, e)
                     End Sub)
        End Sub

        Public Sub RaiseMouseEnter(e As MouseEventArgs)
            RaiseEvent MouseEnter(Me, e)
        End Sub

        Public Sub RaiseMouseLeave(e As MouseEventArgs)
            RaiseEvent MouseLeave(Me, e)
        End Sub

        Private Sub FireKey(down As Boolean, e As KeyEventArgs)
            If down Then
                RaiseEvent KeyDown(Me, e)
            Else
                RaiseEvent KeyUp(Me, e)
            End If
        End Sub

        Private Sub FireMouse(kind As Integer, e As MouseEventArgs)
            Select Case kind
                Case 1 : RaiseEvent MouseLeftButtonDown(Me, CType(e, MouseButtonEventArgs))
                Case 2 : RaiseEvent MouseLeftButtonUp(Me, CType(e, MouseButtonEventArgs))
                Case 3 : RaiseEvent MouseRightButtonDown(Me, CType(e, MouseButtonEventArgs))
                Case 4 : RaiseEvent MouseMove(Me, e)
            End Select
        End Sub

        ''' <summary>
        ''' Focus events reach this element alone here; in Silverlight, GotFocus and LostFocus
        ''' bubble up to the parents.
        ''' </summary>
        Friend Sub RaiseFocus(got As Boolean)
            If got Then
                RaiseEvent GotFocus(Me, New RoutedEventArgs With {.OriginalSource = Me})
            Else
                RaiseEvent LostFocus(Me, New RoutedEventArgs With {.OriginalSource = Me})
            End If
        End Sub

        ''' <summary>
        ''' Capture always reports success here, and nothing is captured; Silverlight returns false
        ''' when the capture cannot be taken.
        ''' </summary>
        Public Function CaptureMouse() As Boolean
            Return True
        End Function

        Public Sub ReleaseMouseCapture()
        End Sub

        Public Overridable Sub UpdateLayout()
        End Sub

        ' Without layout every element sits at the same place: the transform is the identity.
        Public Function TransformToVisual(visual As UIElement) As GeneralTransform
            Return New TranslateTransform
        End Function

        ' The logical children: panel children, content, child.
        Friend Overridable Function ChildElements() As IEnumerable(Of UIElement)
            Return Array.Empty(Of UIElement)()
        End Function

        Friend Overridable Sub OnLoaded()
        End Sub

        Friend Sub LoadTree()
            If IsLoadedInTree Then Return
            IsLoadedInTree = True
            OnLoaded()
            For Each c In ChildElements().ToList()
                c.LoadTree()
            Next
        End Sub

        ' Keeps the parent link of an element put in a panel, a content or a child slot; in a
        ' loaded tree the newcomer gets its Loaded. An element has one parent at a time.
        Friend Sub Adopt(child As Object)
            Dim el = TryCast(child, UIElement)
            If el Is Nothing Then Return
            If el.ParentElement IsNot Nothing AndAlso el.ParentElement IsNot Me Then
                Throw New InvalidOperationException("Element is already the child of another element.")
            End If
            el.ParentElement = Me
            If IsLoadedInTree Then el.LoadTree()
        End Sub

        ' A one-child slot (content, child) takes value in place of the element it held.
        Friend Sub SetChild(Of T)(ByRef slot As T, value As T)
            Disown(slot)
            slot = value
            Adopt(value)
        End Sub

        Friend Shared Function OneChild(child As Object) As IEnumerable(Of UIElement)
            Dim el = TryCast(child, UIElement)
            Return If(el Is Nothing, Array.Empty(Of UIElement)(), {el})
        End Function

        Friend Sub Disown(child As Object)
            Dim el = TryCast(child, UIElement)
            If el IsNot Nothing AndAlso el.ParentElement Is Me Then
                el.ParentElement = Nothing
                el.UnloadTree()
            End If
        End Sub

        ' Out of the tree: the next entry raises Loaded again.
        Friend Sub UnloadTree()
            If Not IsLoadedInTree Then Return
            IsLoadedInTree = False
            For Each c In ChildElements()
                c.UnloadTree()
            Next
        End Sub
    End Class

    Public Class FrameworkElement
        Inherits UIElement

        Private _width As Double = Double.NaN
        Private _height As Double = Double.NaN

        Public Property Name As String = String.Empty
        Public Property Tag As Object
        ''' <summary>
        ''' DataContext is only stored here, so a child does not see its parent's value; in
        ''' Silverlight, DataContext is inherited down the tree by elements that do not set their
        ''' own.
        ''' </summary>
        Public Property DataContext As Object
        Public Property Resources As New ResourceDictionary
        ''' <summary>
        ''' A style set here is only stored, and none of its setters reaches the element's
        ''' properties; Silverlight applies the setters' values to the element.
        ''' </summary>
        Public Property Style As Style
        Public Property Cursor As Cursor
        Public Property Margin As Thickness
        Public Property HorizontalAlignment As HorizontalAlignment = HorizontalAlignment.Stretch
        Public Property VerticalAlignment As VerticalAlignment = VerticalAlignment.Stretch

        Public Event Loaded As RoutedEventHandler
        Public Event SizeChanged As SizeChangedEventHandler
        Public Event LayoutUpdated As EventHandler

        Public ReadOnly Property Parent As DependencyObject
            Get
                Return ParentElement
            End Get
        End Property

        Public Property Width As Double
            Get
                Return _width
            End Get
            Set(value As Double)
                Dim old As New Size(ActualWidth, ActualHeight)
                _width = value
                NotifySize(old)
            End Set
        End Property

        Public Property Height As Double
            Get
                Return _height
            End Get
            Set(value As Double)
                Dim old As New Size(ActualWidth, ActualHeight)
                _height = value
                NotifySize(old)
            End Set
        End Property

        ' No layout: the actual size is the size set, or 0.
        Public ReadOnly Property ActualWidth As Double
            Get
                Return If(Double.IsNaN(_width), 0, _width)
            End Get
        End Property

        Public ReadOnly Property ActualHeight As Double
            Get
                Return If(Double.IsNaN(_height), 0, _height)
            End Get
        End Property

        ''' <summary>
        ''' SizeChanged is raised at once, inside the Width or Height setter; Silverlight raises it
        ''' after a layout pass, not during the set.
        ''' </summary>
        Private Sub NotifySize(old As Size)
            Dim now As New Size(ActualWidth, ActualHeight)
            If old.Width <> now.Width OrElse old.Height <> now.Height Then
                RaiseEvent SizeChanged(Me, New SizeChangedEventArgs(old, now) With {.OriginalSource = Me})
            End If
        End Sub

        Friend Overrides Sub OnLoaded()
            RaiseLoaded()
        End Sub

        Public Sub RaiseLoaded()
            RaiseEvent Loaded(Me, New RoutedEventArgs With {.OriginalSource = Me})
        End Sub

        Public Overrides Sub UpdateLayout()
            RaiseEvent LayoutUpdated(Me, EventArgs.Empty)
        End Sub

        ' Searches this element, its resources and its children, breadth first, without entering
        ' another user control (each one is a name scope of its own).
        Public Function FindName(name As String) As Object
            Dim queue As New Queue(Of UIElement)
            queue.Enqueue(Me)
            While queue.Count > 0
                Dim el = queue.Dequeue()
                Dim fe = TryCast(el, FrameworkElement)
                If fe IsNot Nothing AndAlso fe.Name = name Then Return fe
                If el IsNot Me AndAlso TypeOf el Is UserControl Then Continue While
                If fe IsNot Nothing AndAlso fe.Resources.Contains(name) Then Return fe.Resources(name)
                For Each c In el.ChildElements()
                    queue.Enqueue(c)
                Next
            End While
            Return Nothing
        End Function
    End Class

    ' A clipboard kept in memory.
    Public NotInheritable Class Clipboard
        Private Shared _text As String = String.Empty
        ''' <summary>
        ''' Any call succeeds here; in a sandboxed Silverlight application, using the clipboard
        ''' outside a user-initiated event handler throws SecurityException.
        ''' </summary>
        Public Shared Sub SetText(text As String)
            _text = text
        End Sub
        Public Shared Function GetText() As String
            Return _text
        End Function
    End Class

End Namespace

Namespace System.Windows.Resources
    Public Class StreamResourceInfo
        ''' <summary>
        ''' The content type is dropped here; Silverlight's StreamResourceInfo keeps it in a
        ''' ContentType property.
        ''' </summary>
        Public Sub New(stream As IO.Stream, contentType As String)
            Me.Stream = stream
        End Sub
        Public ReadOnly Property Stream As IO.Stream
    End Class
End Namespace

Namespace System.Windows.Data
    Public Interface IValueConverter
        Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
    End Interface
End Namespace
