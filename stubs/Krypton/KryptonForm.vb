' Stand-in for ComponentFactory.Krypton.Toolkit: KryptonForm and its ButtonSpecs (ButtonSpecAny).
' The form shows a caption bar at its top with Text and TextExtra and one clickable button per
' ButtonSpec; the window's own title also shows Text and TextExtra.
Namespace ComponentFactory.Krypton.Toolkit

    Public Class ButtonSpecAny
        Inherits Component

        Friend ReadOnly Button As New Button With {.AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .TextImageRelation = TextImageRelation.ImageBeforeText, .Margin = New Padding(1)}
        Private _type As PaletteButtonSpecStyle

        Public Event Click As EventHandler

        Public Sub New()
            AddHandler Button.Click, Sub(s, e) RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        Public Property Text As String
            Get
                Return Button.Text
            End Get
            Set(value As String)
                Button.Text = value
            End Set
        End Property

        Public Property Image As Image
            Get
                Return Button.Image
            End Get
            Set(value As Image)
                Button.Image = value
            End Set
        End Property

        Public Property Type As PaletteButtonSpecStyle
            Get
                Return _type
            End Get
            Set(value As PaletteButtonSpecStyle)
                _type = value
                ' Only RibbonExpand changes the face: with no text set, this stub puts a caret on
                ' the button, where Krypton draws its own glyph for the style.
                If value = PaletteButtonSpecStyle.RibbonExpand AndAlso Button.Text = "" Then Button.Text = "^"
            End Set
        End Property

        Public Property Style As PaletteButtonStyle
        Public Property UniqueName As String
    End Class

    Public Class ButtonSpecAnyCollection
        Inherits System.Collections.ObjectModel.Collection(Of ButtonSpecAny)

        Private ReadOnly _bar As FlowLayoutPanel

        Friend Sub New(bar As FlowLayoutPanel)
            _bar = bar
        End Sub

        Public Sub AddRange(specs As ButtonSpecAny())
            For Each spec In specs
                Add(spec)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As ButtonSpecAny)
            MyBase.InsertItem(index, item)
            ' The button joins the bar only on insertion; this stub does not remove it when a spec
            ' is removed or replaced, as Krypton's caption does.
            _bar.Controls.Add(item.Button)
        End Sub
    End Class

    Public Class KryptonForm
        Inherits Form

        Private ReadOnly _caption As New Panel With {.Dock = DockStyle.Top, .Height = 30}
        Private ReadOnly _title As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}
        Private ReadOnly _buttons As New FlowLayoutPanel With {.Dock = DockStyle.Right, .AutoSize = True,
            .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = False}
        Private _text As String = ""
        Private _textExtra As String = ""

        Public Sub New()
            _caption.Controls.Add(_title)
            _caption.Controls.Add(_buttons)
            Controls.Add(_caption)
            ButtonSpecs = New ButtonSpecAnyCollection(_buttons)
        End Sub

        Public ReadOnly Property ButtonSpecs As ButtonSpecAnyCollection
        Public ReadOnly Property StateCommon As New PaletteForm

        Public Overrides Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                ShowTitle()
            End Set
        End Property

        Public Property TextExtra As String
            Get
                Return _textExtra
            End Get
            Set(value As String)
                _textExtra = value
                ShowTitle()
            End Set
        End Property

        Private Sub ShowTitle()
            Dim full = If(_textExtra = "", _text, _text & " - " & _textExtra)
            MyBase.Text = full
            _title.Text = full
        End Sub

        ' The caption bar docks first, so that the form's own docked controls fill what is left.
        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If e.Control IsNot _caption Then _caption.SendToBack()
        End Sub
    End Class

End Namespace
