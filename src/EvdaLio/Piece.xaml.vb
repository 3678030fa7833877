' A letter tile control that shows one character, sits in a Grid cell of a board or rack, and can
' be dragged with the mouse. A press starts a drag by capturing the mouse and raising Piece_Drag,
' each move shifts the Trs offsets scaled by the shared ZoomFactor, and the release hit-tests the
' table to find the target container and cell, then raises Piece_Drop or cancels. The owning Table
' supplies the active flag, the grid, the rack and the selected-piece slot that these handlers
' read and write. A right click on a piece in a Grille gathers the horizontal and vertical words
' through it and offers a definition menu item for each.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class Piece
    Inherits UserControl

    Public Shared AnimLoops As Integer
    ''' <summary>
    ''' Shared by all pieces, so one value scales every drag delta and every drop point.
    ''' </summary>
    Public Shared ZoomFactor As Double
    ''' <summary>
    ''' Attached Double property whose change callback turns the number into a letter via
    ''' Chevalet.LetterCodes, so animating it cycles the displayed character.
    ''' </summary>
    Public Shared ChLettreProperty As DependencyProperty = _
            DependencyProperty.RegisterAttached("ChLettre", GetType(Double), GetType(Piece), New PropertyMetadata(AddressOf Piece_ChangeLettre))
    Public Sub New()
        ' Only this constructor binds the control to itself; the Table-based one below does not.
        DataContext = Me
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Last mouse position relative to the root visual, updated on every move so each move applies
    ''' only the delta since the previous event.
    ''' </summary>
    Friend DragStartY As Double
    Friend DragStartX As Double

    Public Delegate Sub PieceDragHandler(ByVal p As Piece)
    Public Delegate Sub PieceDropHandler(ByVal p As Piece, ByVal c As UserControl, ByVal l As Integer, ByVal c2 As Integer)

    Public Event Piece_Drag As PieceDragHandler
    '' <summary>Raised when the piece is moved and dropped. p is the current piece, c is the grid or rack, l is row, and c2 is column.</summary>
    Public Event Piece_Drop As PieceDropHandler

    Private _container As UserControl
    ''' <summary>
    ''' When True, presses and releases are ignored and the cursor shows an arrow (see SetLocked).
    ''' </summary>
    Friend IsLocked As Boolean = False
    Private _table As Table

    Sub New(ByVal Table As Table, ByVal Conteneur As FrameworkElement, ByVal Lettre As String, ByVal Col As Integer, Optional ByVal Row As Integer = 0)
        InitializeComponent()
        _table = Table
        ' Shared value rewritten by every new piece as three times the alphabet size.
        AnimLoops = Chevalet.AlphabetSize * 3
        _container = Conteneur
        ' Lettre must be set after InitializeComponent, since it writes straight into txtLettre.
        Me.Lettre = Lettre
        Place(Row, Col)
    End Sub

    ''' <summary>
    ''' Detaches the handlers wired by the Handles clauses so a disposed piece no longer reacts to
    ''' size or mouse input.
    ''' </summary>
    Private Sub RemoveHandlers()
        RemoveHandler LayoutRoot.SizeChanged, AddressOf LayoutRoot_SizeChanged
        RemoveHandler LayoutRoot.MouseLeftButtonDown, AddressOf LayoutRoot_MouseLeftButtonDown
        RemoveHandler LayoutRoot.MouseLeftButtonUp, AddressOf LayoutRoot_MouseLeftButtonUp
        RemoveHandler LayoutRoot.MouseMove, AddressOf LayoutRoot_MouseMove
    End Sub

    Sub Dispose()
        RemoveHandlers()
        LayoutRoot.Children.Clear()
        Content = Nothing
    End Sub

    Property Lettre() As String
        Get
            Return txtLettre.Text
        End Get
        Set(ByVal value As String)
            txtLettre.Text = value
        End Set
    End Property

    Friend Function GetRow() As Integer
        Return GetValue(Grid.RowProperty)
    End Function

    Friend Sub SetRow(ByVal Value As Integer)
        SetValue(Grid.RowProperty, Value)
    End Sub

    Friend Function GetColumn() As Integer
        Return GetValue(Grid.ColumnProperty)
    End Function

    Friend Sub SetColumn(ByVal Value As Integer)
        SetValue(Grid.ColumnProperty, Value)
    End Sub

    Friend Sub Place(ByVal Lig As Integer, ByVal Col As Integer)
        SetRow(Lig)
        SetColumn(Col)
        ' Name encodes the cell, e.g. row 3, column 7 gives "P0307".
        Name = "P" & Format(Lig, "00") & Format(Col, "00")
    End Sub

