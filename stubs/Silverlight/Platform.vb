' Stands in for the Silverlight runtime's services to the plug-in: the dispatcher and its timers
' (System.Windows.Threading), the page around the plug-in (System.Windows.Browser) and the
' application's settings store (System.IO.IsolatedStorage). There is no browser and no script
' engine: the host fills in the page's query string and answers script calls through ScriptHost.

Namespace System.Windows.Threading

    Public NotInheritable Class DispatcherOperation
    End Class

    ' BeginInvoke runs the call at once, on the caller's thread.
    Public NotInheritable Class Dispatcher
        Friend Sub New()
        End Sub

        Public Function BeginInvoke(a As Action) As DispatcherOperation
            a()
            Return New DispatcherOperation
        End Function

        Public Function BeginInvoke(d As [Delegate], ParamArray args As Object()) As DispatcherOperation
            Try
                d.DynamicInvoke(args)
                Return New DispatcherOperation
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
        End Function
    End Class

    ' Does not tick by itself: the host or a test calls RaiseTick (or TickAll for every running
    ' timer) when the interval has passed.
    Public Class DispatcherTimer
        Private Shared ReadOnly _running As New List(Of DispatcherTimer)

        Public Property Interval As TimeSpan
        Public Event Tick As EventHandler

        Public ReadOnly Property IsEnabled As Boolean
            Get
                Return _running.Contains(Me)
            End Get
        End Property

        Public Sub Start()
            If Not _running.Contains(Me) Then _running.Add(Me)
        End Sub

        Public Sub [Stop]()
            _running.Remove(Me)
        End Sub

        Public Sub RaiseTick()
            RaiseEvent Tick(Me, EventArgs.Empty)
        End Sub

        Public Shared Sub TickAll()
            For Each t In _running.ToList()
                If t.IsEnabled Then t.RaiseTick()
            Next
        End Sub
    End Class

End Namespace

Namespace System.Windows.Browser

    <AttributeUsage(AttributeTargets.Method Or AttributeTargets.Property Or AttributeTargets.Event)>
    Public NotInheritable Class ScriptableMemberAttribute
        Inherits Attribute
    End Class

    ' An element of the page: its id, tag, attributes and children.
    Public NotInheritable Class HtmlElement
        Private ReadOnly _attributes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(tagName As String, Optional id As String = Nothing)
            Me.TagName = tagName
            Me.Id = id
        End Sub

        Public ReadOnly Property TagName As String
        Public Property Id As String
        Public ReadOnly Property Children As New List(Of HtmlElement)

        Public Function GetAttribute(name As String) As String
            Dim v As String = Nothing
            _attributes.TryGetValue(name, v)
            Return v
        End Function

        Public Sub SetAttribute(name As String, value As String)
            _attributes(name) = value
        End Sub
    End Class

    Public NotInheritable Class HtmlDocument
        Private _uri As Uri

        Friend Sub New()
        End Sub

        ' The page's query string; setting DocumentUri fills it from the address.
        Public ReadOnly Property QueryString As IDictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Property Body As New HtmlElement("body")

        Public Property DocumentUri As Uri
            Get
                Return _uri
            End Get
            Set(value As Uri)
                _uri = value
                QueryString.Clear()
                For Each part In value.Query.TrimStart("?"c).Split({"&"c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim kv = part.Split({"="c}, 2)
                    QueryString(Uri.UnescapeDataString(kv(0))) = If(kv.Length > 1, Uri.UnescapeDataString(kv(1)), String.Empty)
                Next
            End Set
        End Property

        ' Searches the body and its descendants.
        Public Function GetElementById(id As String) As HtmlElement
            Dim stack As New Stack(Of HtmlElement)
            stack.Push(Body)
            While stack.Count > 0
                Dim el = stack.Pop()
                If el.Id = id Then Return el
                For Each c In el.Children
                    stack.Push(c)
                Next
            End While
            Return Nothing
        End Function
    End Class

    Public NotInheritable Class HtmlWindow
        Friend Sub New()
        End Sub

        ' Script text: handed to HtmlPage.ScriptHost as the name, with no arguments.
        Public Function Eval(code As String) As Object
            Return HtmlPage.CallScript(code, New Object() {})
        End Function

        ' A call of the page's script function: answered by HtmlPage.ScriptHost.
        Public Function Invoke(name As String, ParamArray args As Object()) As Object
            Return HtmlPage.CallScript(name, args)
        End Function
    End Class

    Public NotInheritable Class HtmlPage
        Private Shared ReadOnly _document As New HtmlDocument
        Private Shared ReadOnly _window As New HtmlWindow
        Private Shared ReadOnly _scriptable As New Dictionary(Of String, Object)

        Public Shared ReadOnly Property Document As HtmlDocument
            Get
                Return _document
            End Get
        End Property

        Public Shared ReadOnly Property Window As HtmlWindow
            Get
                Return _window
            End Get
        End Property

        ' The page's script engine, given by the host: it gets a function name (or, from Eval,
        ' the script text) with its arguments and returns the result.
        Public Shared Property ScriptHost As Func(Of String, Object(), Object)

        ' The objects the application made callable from the page, by their script names
        ' (the page reaches them as plugin.Content.<name>).
        Public Shared ReadOnly Property ScriptableObjects As IDictionary(Of String, Object)
            Get
                Return _scriptable
            End Get
        End Property

        Public Shared Sub RegisterScriptableObject(scriptKey As String, instance As Object)
            _scriptable(scriptKey) = instance
        End Sub

        Friend Shared Function CallScript(name As String, args As Object()) As Object
            Return If(ScriptHost Is Nothing, Nothing, ScriptHost(name, args))
        End Function
    End Class

End Namespace

Namespace System.IO.IsolatedStorage

    ' The application's settings, kept in memory for the session (Save keeps them there).
    Public NotInheritable Class IsolatedStorageSettings
        Inherits Dictionary(Of String, Object)
        Private Shared ReadOnly _application As New IsolatedStorageSettings

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property ApplicationSettings As IsolatedStorageSettings
            Get
                Return _application
            End Get
        End Property

        Public Function Contains(key As String) As Boolean
            Return ContainsKey(key)
        End Function

        Public Sub Save()
        End Sub
    End Class

End Namespace
