' Stands in for the page DOM of the browser engine (mono-webkit) that Mono's WebBrowser uses, seen
' by Mono as IDocument and IElement (through Proxy): the page's elements (tag, id, attributes,
' children) read by a small tolerant HTML parser. No script is run: the scripts invoked on the page
' are kept, in order, in Scripts.
Public Class Document
    Private Shared ReadOnly Token As New Regex("<!--.*?-->|<(script|style)\b((?:[^>""']|""[^""]*""|'[^']*')*)>(.*?)</\1\s*>|<(/?)([A-Za-z][\w:-]*)((?:[^>""']|""[^""]*""|'[^']*')*)>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
    Private Shared ReadOnly Attr As New Regex("([^\s=/""']+)(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s""']+)))?")
    Private Shared ReadOnly Empty As String() = {"area", "base", "br", "col", "embed", "hr", "img", "input", "link", "meta", "param", "source", "track", "wbr"}

    Public ReadOnly Property Url As String
    Public ReadOnly Property Kids As New List(Of Element)
    ''' <summary>The scripts invoked on pages in this program, in order (none is run).</summary>
    Public Shared ReadOnly Property Scripts As New List(Of String)

    Friend Sub New(url As String, html As String)
        Me.Url = url
        Dim open As New Stack(Of Element)
        For Each m As Match In Token.Matches(html)
            If m.Groups(1).Success Then
                Add(open, m.Groups(1).Value, m.Groups(2).Value)
            ElseIf m.Groups(4).Value = "/" Then
                Dim tag = m.Groups(5).Value.ToLowerInvariant()
                If open.Any(Function(e) e.Tag = tag) Then
                    Do While open.Pop().Tag <> tag
                    Loop
                End If
            ElseIf m.Groups(5).Success Then
                Dim e = Add(open, m.Groups(5).Value, m.Groups(6).Value)
                If Not Empty.Contains(e.Tag) AndAlso Not m.Groups(6).Value.EndsWith("/") Then open.Push(e)
            End If
        Next
    End Sub

    Private Function Add(open As Stack(Of Element), tag As String, attributes As String) As Element
        Dim e As New Element(tag.ToLowerInvariant())
        For Each a As Match In Attr.Matches(attributes)
            e.Attrs(a.Groups(1).Value) = WebUtility.HtmlDecode(a.Groups(2).Value & a.Groups(3).Value & a.Groups(4).Value)
        Next
        If open.Count = 0 Then Kids.Add(e) Else open.Peek().Kids.Add(e)
        Return e
    End Function

    Public ReadOnly Property Tree As IEnumerable(Of Element)
        Get
            Return Kids.SelectMany(Function(e) e.Tree)
        End Get
    End Property

    Public Function GetElementById(id As String) As Element
        Return Tree.FirstOrDefault(Function(e) e.GetAttribute("id") = id)
    End Function

    Public ReadOnly Property Body As Element
        Get
            Return Tree.FirstOrDefault(Function(e) e.Tag = "body")
        End Get
    End Property

    Public Function InvokeScript(script As String) As String
        Scripts.Add(script)
        Return Nothing
    End Function
End Class

Public Class Element
    Public ReadOnly Property Tag As String
    Public ReadOnly Property Attrs As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Property Kids As New List(Of Element)

    Friend Sub New(tag As String)
        Me.Tag = tag
    End Sub

    ' This element and all below it, in page order.
    Public ReadOnly Property Tree As IEnumerable(Of Element)
        Get
            Return {Me}.Concat(Kids.SelectMany(Function(e) e.Tree))
        End Get
    End Property

    Public Function GetAttribute(name As String) As String
        Dim value As String = Nothing
        Attrs.TryGetValue(name, value)
        Return value
    End Function

    Public Sub SetAttribute(name As String, value As String)
        Attrs(name) = value
    End Sub
End Class
