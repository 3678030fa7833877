' Stands in for the Silverlight runtime (System.Windows.Documents and the RichTextBox): a plain
' document of blocks and inlines. Positions count symbols as Silverlight does: an element's start
' and end take one each, a character one, an embedded element one. No XAML reading, no layout.

Namespace System.Windows.Documents

    Public Enum LogicalDirection
        Backward
        Forward
    End Enum

    Public MustInherit Class TextElement
        Inherits DependencyObject
        Friend Owner As Object

        Public Property FontSize As Double = 11
        Public Property FontWeight As FontWeight = FontWeights.Normal
        Public Property FontStyle As FontStyle
        Public Property FontStretch As FontStretch
        Public Property Foreground As Brush

        Friend Overridable Function Kids() As IEnumerable(Of TextElement)
            Return Array.Empty(Of TextElement)()
        End Function

        Friend Overridable Function ContentLength() As Integer
            Return Kids().Sum(Function(k) k.SymbolCount())
        End Function

        Friend Function SymbolCount() As Integer
            Return ContentLength() + 2
        End Function

        Friend Function Root() As Object
            Dim el As TextElement = Me
            While TypeOf el.Owner Is TextElement
                el = DirectCast(el.Owner, TextElement)
            End While
            Return If(el.Owner, el)
        End Function

        Friend Function StartOffset() As Integer
            Dim siblings As IEnumerable(Of TextElement)
            Dim pos As Integer
            If TypeOf Owner Is TextElement Then
                siblings = DirectCast(Owner, TextElement).Kids()
                pos = DirectCast(Owner, TextElement).StartOffset() + 1
            ElseIf TypeOf Owner Is RichTextBox Then
                siblings = DirectCast(Owner, RichTextBox).Blocks
            Else
                Return 0
            End If
            For Each s In siblings
                If s Is Me Then Exit For
                pos += s.SymbolCount()
            Next
            Return pos
        End Function

        Public ReadOnly Property ContentStart As TextPointer
            Get
                Return New TextPointer(Root(), StartOffset() + 1)
            End Get
        End Property

        Public ReadOnly Property ContentEnd As TextPointer
            Get
                Return New TextPointer(Root(), StartOffset() + 1 + ContentLength())
            End Get
        End Property

        Public ReadOnly Property ElementEnd As TextPointer
            Get
                Return New TextPointer(Root(), StartOffset() + SymbolCount())
            End Get
        End Property
    End Class

    Public MustInherit Class Block
        Inherits TextElement
    End Class

    Public NotInheritable Class Paragraph
        Inherits Block
        Public Sub New()
            Inlines = New InlineCollection(Me)
        End Sub
        Public ReadOnly Property Inlines As InlineCollection
        Friend Overrides Function Kids() As IEnumerable(Of TextElement)
            Return Inlines
        End Function
    End Class

    Public MustInherit Class Inline
        Inherits TextElement
        Public Property TextDecorations As TextDecorationCollection
    End Class

    Public NotInheritable Class Run
        Inherits Inline
        Public Property Text As String = String.Empty
        Friend Overrides Function ContentLength() As Integer
            Return If(Text, String.Empty).Length
        End Function
    End Class

    Public NotInheritable Class LineBreak
        Inherits Inline
    End Class

    Public NotInheritable Class InlineUIContainer
        Inherits Inline
        Public Property Child As UIElement
        Friend Overrides Function ContentLength() As Integer
            Return 1
        End Function
    End Class

    Public Class Span
        Inherits Inline
        Public Sub New()
            Inlines = New InlineCollection(Me)
        End Sub
        Public ReadOnly Property Inlines As InlineCollection
        Friend Overrides Function Kids() As IEnumerable(Of TextElement)
            Return Inlines
        End Function
    End Class

    Public NotInheritable Class Hyperlink
        Inherits Span
        Public Property NavigateUri As Uri
        Public Property TargetName As String
        Public Property Command As ICommand
        Public Property CommandParameter As Object

        ' A user's click runs the command.
        Public Sub RaiseClick()
            ' Only the command runs: no Click event is raised, and NavigateUri and TargetName are
            ' not followed, unlike Silverlight's Hyperlink.
            If Command IsNot Nothing AndAlso Command.CanExecute(CommandParameter) Then Command.Execute(CommandParameter)
        End Sub
    End Class

    ' Elements put in the collection get its owner.
    Public MustInherit Class TextElementCollection(Of T As TextElement)
        Inherits Collection(Of T)
        Private ReadOnly _owner As Object
        Friend Sub New(owner As Object)
            _owner = owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            item.Owner = _owner
            MyBase.InsertItem(index, item)
        End Sub
        Protected Overrides Sub SetItem(index As Integer, item As T)
            item.Owner = _owner
            MyBase.SetItem(index, item)
        End Sub
    End Class

    Public NotInheritable Class InlineCollection
        Inherits TextElementCollection(Of Inline)
        Friend Sub New(owner As TextElement)
            MyBase.New(owner)
        End Sub
        Public Overloads Sub Add(text As String)
            Add(New Run With {.Text = text})
        End Sub
    End Class

    Public NotInheritable Class BlockCollection
        Inherits TextElementCollection(Of Block)
        Friend Sub New(owner As Object)
            MyBase.New(owner)
        End Sub
    End Class

    ' Walks a document (a RichTextBox's blocks, or a lone element) by symbol offsets.
    Friend Module TextTree
        Friend Function TopLevel(root As Object) As IEnumerable(Of TextElement)
            If TypeOf root Is RichTextBox Then Return DirectCast(root, RichTextBox).Blocks
            If TypeOf root Is TextElement Then Return {DirectCast(root, TextElement)}
            Return Array.Empty(Of TextElement)()
        End Function

        Friend Function Length(root As Object) As Integer
            Return TopLevel(root).Sum(Function(e) e.SymbolCount())
        End Function

        ' The index in kids (which start at start) where an element inserted at offset goes.
        Friend Function IndexAt(kids As IEnumerable(Of TextElement), start As Integer, offset As Integer) As Integer
            Dim s = start, at = 0
            For Each k In kids
                If s + k.SymbolCount() > offset Then Exit For
                s += k.SymbolCount()
                at += 1
            Next
            Return at
        End Function

        ' The innermost element whose content holds the offset.
        Friend Function ParentAt(kids As IEnumerable(Of TextElement), start As Integer, offset As Integer) As TextElement
            Dim s = start
            For Each k In kids
                Dim e = s + k.SymbolCount()
                If offset > s AndAlso offset < e Then Return If(ParentAt(k.Kids(), s + 1, offset), k)
                s = e
            Next
            Return Nothing
        End Function

        Friend Sub AppendText(sb As StringBuilder, kids As IEnumerable(Of TextElement), start As Integer, a As Integer, b As Integer, top As Boolean)
            Dim s = start
            For Each k In kids
                If top AndAlso s > start AndAlso s >= a AndAlso s < b Then sb.Append(vbCrLf)
                If TypeOf k Is Run Then
                    Dim t = DirectCast(k, Run).Text
                    For i = Math.Max(0, a - s - 1) To Math.Min(t.Length, b - s - 1) - 1
                        sb.Append(t(i))
                    Next
                ElseIf TypeOf k Is LineBreak Then
                    If s >= a AndAlso s < b Then sb.Append(vbCrLf)
                Else
                    AppendText(sb, k.Kids(), s + 1, a, b, False)
                End If
                s += k.SymbolCount()
            Next
        End Sub

        ' Removes what lies between a and b: characters of runs, and whole elements inside.
        Friend Sub Delete(kids As IList, start As Integer, a As Integer, b As Integer)
            Dim s = start
            For Each k As TextElement In kids.Cast(Of TextElement)().ToList()
                Dim e = s + k.SymbolCount()
                If s >= a AndAlso e <= b AndAlso Not TypeOf k Is Block Then
                    kids.Remove(k)
                ElseIf TypeOf k Is Run Then
                    Dim r = DirectCast(k, Run)
                    Dim i0 = Math.Max(0, a - s - 1), i1 = Math.Min(r.Text.Length, b - s - 1)
                    If i1 > i0 Then r.Text = r.Text.Remove(i0, i1 - i0)
                ElseIf e > a AndAlso s < b Then
                    Dim inner = TryCast(k.Kids(), IList)
                    If inner IsNot Nothing Then Delete(inner, s + 1, a, b)
                End If
                s = e
            Next
        End Sub
    End Module

    Public NotInheritable Class TextPointer
        Friend ReadOnly Root As Object
        Friend ReadOnly Offset As Integer

        Friend Sub New(root As Object, offset As Integer)
            Me.Root = root
            Me.Offset = offset
        End Sub

        Public Function CompareTo(position As TextPointer) As Integer
            Return Offset.CompareTo(position.Offset)
        End Function

        ' Nothing when the position falls outside the document.
        Public Function GetPositionAtOffset(offset As Integer, direction As LogicalDirection) As TextPointer
            Dim p = Me.Offset + offset
            If p < 0 OrElse p > TextTree.Length(Root) Then Return Nothing
            Return New TextPointer(Root, p)
        End Function

        Public ReadOnly Property Parent As DependencyObject
            Get
                Return If(TextTree.ParentAt(TextTree.TopLevel(Root), 0, Offset), TryCast(Root, DependencyObject))
            End Get
        End Property
    End Class

    Public NotInheritable Class TextSelection
        Private ReadOnly _box As RichTextBox
        Private _start, _end As Integer

        Friend Sub New(box As RichTextBox)
            _box = box
        End Sub

        Public ReadOnly Property Start As TextPointer
            Get
                Return New TextPointer(_box, Math.Min(_start, TextTree.Length(_box)))
            End Get
        End Property

        Public ReadOnly Property [End] As TextPointer
            Get
                Return New TextPointer(_box, Math.Min(_end, TextTree.Length(_box)))
            End Get
        End Property

        Public Sub [Select](anchorPosition As TextPointer, movingPosition As TextPointer)
            _start = Math.Min(anchorPosition.Offset, movingPosition.Offset)
            _end = Math.Max(anchorPosition.Offset, movingPosition.Offset)
        End Sub

        Public Property Text As String
            Get
                Dim sb As New StringBuilder
                TextTree.AppendText(sb, _box.Blocks, 0, Start.Offset, [End].Offset, True)
                Return sb.ToString()
            End Get
            Set(value As String)
                Dim run = TryCast(DeleteSelection().Parent, Run)
                If run Is Nothing Then
                    Insert(New Run With {.Text = value})
                Else
                    Dim i = _start - run.StartOffset() - 1
                    run.Text = run.Text.Insert(i, value)
                    _start += value.Length
                    _end = _start
                End If
            End Set
        End Property

        Private Function DeleteSelection() As TextPointer
            Dim a = Start.Offset, b = [End].Offset
            If b > a Then TextTree.Delete(_box.Blocks, 0, a, b)
            _start = a
            _end = a
            Return Start
        End Function

        ' Replaces the selection with the element and puts the caret after it. Inside a run the
        ' run is split around the element.
        Public Sub Insert(element As TextElement)
            Dim parent = DeleteSelection().Parent
            Dim inline = TryCast(element, Inline)
            Dim run = TryCast(parent, Run)
            If run IsNot Nothing AndAlso inline IsNot Nothing Then
                Dim i = _start - run.StartOffset() - 1
                Dim list = DirectCast(DirectCast(run.Owner, TextElement).Kids(), InlineCollection)
                Dim at = list.IndexOf(run) + 1
                Dim rest = run.Text.Substring(i)
                run.Text = run.Text.Substring(0, i)
                list.Insert(at, inline)
                If rest <> String.Empty Then list.Insert(at + 1, New Run With {.Text = rest})
            ElseIf inline IsNot Nothing AndAlso (TypeOf parent Is Paragraph OrElse TypeOf parent Is Span) Then
                Dim list = DirectCast(DirectCast(parent, TextElement).Kids(), InlineCollection)
                list.Insert(TextTree.IndexAt(list, DirectCast(parent, TextElement).StartOffset() + 1, _start), inline)
            ElseIf inline IsNot Nothing Then
                If _box.Blocks.Count = 0 OrElse Not TypeOf _box.Blocks.Last() Is Paragraph Then _box.Blocks.Add(New Paragraph)
                DirectCast(_box.Blocks.Last(), Paragraph).Inlines.Add(inline)
            Else
                _box.Blocks.Insert(TextTree.IndexAt(_box.Blocks, 0, _start), DirectCast(element, Block))
            End If
            _start = element.ElementEnd.Offset
            _end = _start
        End Sub
    End Class

