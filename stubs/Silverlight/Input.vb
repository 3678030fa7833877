' Stands in for the Silverlight runtime (System.Windows.Input): keys, mouse event data and cursors.
' ICommand comes from .NET Framework itself. Event data is built by the host or a test and raised
' with the elements' Raise... methods.

Namespace System.Windows.Input

    Public Delegate Sub KeyEventHandler(sender As Object, e As KeyEventArgs)
    Public Delegate Sub MouseEventHandler(sender As Object, e As MouseEventArgs)
    Public Delegate Sub MouseButtonEventHandler(sender As Object, e As MouseButtonEventArgs)

    Public Enum Key
        None = 0
        Back = 1
        Tab = 2
        Enter = 3
        Shift = 4
        Ctrl = 5
        Alt = 6
        CapsLock = 7
        Escape = 8
        Space = 9
        PageUp = 10
        PageDown = 11
        [End] = 12
        Home = 13
        Left = 14
        Up = 15
        Right = 16
        Down = 17
        Insert = 18
        Delete = 19
        D0 = 20
        D1
        D2
        D3
        D4
        D5
        D6
        D7
        D8
        D9
        A = 30
        B
        C
        D
        E
        F
        G
        H
        I
        J
        K
        L
        M
        N
        O
        P
        Q
        R
        S
        T
        U
        V
        W
        X
        Y
        Z
        F1 = 56
        F2
        F3
        F4
        F5
        F6
        F7
        F8
        F9
        F10
        F11
        F12
        Unknown = 255
    End Enum

    Public NotInheritable Class KeyEventArgs
        Inherits RoutedEventArgs
        Public Sub New(key As Key)
            Me.Key = key
        End Sub
        Public ReadOnly Property Key As Key
        Public Property Handled As Boolean
    End Class

    ' The position is the one given when the event is built, whatever element it is asked for
    ' (there is no layout).
    Public Class MouseEventArgs
        Inherits RoutedEventArgs
        Private ReadOnly _position As Point
        Public Sub New(Optional position As Point = Nothing)
            _position = position
        End Sub
        Public Function GetPosition(relativeTo As UIElement) As Point
            Return _position
        End Function
    End Class

    Public NotInheritable Class MouseButtonEventArgs
        Inherits MouseEventArgs
        Public Sub New(Optional position As Point = Nothing)
            MyBase.New(position)
        End Sub
        Public Property Handled As Boolean
    End Class

    Public NotInheritable Class Cursor
        Private ReadOnly _name As String
        Friend Sub New(name As String)
            _name = name
        End Sub
        Public Overrides Function ToString() As String
            Return _name
        End Function
    End Class

    ''' <summary>
    ''' Only Arrow and Hand are offered here; Silverlight's Cursors also has others, such as IBeam,
    ''' Wait and None.
    ''' </summary>
    Public NotInheritable Class Cursors
        Private Shared ReadOnly _arrow As New Cursor("Arrow"), _hand As New Cursor("Hand")
        Public Shared ReadOnly Property Arrow As Cursor
            Get
                Return _arrow
            End Get
        End Property
        Public Shared ReadOnly Property Hand As Cursor
            Get
                Return _hand
            End Get
        End Property
    End Class

End Namespace