#Region "Zoom factor"
    Private Sub LayoutRoot_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles LayoutRoot.SizeChanged
        ' Font follows the border width, e.g. a 40-pixel-wide tile gets a 30-point letter.
        txtLettre.FontSize = BordPiece.ActualWidth * 0.75
    End Sub
#End Region

#Region "Mouse Drag"
    Dim _dragging As Boolean
    Private Sub LayoutRoot_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LayoutRoot.MouseLeftButtonDown
        ' Locked pieces and inactive tables do not start a drag.
        If IsLocked Then Return
        If Not _table.Actif Then Return
        _table.PlayGrid.Controller.Close()
        RaiseEvent Piece_Drag(Me)
        ' Raised to 100 so the dragged tile draws above others; CancelDrag and a successful drop
        ' drop it back to 75.
        SetValue(Canvas.ZIndexProperty, 100)
        DragStartY = e.GetPosition(Nothing).Y
        DragStartX = e.GetPosition(Nothing).X
        _dragging = True
        ' Capturing keeps MouseMove and MouseLeftButtonUp arriving here even when the pointer
        ' leaves the tile.
        LayoutRoot.CaptureMouse()
        ' Table tracks the piece being dragged until CancelDrag or a drop clears it.
        _table._selectedPiece = Me
    End Sub
    ''' <summary>
    ''' Returns the piece to its resting state without raising Piece_Drop; the caller of
    ''' MouseLeftButtonUp also resets Trs afterwards.
    ''' </summary>
    Friend Sub CancelDrag()
        LayoutRoot.ReleaseMouseCapture()
        _dragging = False
        SetValue(Canvas.ZIndexProperty, 75)
        _table._selectedPiece = Nothing
    End Sub
    Private Sub LayoutRoot_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles LayoutRoot.MouseMove
        If Not _dragging Then Return
        With Trs
            ' Screen deltas are divided by ZoomFactor, e.g. a 20-pixel move at zoom 2 shifts the
            ' tile 10 units.
            .X += (e.GetPosition(Nothing).X - DragStartX) / ZoomFactor '' /ZoomFactor in order to deal with huge scale transformation 
            .Y += (e.GetPosition(Nothing).Y - DragStartY) / ZoomFactor
        End With
        DragStartY = e.GetPosition(Nothing).Y
        DragStartX = e.GetPosition(Nothing).X
    End Sub
    Private Sub LayoutRoot_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LayoutRoot.MouseLeftButtonUp
        If IsLocked Then Return
        LayoutRoot.ReleaseMouseCapture()
        _dragging = False
        Dim Pt As Point = e.GetPosition(_table.GridJeu)
        ' Hit testing needs host coordinates, so the GridJeu-relative point is scaled by
        ' ZoomFactor before the lookup.
        Pt = New Point(Pt.X * ZoomFactor, Pt.Y * ZoomFactor)        '' Multiply X and Y by zoom factor to get the actual coordinate
        Dim v = VisualTreeHelper.FindElementsInHostCoordinates(Pt, _table.MainGrid)
        ' The last Grille or Chevalet under the point is taken as the target container.
        Dim NewCol As UserControl = v.LastOrDefault(Function(t) TypeOf t Is Grille OrElse TypeOf t Is Chevalet)
        ' The first Rectangle under the point supplies the cell, through its Grid row and column.
        Dim NewLine = v.FirstOrDefault(Function(t) TypeOf t Is Shapes.Rectangle)
        'NewLine is used to determine the row
        If NewLine Is Nothing OrElse NewCol Is Nothing Then
            CancelDrag()
        Else
            ' Row and column come from the hit rectangle, not from this piece, so handlers receive
            ' the target cell.
            Dim l As Integer = NewLine.GetValue(Grid.RowProperty)
            Dim c As Integer = NewLine.GetValue(Grid.ColumnProperty)
            SetValue(Canvas.ZIndexProperty, 75)
            ' Piece_Drop handlers decide whether the piece actually moves; this control only
            ' reports the target.
            RaiseEvent Piece_Drop(Me, NewCol, l, c)
            _table._selectedPiece = Nothing
            ResetZIndex()
        End If
        ' Trs always returns to zero, so the tile snaps back to its Grid cell whether or not a
        ' handler repositioned it.
        With Trs
            .X = 0
            .Y = 0
        End With
    End Sub

    ''' <summary>
    ''' Puts rack and board back on the same layer after a drop.
    ''' </summary>
    Private Sub ResetZIndex()
        _table.Rack.SetValue(Canvas.ZIndexProperty, 50)
        _table.PlayGrid.SetValue(Canvas.ZIndexProperty, 50)
    End Sub
#End Region

    Friend Sub SetLocked(ByVal Value As Boolean)
        IsLocked = Value
        ' Hand cursor signals a draggable piece, arrow a locked one.
        Cursor = If(Value, Cursors.Arrow, Cursors.Hand)
    End Sub

    ''' <summary>
    ''' Red, Green and Blue require BordPiece.Background to be a SolidColorBrush; setters keep alpha
    ''' at 255 and CByte throws for values outside 0 to 255.
    ''' </summary>
    Property Red() As Integer
        Get
            Return CType(BordPiece.Background, SolidColorBrush).Color.R
        End Get
        Set(ByVal value As Integer)
            With CType(BordPiece.Background, SolidColorBrush)
                .Color = Color.FromArgb(255, CByte(value), .Color.G, .Color.B)
            End With
        End Set
    End Property
    Property Green() As Integer
        Get
            Return CType(BordPiece.Background, SolidColorBrush).Color.G
        End Get
        Set(ByVal value As Integer)
            With CType(BordPiece.Background, SolidColorBrush)
                .Color = Color.FromArgb(255, .Color.R, CByte(value), .Color.B)
            End With
        End Set
    End Property
    Property Blue() As Integer
        Get
            Return CType(BordPiece.Background, SolidColorBrush).Color.B
        End Get
        Set(ByVal value As Integer)
            With CType(BordPiece.Background, SolidColorBrush)
                .Color = Color.FromArgb(255, .Color.R, .Color.G, CByte(value))
            End With
        End Set
    End Property

    Property ChLettre() As Double
        Get
            Return CType(GetValue(ChLettreProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(ChLettreProperty, value)
        End Set
    End Property

    Private Shared Sub Piece_ChangeLettre(ByVal Sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' The Double is rounded into a Byte, so values outside 0 to 255 throw.
        Dim v As Byte = e.NewValue
        If v >= Chevalet.AlphabetSize Then
            ' Wraps the index into the alphabet, e.g. with a size of 26 a value of 60 becomes 60 -
            ' 26*2 = 8.
            v -= Chevalet.AlphabetSize * Int(v / Chevalet.AlphabetSize)
        End If
        ' The letter shown is the key at that position in LetterCodes.
        CType(Sender, Piece).txtLettre.Text = Chevalet.LetterCodes.ElementAt(v).Key
    End Sub

#Region "Right click"
    ''' <summary>
    ''' Adds a context menu item to getDefinition of word.
    ''' </summary>
    ''' <param name="menu">The context menu (usually listbox.ContextMenu)</param>
    ''' <param name="CurrentString">The string to search in the dictionary</param>
    ''' <param name="Index">The location to insert the item in the location</param>
    Private Sub AddDefinitionItem(ByVal menu As ContextMenu, ByVal CurrentString As String, ByVal Index As Integer)
        Dim item As New MenuItem()
        With item
            .Tag = CurrentString
            ' The header is a resource format string filled with the word; Tag keeps the raw word
            ' for Def_Click.
            .Header = String.Format(My.Resources.Strings.Definition, CurrentString)
            AddHandler .Click, AddressOf Def_Click
        End With
        menu.Items.Insert(Index, item)
    End Sub

    Private Sub LayoutRoot_MouseRightButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LayoutRoot.MouseRightButtonDown
        ' Definitions are offered only for pieces on the board, and not when the current language
        ' is "Visiteur".
        If TypeOf (_container) IsNot Grille Then Return
        If UiHelpers.CurrentLanguage = "Visiteur" Then Return
        Dim NewPos As Point = e.GetPosition(Lobby.Current)
        Dim MyMenu As New ContextMenu
        ' Scanning walks outward from this piece through adjacent filled cells; a cell whose
        ' CellTurns value is -1 marks the word as broken and it is not offered.
        Dim wordBuilder As New Text.StringBuilder(13)
        Dim gr As Grille = _table.PlayGrid
        Dim isBroken As Boolean = False
        Dim L1, C1 As Integer
        'Left and Up
        For col As Integer = GetColumn() - 1 To 0 Step -1
            If CDbl(gr.CellTurns(GetRow(), col)) = -1 Then
                isBroken = True
                Exit For
            ElseIf gr.Cells(GetRow(), col) Is Nothing Then
                Exit For
            End If
            wordBuilder.Insert(0, gr.Cells(GetRow(), col))
        Next
        'Right and down
        If Not isBroken Then
            ' Rightward scan includes this piece's own cell and stops at column 12, the last index
            ' the loop reaches.
            For col As Integer = GetColumn() To 12
                If CDbl(gr.CellTurns(GetRow(), col)) = -1 Then
                    isBroken = True
                    Exit For
                ElseIf gr.Cells(GetRow(), col) Is Nothing Then
                    Exit For
                End If
                wordBuilder.Append(gr.Cells(GetRow(), col))
            Next
            If isBroken = False Then
                L1 = wordBuilder.Length
                ' A lone letter (length 1) is not offered as a word.
                If L1 > 1 Then AddDefinitionItem(MyMenu, wordBuilder.ToString, 0)
            End If
        End If

        wordBuilder.Clear()
        isBroken = False
        'Up and left
        For lig As Integer = GetRow() - 1 To 0 Step -1
            If CDbl(gr.CellTurns(lig, GetColumn())) = -1 Then
                isBroken = True
                Exit For
            ElseIf gr.Cells(lig, GetColumn()) Is Nothing Then
                Exit For
            End If
            wordBuilder.Insert(0, gr.Cells(lig, GetColumn()))
        Next
        If Not isBroken Then 'Down and right 
            For lig As Integer = GetRow() To 12
                If CDbl(gr.CellTurns(lig, GetColumn())) = -1 Then
                    isBroken = True
                    Exit For
                ElseIf gr.Cells(lig, GetColumn()) Is Nothing Then
                    Exit For
                End If
                wordBuilder.Append(gr.Cells(lig, GetColumn()))
            Next
            ' When the vertical word is broken and no horizontal word was found, no menu opens.
            If isBroken AndAlso L1 <= 1 Then Return
            C1 = wordBuilder.Length
            If C1 > 1 AndAlso Not isBroken Then
                ' The longer word goes first, e.g. horizontal "CAT" (3) and vertical "CATS" (4)
                ' put the vertical item at index 0.
                AddDefinitionItem(MyMenu, wordBuilder.ToString, If(C1 > L1, 0, 1))
            ElseIf L1 = 1 Then
                Return '' If it is only an isolated letter: Abort
            End If
        End If

        With MyMenu
            .Padding = New Thickness(0)
            ' Offsets are scaled by the lobby's zoom and nudged 3 pixels so the menu opens just
            ' off the pointer.
            .HorizontalOffset = NewPos.X * Lobby.Current.ZoomFactor + 3
            .VerticalOffset = NewPos.Y * Lobby.Current.ZoomFactor + 3
            AddHandler .Closed, AddressOf Menu_Closed
            .IsOpen = True
        End With
        ' Marking the event handled keeps the click from reaching other handlers.
        e.Handled = True
    End Sub

    Private Sub Def_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Passes the word, formatted into the MentionDef resource string, to
        ' UiHelpers.EvaluateScript.
        UiHelpers.EvaluateScript(String.Format(My.Resources.Strings.MentionDef, CType(sender, MenuItem).Tag))
    End Sub
    Private Sub Menu_Closed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim menu As ContextMenu = CType(sender, ContextMenu)
        ' Detaches this handler once the menu closes, since a new menu and handler are made on
        ' every right click.
        RemoveHandler menu.Closed, AddressOf Menu_Closed
    End Sub
#End Region

End Class