End Namespace

Namespace System.Windows.Controls

    ' Keeps its document (Blocks) and its selection; Xaml is kept as text and not read.
    Public Class RichTextBox
        Inherits Control
        Public Sub New()
            Blocks = New Documents.BlockCollection(Me)
            Selection = New Documents.TextSelection(Me)
        End Sub
        Public ReadOnly Property Blocks As Documents.BlockCollection
        Public ReadOnly Property Selection As Documents.TextSelection
        Public Property IsReadOnly As Boolean
        Public Property Xaml As String = String.Empty
        ''' <summary>
        ''' It is never set, so it is always 0; in Silverlight, it reports how far the content is
        ''' scrolled.
        ''' </summary>
        Public ReadOnly Property VerticalOffset As Double

        Public ReadOnly Property ContentStart As Documents.TextPointer
            Get
                Return New Documents.TextPointer(Me, 0)
            End Get
        End Property

        Public ReadOnly Property ContentEnd As Documents.TextPointer
            Get
                Return New Documents.TextPointer(Me, Documents.TextTree.Length(Me))
            End Get
        End Property

        ' Nothing is laid out: every point is taken as the end of the document.
        Public Function GetPositionFromPoint(point As Point) As Documents.TextPointer
            Return ContentEnd
        End Function

        Public Sub SelectAll()
            Selection.Select(ContentStart, ContentEnd)
        End Sub
    End Class

End Namespace
