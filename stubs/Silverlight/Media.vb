' Stands in for the Silverlight runtime (System.Windows.Media and below, System.Windows.Shapes):
' brushes, colours, transforms and animations as plain objects; nothing is drawn, and a storyboard
' completes at once when it begins.

Namespace System.Windows.Media

    Public Structure Color
        Public Property A As Byte
        Public Property R As Byte
        Public Property G As Byte
        Public Property B As Byte

        Public Shared Function FromArgb(a As Byte, r As Byte, g As Byte, b As Byte) As Color
            Return New Color With {.A = a, .R = r, .G = g, .B = b}
        End Function

        Public Shared Operator =(c1 As Color, c2 As Color) As Boolean
            Return c1.A = c2.A AndAlso c1.R = c2.R AndAlso c1.G = c2.G AndAlso c1.B = c2.B
        End Operator

        Public Shared Operator <>(c1 As Color, c2 As Color) As Boolean
            Return Not c1 = c2
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", A, R, G, B)
        End Function
    End Structure

    ''' <summary>
    ''' Only Black, White and Transparent exist here; Silverlight's Colors also names others, such
    ''' as Red, Blue and Gray.
    ''' </summary>
    Public NotInheritable Class Colors
        Public Shared ReadOnly Property Black As Color
            Get
                Return Color.FromArgb(255, 0, 0, 0)
            End Get
        End Property
        Public Shared ReadOnly Property White As Color
            Get
                Return Color.FromArgb(255, 255, 255, 255)
            End Get
        End Property
        Public Shared ReadOnly Property Transparent As Color
            Get
                Return Color.FromArgb(0, 255, 255, 255)
            End Get
        End Property
    End Class

    Public MustInherit Class Brush
        Inherits DependencyObject
    End Class

    Public NotInheritable Class SolidColorBrush
        Inherits Brush
        Public Sub New()
        End Sub
        Public Sub New(color As Color)
            Me.Color = color
        End Sub
        Public Property Color As Color
    End Class

    Public NotInheritable Class FontFamily
        Public Sub New(familyName As String)
            Source = familyName
        End Sub
        Public ReadOnly Property Source As String
    End Class

    Public Enum Stretch
        None
        Fill
        Uniform
        UniformToFill
    End Enum

    Public MustInherit Class ImageSource
        Inherits DependencyObject
    End Class

    Public MustInherit Class GeneralTransform
        Inherits DependencyObject
        Public MustOverride Function Transform(point As Point) As Point
    End Class

    Public MustInherit Class Transform
        Inherits GeneralTransform
    End Class

    Public NotInheritable Class TranslateTransform
        Inherits Transform
        Public Property X As Double
        Public Property Y As Double
        Public Overrides Function Transform(point As Point) As Point
            Return New Point(point.X + X, point.Y + Y)
        End Function
    End Class

    Public NotInheritable Class ScaleTransform
        Inherits Transform
        Public Property ScaleX As Double = 1
        Public Property ScaleY As Double = 1
        Public Property CenterX As Double
        Public Property CenterY As Double
        Public Overrides Function Transform(point As Point) As Point
            Return New Point(CenterX + (point.X - CenterX) * ScaleX, CenterY + (point.Y - CenterY) * ScaleY)
        End Function
    End Class

    Public NotInheritable Class TransformCollection
        Inherits Collection(Of Transform)
    End Class

    Public NotInheritable Class TransformGroup
        Inherits Transform
        Public ReadOnly Property Children As New TransformCollection
        Public Overrides Function Transform(point As Point) As Point
            For Each t In Children
                point = t.Transform(point)
            Next
            Return point
        End Function
    End Class

    Public NotInheritable Class PlaneProjection
        Inherits DependencyObject
    End Class

    Public NotInheritable Class VisualTreeHelper
        ' Nothing is laid out, so no element is at any point.
        Public Shared Function FindElementsInHostCoordinates(intersectingPoint As Point, subtree As UIElement) As IEnumerable(Of UIElement)
            Return New List(Of UIElement)
        End Function
    End Class

End Namespace

Namespace System.Windows.Media.Imaging
    Public NotInheritable Class BitmapImage
        Inherits ImageSource
        Public Sub New()
        End Sub
        Public Sub New(uriSource As Uri)
            Me.UriSource = uriSource
        End Sub
        Public Property UriSource As Uri
    End Class
End Namespace

Namespace System.Windows.Media.Animation

    Public NotInheritable Class BackEase
        Inherits DependencyObject
        Public Property Amplitude As Double = 1
    End Class

    Public MustInherit Class Timeline
        Inherits DependencyObject
        ''' <summary>
        ''' Left unset, Duration here holds a zero TimeSpan; Silverlight's Timeline defaults to
        ''' Duration.Automatic.
        ''' </summary>
        Public Property Duration As Duration
        Public Event Completed As EventHandler

        Protected Sub RaiseCompleted()
            RaiseEvent Completed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public NotInheritable Class DoubleAnimation
        Inherits Timeline
        Public Property From As Double?
        Public Property [To] As Double?
    End Class

    Public NotInheritable Class ColorAnimation
        Inherits Timeline
        Public Property From As Color?
        Public Property [To] As Color?
    End Class

    Public NotInheritable Class TimelineCollection
        Inherits Collection(Of Timeline)
    End Class

    ' Begin runs the whole storyboard at once: it is over when Begin returns, and Completed has
    ' been raised. Animated values are not applied (nothing is drawn).
    Public NotInheritable Class Storyboard
        Inherits Timeline
        Private Shared ReadOnly TargetProperty As DependencyProperty = DependencyProperty.RegisterAttached("Target", GetType(DependencyObject), GetType(Storyboard), Nothing)
        Private Shared ReadOnly TargetPathProperty As DependencyProperty = DependencyProperty.RegisterAttached("TargetProperty", GetType(PropertyPath), GetType(Storyboard), Nothing)

        Public ReadOnly Property Children As New TimelineCollection

        Public Sub Begin()
            RaiseCompleted()
        End Sub

        ''' <summary>
        ''' Stop does nothing here; in Silverlight it halts the storyboard, and the animated
        ''' properties go back to the values they had before it began.
        ''' </summary>
        Public Sub [Stop]()
        End Sub

        Public Shared Sub SetTarget(element As Timeline, target As DependencyObject)
            element.SetValue(TargetProperty, target)
        End Sub

        Public Shared Sub SetTargetProperty(element As Timeline, path As PropertyPath)
            element.SetValue(TargetPathProperty, path)
        End Sub
    End Class

End Namespace

Namespace System.Windows.Shapes

    Public MustInherit Class Shape
        Inherits FrameworkElement
        Public Property Fill As Media.Brush
    End Class

    Public NotInheritable Class Rectangle
        Inherits Shape
    End Class

    Public NotInheritable Class Ellipse
        Inherits Shape
    End Class

End Namespace
