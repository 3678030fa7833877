' Drives keyboard entry of a word on the 13-by-13 board. A cell picked with AttachToCell becomes
' the cursor, and a glyph in that cell shows the typing direction. Typed letters move from the
' rack onto the board at a separate insert cell, which advances past occupied cells. Focus on
' InputBox subscribes KeyDown and KeyUp on the lobby's layout root; losing focus unsubscribes
' them, removes the glyph and refreshes the rack. Arrow keys either move an empty cursor or, once
' letters are placed, move the new run through Board.ShiftRange, and Backspace returns the last
' placed piece to the rack.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Friend NotInheritable Class CrosswordCursor

    Friend Board As Grille
    Friend WithEvents InputBox As TextBox
    ''' <summary>
    ''' Step per direction index: direction 0 moves one column right and direction 1 one row down;
    ''' it is read together with RowSteps at the same index.
    ''' </summary>
    Private Shared ColumnSteps As Integer() = {1, 0}
    Private Shared RowSteps As Integer() = {0, 1}
    ''' <summary>
    ''' Indexed by direction, so 0 shows a right arrow and 1 a down arrow.
    ''' </summary>
    Private Shared DirectionGlyphs As Char() = {"→"c, "↓"c}
    Private WithEvents Rect As Rectangle
    ''' <summary>
    ''' The cursor cell is where the current word starts and where the glyph sits, while the insert
    ''' cell is where the next typed letter goes. The two are equal until a letter is placed, and
    ''' KeyDown uses that equality to tell an empty cursor from one with letters behind it.
    ''' </summary>
    Private cursorRow As Integer
    Private cursorCol As Integer
    Private insertRow As Integer
    Private insertCol As Integer
    Private WithEvents Glyph As TextBlock
    Private direction As Integer
    Private hostTable As Table
    Private keysSubscribed As Boolean
    ''' <summary>
    ''' Set at the end of each KeyDown on a started table and cleared by KeyUp, so a held arrow key
    ''' moves placed letters only once per press.
    ''' </summary>
    Private keyHeld As Boolean
    ''' <summary>
    ''' Index in Board.PlacedPieces of the first piece placed since the last AttachToCell; the arrow
    ''' and Backspace code treat pieces from here on as the current word.
    ''' </summary>
    Private firstNewPiece As Integer

    Public Sub New(ByVal owner As Table)
        Glyph = New TextBlock()
        hostTable = owner
        With Glyph
            .FontFamily = New FontFamily("")
            .HorizontalAlignment = HorizontalAlignment.Stretch
            .VerticalAlignment = VerticalAlignment.Center
            .TextAlignment = TextAlignment.Center
        End With
        SetDirection(0)
    End Sub

    Private Sub PlaceGlyph()
        With Glyph
            .SetValue(Grid.RowProperty, cursorRow)
            .SetValue(Grid.ColumnProperty, cursorCol)
        End With
    End Sub

    Private Sub SyncInsertPosition()
        insertRow = cursorRow
        insertCol = cursorCol
        PlaceGlyph()
    End Sub

    ''' <summary>
    ''' The value indexes DirectionGlyphs, so only 0 or 1 is valid.
    ''' </summary>
    Public Sub SetDirection(ByVal value As Integer)
        direction = value
        Glyph.Text = CStr(DirectionGlyphs(value))
    End Sub

    Friend Sub AttachToCell(ByVal cell As Rectangle)
        ' Focusing the hidden box leads to InputBox_GotFocus, which subscribes the key handlers.
        InputBox.Focus()
        ' Read before Rect is overwritten, so Glyph joins LayoutRoot only on the first attach after a
        ' detach.
        Dim wasDetached As Boolean = IsNothing(Rect)
        Rect = cell
        With cell
            cursorRow = CInt(.GetValue(Grid.RowProperty))
            cursorCol = CInt(.GetValue(Grid.ColumnProperty))
        End With
        SyncInsertPosition()
        If wasDetached Then
            Board.Grille.Children.Add(Glyph)
        End If
        ' Pieces already in the list belong to earlier placements, so the new word's pieces start
        ' at this count; for example, with 3 pieces placed, the next one typed is index 3.
        firstNewPiece = Board.PlacedPieces.Count
    End Sub

    Friend Sub DetachGlyph()
        Board.Grille.Children.Remove(Glyph)
        ' Clearing Rect makes the next AttachToCell add Glyph again.
        Rect = Nothing
        SetDirection(0)
    End Sub

    ''' <summary>
    ''' The board's hidden text box: it takes the focus and the typed characters.
    ''' </summary>
    Friend Sub SetInputBox(ByVal box As TextBox)
        InputBox = box
    End Sub

    ''' <summary>
    ''' Takes the cursor off the board, as when a tile is picked up with the mouse.
    ''' </summary>
    Friend Sub Close()
        DetachGlyph()
    End Sub

    Friend Sub SubscribeKeys()
        If Not keysSubscribed Then
            AddHandler Lobby.Current.LayoutRoot.KeyDown, AddressOf KeyDown
            AddHandler Lobby.Current.LayoutRoot.KeyUp, AddressOf KeyUp
            keysSubscribed = True
        End If
    End Sub

    Friend Sub UnsubscribeKeys()
        If keysSubscribed Then
            RemoveHandler Lobby.Current.LayoutRoot.KeyDown, AddressOf KeyDown
            RemoveHandler Lobby.Current.LayoutRoot.KeyUp, AddressOf KeyUp
            DetachGlyph()
            keysSubscribed = False
        End If
        ' The rack refresh runs even when the handlers were not subscribed.
        hostTable.Rack.RefreshPieces()
    End Sub

    Private Sub Rect_LayoutUpdated(ByVal sender As Object, ByVal e As EventArgs) Handles Rect.LayoutUpdated
        ' Keeps the arrow at three quarters of the cell width; for example, a 40-pixel cell gives
        ' font size 30.
        Glyph.FontSize = Rect.ActualWidth * 0.75
    End Sub

    Private Sub Glyph_MouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Glyph.MouseLeftButtonDown
        SetDirection(If(direction <> 0, 0, 1))
    End Sub

    Friend Sub KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        e.Handled = True
        keyHeld = False
    End Sub

    ''' <summary>
    ''' Steps at least once, then keeps stepping while the position is on the board and its cell is
    ''' occupied. It therefore ends on the first empty cell or one step off the board (-1 or 13).
    ''' For example, from (5,5) going right with (5,6) and (5,7) filled, it stops at (5,8).
    ''' </summary>
    Private Sub ShiftPosition(ByRef row As Integer, ByRef col As Integer, ByVal dRow As Integer, ByVal dCol As Integer)
        Do
            row += dRow
            col += dCol
        Loop While row >= 0 AndAlso col >= 0 AndAlso row <= 12 AndAlso col <= 12 AndAlso Not IsNothing(Board.Cells(row, col))
    End Sub

    Friend Sub KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        e.Handled = True
        ' Keys are swallowed but ignored until the table has started, and keyHeld is not set in
        ' that case.
        If Not hostTable.Started Then Return

        Select Case e.Key
            Case Key.Enter
                hostTable.SubmitTurn()

            Case Key.Back
                ' Acts only when letters were typed since the cursor was set. The removed piece's
                ' cell becomes the insert cell again, so the next letter refills it.
                If insertCol <> cursorCol OrElse insertRow <> cursorRow Then
                    Dim letter As String
                    With Board
                        Dim last As Piece = .PlacedPieces.Last
                        With last
                            insertRow = .GetRow()
                            insertCol = .GetColumn()
                            letter = .Lettre
                        End With
                        .RemovePieceFromBoard(last)
                    End With
                    ' The letter goes back to the rack that the piece came from.
                    hostTable.Rack.AddPiece(letter, 0, True)
                End If

            Case Key.Left, Key.Up, Key.Right, Key.Down
                Dim forward As Boolean = False
                Dim dCol, dRow As Integer
                Select Case e.Key
                    Case Key.Right
                        dCol = 1
                        dRow = 0
                        forward = True
                    Case Key.Down
                        dCol = 0
                        dRow = 1
                        forward = True
                    Case Key.Left
                        dCol = -1
                        dRow = 0
                    Case Key.Up
                        dCol = 0
                        dRow = -1
                End Select

                ' Nothing is typed yet, so the arrow moves the cursor itself to the next empty
                ' cell that way, and the cursor stays put if that would leave the board.
                If cursorRow = insertRow AndAlso cursorCol = insertCol Then
                    Dim row As Integer = cursorRow
                    Dim col As Integer = cursorCol
                    ShiftPosition(row, col, dRow, dCol)
                    If row >= 0 AndAlso col >= 0 AndAlso row < 13 AndAlso col < 13 Then
                        cursorRow = row
                        cursorCol = col
                        SyncInsertPosition()
                    End If
                ElseIf Not keyHeld Then
                    If dCol <> 0 AndAlso direction = 0 OrElse dRow <> 0 AndAlso direction = 1 Then
                        ' Backward: the target is the first empty cell before the cursor, and only
                        ' the lower bound is checked because the step is negative. The insert cell
                        ' is set to the last placed piece, the run is passed to ShiftRange, and
                        ' the cursor takes the target cell.
                        If Not forward Then
                            Dim row As Integer = cursorRow
                            Dim col As Integer = cursorCol
                            ShiftPosition(row, col, dRow, dCol)
                            If row >= 0 AndAlso col >= 0 Then
                                With Board.PlacedPieces.Last
                                    insertRow = .GetRow()
                                    insertCol = .GetColumn()
                                End With
                                Board.ShiftRange(firstNewPiece, False, row, col)
                                cursorRow = row
                                cursorCol = col
                                PlaceGlyph()
                            End If
                        ElseIf insertRow < 13 AndAlso insertCol < 13 Then
                            Board.ShiftRange(firstNewPiece, True, insertRow, insertCol)
                            With Board.PlacedPieces(firstNewPiece)
                                cursorRow = .GetRow()
                                cursorCol = .GetColumn()
                            End With
                            ShiftPosition(insertRow, insertCol, dRow, dCol)
                            PlaceGlyph()
                        End If
                    End If
                End If

            Case Key.Tab
                ' Same toggle as a click on the glyph, made without going through SetDirection.
                direction = If(direction <> 0, 0, 1)
                Glyph.Text = CStr(DirectionGlyphs(direction))

            Case Else
                If e.Key = Key.Escape Then
                    ' Escape ends the turn only when pieces have been placed.
                    If Board.PlacedPieces.Count <> 0 Then
                        Board.FinishTurn(Nothing)
                    End If
                ElseIf insertRow >= 0 AndAlso insertCol >= 0 AndAlso insertRow <= 12 AndAlso insertCol <= 12 Then
                    ' Keys that the Key enum cannot name are left unhandled so the text box
                    ' receives the character. ReadInputBox is queued through the dispatcher so it
                    ' runs after this handler returns.
                    If e.Key = Key.Unknown Then
                        e.Handled = False
                        Board.Dispatcher.BeginInvoke(New Action(AddressOf ReadInputBox))
                    Else
                        ' Named keys pass their enum name; for example, Key.A gives "A", which
                        ' PlaceLetter matches against the rack.
                        PlaceLetter(e.Key.ToString())
                    End If
                End If
        End Select
        keyHeld = True
    End Sub

    Private Sub PlaceLetter(ByVal letter As String)
        ' A letter not found in the rack Slots leaves the board and the insert cell unchanged.
        ' Otherwise the rack piece in that slot is removed, the letter is placed at the insert
        ' cell, and the insert cell advances along the direction past occupied cells. For example,
        ' with direction 0 it goes from (4,2) to (4,3) when that cell is empty.
        Dim index As Integer = Array.IndexOf(hostTable.Rack.Slots, letter)
        If index <> -1 Then
            With hostTable.Rack
                .RemovePiece(.FindPieceBySlot(index))
            End With
            Board.TryPlacePiece(letter, insertRow, insertCol, False, True)
            ShiftPosition(insertRow, insertCol, RowSteps(direction), ColumnSteps(direction))
        End If
    End Sub

    Private Sub ReadInputBox()
        With InputBox
            ' Upper-cased to match rack letters, so "a" becomes "A"; the box is cleared so the
            ' next read sees only new input.
            PlaceLetter(.Text.ToUpper())
            .Text = String.Empty
        End With
    End Sub

    Private Sub InputBox_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles InputBox.GotFocus
        SubscribeKeys()
    End Sub

    Private Sub InputBox_LostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles InputBox.LostFocus
        UnsubscribeKeys()
    End Sub

End Class
