' Draws a 13 by 13 word board as a WPF user control, keeps the letter and owner of every square,
' and checks and scores each turn's tiles. Parallel arrays hold each square's letter (Cells), its
' owner or -1 for a tile placed this turn (CellTurns), and its bonus marker (Letters).
' PlacedPieces holds the tiles of the turn in progress and SubmittedPieces holds the committed
' ones. Tiles arrive through TryPlacePiece and move by drag and drop. ValidatePlay checks
' alignment, the centre square, gaps, contact, cross words and the word bank, and sends any
' failure to SubmitTurn, which returns the tiles to the rack and advances the turn. A committed
' turn runs through CommitTurn and ScoreTurn, which recolour captured squares, count tiles and
' bonuses, and may end the game with an animation.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports System.Windows.Media

Partial Public NotInheritable Class Grille
    Inherits UserControl

    ''' <summary>
    ''' Row and column pair stored in _scoredCells. AddScoredCell fills it and ScoreTurn reads it
    ''' back to find the tile to recolour.
    ''' </summary>
    Private NotInheritable Class CellPosition
        Friend Row As Integer
        Friend Column As Integer
        Public Sub New(ByVal p_Ligne As Integer, ByVal p_Colonne As Integer)
            Row = p_Ligne
            Column = p_Colonne
        End Sub
    End Class

    ''' <summary>
    ''' Must be assigned before Loaded fires, because Grille_Loaded builds the cursor controller
    ''' from it and takes GridJeu from it. ResizeBoard, FinishTurn and SubmitTurn also use its rack
    ''' and turn state.
    ''' </summary>
    Friend GameTable As Table
    Private WithEvents GridJeu As Grid
    '
    Friend Cells(12, 12) As String
    ''' <summary>
    ''' Owner of each square: -1 for a tile placed in the current turn, a player index 0 to 3 once
    ''' CommitTurn has run, and Nothing for an empty square. HasPlayedTile, AddScoredCell and
    ''' ValidatePlay all rely on -1 to tell pending tiles from committed ones.
    ''' </summary>
    Friend CellTurns(12, 12) As String
    ''' <summary>
    ''' Bonus marker of each square, written by SetBonusSquare even when ShowTiles hides the colour.
    ''' ScoreTurn compares it with the two marker strings to count bonuses or to end the game.
    ''' </summary>
    Public Letters(12, 12) As String
    ''' <summary>
    ''' Tiles put down during the turn in progress, in placement order. Only tiles placed with
    ''' animation on join this list. MovePiece re-adds a moved tile at the end, and ShiftRange
    ''' depends on the order.
    ''' </summary>
    Friend PlacedPieces As New List(Of Piece)
    Friend PlayerColors(3) As Color
    Private _playerBrushes(3) As SolidColorBrush
    ''' <summary>
    ''' Filled by ScoreTurn and reset at the start of each call. Indices 0 to 3 count the squares
    ''' captured from each player this turn, and index 4 counts the placed tiles plus all captures.
    ''' </summary>
    Friend TileCounts(4) As Integer
    ''' <summary>
    ''' Per-player count of placed tiles that land on first-kind bonus squares. Nothing here resets
    ''' it, so it keeps growing over the game.
    ''' </summary>
    Friend BonusCounts(3) As Integer
    Friend PendingText As String
    '
    Friend WithEvents InputBox As New TextBox
    Friend PendingWord As String
    Friend WordsFormed As New List(Of String)
    ''' <summary>
    ''' Squares holding other players' committed tiles that lie inside the words read by
    ''' ValidatePlay. ScoreTurn hands these squares to the current player.
    ''' </summary>
    Private _scoredCells As New List(Of CellPosition)
    ''' <summary>
    ''' Committed tiles kept across turns, so the end-of-game removal and ClearBoard can reach them.
    ''' </summary>
    Friend SubmittedPieces As New List(Of Piece)
    '
    Friend AllowShortWords As Boolean = True
    Friend ShowTiles As Boolean = True
    Friend HasEnded As Boolean = False
    ''' <summary>
    ''' While True, the four edge-midpoint label squares hold a marker in Cells. ValidatePlay blanks
    ''' those squares and SubmitTurn restores them, and FadeCellLabels acts only while the flag is
    ''' set.
    ''' </summary>
    Friend HasPendingRemoval As Boolean
    ''' <summary>
    ''' Callback saved by FinishTurn. OnReturnAnimationCompleted queues it on the dispatcher once
    ''' the return animation has ended.
    ''' </summary>
    Private _finishAction As [Delegate]
    Friend Controller As CrosswordCursor
    Private _inputEnabled As Boolean
    '
    Friend Shared AnimationMode As Integer = CInt(AppSettings.GetOrAddSetting(AppSettings.AnimationModeKey, 3))


    ''' <summary>
    ''' Builds the board once per instance. The four player colours are fixed by index 0 to 3, which
    ''' is the same index that CellTurns stores and that CommitTurn and ScoreTurn use for
    ''' recolouring.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        PlayerColors(0) = Color.FromArgb(&HFF, &HFF, &H33, &H33)
        PlayerColors(1) = Color.FromArgb(&HFF, &H0, &HC8, &H0)
        PlayerColors(2) = Color.FromArgb(&HFF, &H1E, &H6E, &HFF)
        PlayerColors(3) = Color.FromArgb(&HFF, &HF5, &HDC, &H1E)
        '
        For i As Integer = 0 To 3
            _playerBrushes(i) = New SolidColorBrush(PlayerColors(i))
        Next
        '
        BuildBoard()
    End Sub

    ''' <summary>
    ''' Dispose runs first, and then the handlers are removed. This includes the SB3 Completed
    ''' handler that FinishTurn may have attached, so a detached tile can no longer call back into
    ''' this board.
    ''' </summary>
    Private Sub DetachPiece(ByVal p_piece As Piece)
        With p_piece
            .Dispose()
            RemoveHandler .Piece_Drag, AddressOf Me.OnPieceDrag
            RemoveHandler .Piece_Drop, AddressOf Me.OnPieceDrop
            RemoveHandler .GetSB3().Completed, AddressOf Me.OnReturnAnimationCompleted
        End With
        Grille.Children.Remove(p_piece)
    End Sub

    ''' <summary>
    ''' The SizeChanged removal sits in a Try because GridJeu stays Nothing until Loaded assigns it.
    ''' Only Rectangle children carry the click handler, so every other child is skipped.
    ''' </summary>
    Private Sub UnhookEvents()
        Try
            RemoveHandler GridJeu.SizeChanged, AddressOf Me.Grille_SizeChanged
        Catch
        End Try
        '
        For Each element As UIElement In Grille.Children
            If TypeOf element Is Rectangle Then
                RemoveHandler element.MouseLeftButtonDown, AddressOf Me.Rect_MouseLeftButtonDown
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tiles of the current turn are not detached one by one here; clearing Children only takes
    ''' them off the board. Setting Content to Nothing leaves the control showing nothing.
    ''' </summary>
    Public Sub ClearBoard()
        'permet de supprimer toutes les animations de fin de partie si on revient sur le lobby plus tôt
        Me.UnhookEvents()
        For Each piece As Piece In SubmittedPieces
            DetachPiece(piece)
        Next
        SubmittedPieces.Clear()
        PlacedPieces.Clear()
        Grille.Children.Clear()
        Me.Content = Nothing
    End Sub

    ''' <summary>
    ''' Loaded can fire again when the control re-enters the tree. Without this removal, the handler
    ''' would build a second controller and add InputBox again although it already has a parent.
    ''' </summary>
    Private Sub Grille_Loaded(ByVal p_sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Controller = New CrosswordCursor(GameTable)

        Try
            ' Assigning the WithEvents field connects Grille_SizeChanged through its Handles
            ' clause. If reading it throws, GridJeu stays Nothing and the board does not follow
            ' size changes.
            GridJeu = GameTable.GridJeu
        Catch ex As Exception

        End Try

        '
        InputBox.SetValue(Canvas.ZIndexProperty, -200)
        ' A z-index of -200 draws the input box beneath every other child of the board. Controller
        ' then receives both this board and the box.
        Grille.Children.Add(InputBox)
        Controller.Board = Me
        Controller.SetInputBox(InputBox)
        RemoveHandler Me.Loaded, AddressOf Me.Grille_Loaded
    End Sub

    '
    Private Function CreateCellRectangle(ByVal i As Integer, ByVal y As Integer, ByVal p_fill As Brush) As Rectangle
        ' The 1,1,0,0 margin leaves the 1-pixel top and left lines of the cell's Border visible.
        ' The click handler attached here is the one UnhookEvents later removes.
        Dim rec As New Rectangle
        '
        With rec
            .Margin = New Thickness(1, 1, 0, 0)
            .Fill = p_fill
            AddHandler .MouseLeftButtonDown, AddressOf Me.Rect_MouseLeftButtonDown
            .SetValue(Grid.RowProperty, i)
            .SetValue(Grid.ColumnProperty, y)
        End With
        Grille.Children.Add(rec)
        Return rec
    End Function

    ''' <summary>
    ''' The board is layered in insertion order: background, then 169 bordered cells, then the
    ''' centre ellipse, then 169 clickable rectangles on top. The centre rectangle is Transparent so
    ''' the ellipse shows through, and a Transparent brush still takes clicks, unlike a null fill.
    ''' </summary>
    Private Sub BuildBoard()
        Dim couleurFondCentre As New SolidColorBrush(Color.FromArgb(255, 143, 188, 143))
        Dim couleurNoire As New SolidColorBrush(Colors.Black)
        ' Brush built from a hex string loaded at run time. It fills the background and every cell
        ' except the centre, and SetBonusSquare and AnimateEndOfGame load the same string.
        Dim couleurJaune As SolidColorBrush = UiHelpers.BrushFromHex(EncryptedResources.LoadString(-2087660877))
        Dim transparent As New SolidColorBrush(Colors.Transparent)
        '
        With Grille
            .Background = couleurJaune
            '
            For i As Integer = 1 To 13
                ' Thirteen default star-sized rows and columns share the grid evenly, so cells
                ' stay square as long as the grid is square, which ResizeBoard maintains.
                .RowDefinitions.Add(New RowDefinition())
            Next
            '
            For i As Integer = 1 To 13
                .ColumnDefinitions.Add(New ColumnDefinition())
            Next
            '
            For i As Integer = 0 To 12
                For j As Integer = 0 To 12
                    Dim bord As New Border
                    With bord
                        .BorderThickness = New Thickness(1, 1, 0, 0)
                        .BorderBrush = couleurNoire
                        .SetValue(Grid.RowProperty, i)
                        .SetValue(Grid.ColumnProperty, j)
                    End With
                    .Children.Add(bord)
                Next
            Next
        End With

        'cercle magique
        Dim cercleMagique As New Ellipse

        With cercleMagique
            .Fill = couleurFondCentre
            .Margin = New Thickness(2, 2, 1, 1)
            .SetValue(Grid.RowProperty, 6)
            .SetValue(Grid.ColumnProperty, 6)
        End With
        Grille.Children.Add(cercleMagique)

        '
        For i As Integer = 0 To 12
            For j As Integer = 0 To 12
                ' Each rectangle is named from a format string and its coordinates so it can be
                ' fetched by name later. The centre square gets the transparent fill.
                CreateCellRectangle(i, j, If(i = 6 AndAlso j = 6, transparent, couleurJaune)).Name = String.Format(EncryptedResources.LoadString(-2087661247), i, j)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Marks 28 squares and needs BuildBoard's named rectangles to exist. Four diagonal runs of
    ''' five give 20 first-kind squares in a diamond around the centre. The lattice of rows and
    ''' columns 0, 6 and 12, minus the centre, gives 8 second-kind squares at the corners and edge
    ''' midpoints.
    ''' </summary>
    Friend Sub ColorBonusSquares()
        Dim couleurRouge As New SolidColorBrush(Color.FromArgb(255, 222, 120, 115))
        Dim couleurJaune As New SolidColorBrush(Color.FromArgb(255, 247, 195, 115))
        '
        Dim debut As Integer = 1
        Dim fin As Integer = 5
        Dim pas As Integer = 6
        '
        For i As Integer = debut To fin
            ' With i from 1 to 5 this run covers (1,5), (2,4), (3,3), (4,2) and (5,1). The next
            ' three runs mirror it into the other quadrants; for example, the second covers (7,1)
            ' to (11,5).
            SetBonusSquare(EncryptedResources.LoadString(-2087661234), couleurJaune, i, 6 - i)
        Next
        '
        For i As Integer = debut To fin
            SetBonusSquare(EncryptedResources.LoadString(-2087661234), couleurJaune, i + 6, i)
        Next
        '
        For i As Integer = debut To fin
            SetBonusSquare(EncryptedResources.LoadString(-2087661234), couleurJaune, i, i + 6)
        Next
        '
        For i As Integer = debut To fin
            SetBonusSquare(EncryptedResources.LoadString(-2087661234), couleurJaune, i + 6, 12 - i)
        Next
        '
        For l As Integer = 0 To 12 Step pas
            ' Stepping by 6 over 0 to 12 visits 0, 6 and 12 on each axis. Skipping (6,6) leaves
            ' the four corners plus (0,6), (6,0), (6,12) and (12,6).
            For c As Integer = 0 To 12 Step pas
                If l = 6 AndAlso c = 6 Then Continue For
                SetBonusSquare(EncryptedResources.LoadString(-2087661226), couleurRouge, l, c)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The marker goes into Letters whether or not ShowTiles is set. With tiles hidden, the square
    ''' gets the ordinary cell colour, and ScoreTurn reads markers only while ShowTiles is True.
    ''' </summary>
    Private Sub SetBonusSquare(ByVal p_FileName As String, ByVal p_fill As Brush, ByVal p_i As Integer, ByVal p_j As Integer)
        Letters(p_i, p_j) = p_FileName
        '
        If ShowTiles Then
            FindCell(EncryptedResources.LoadString(-2087661218), p_i, p_j).Fill = p_fill
        Else
            FindCell(EncryptedResources.LoadString(-2087661218), p_i, p_j).Fill = UiHelpers.BrushFromHex(EncryptedResources.LoadString(-2087660877))
        End If
    End Sub

    Friend Function FindCell(ByVal p_FileName As String, ByVal p_i As Integer, ByVal p_j As Integer) As Rectangle
        ' The name is built from a format string, the given string and the coordinates. FindName
        ' returns Nothing when no element carries that name.
        Return Grille.FindName(String.Format(EncryptedResources.LoadString(-2087661210), p_FileName, p_i, p_j))
    End Function

    Private Function FindViewbox(ByVal p_i As Integer, ByVal p_j As Integer) As Viewbox
        ' Uses the same name format as the viewboxes created by AddCellLabels. It returns Nothing
        ' once RemoveCellLabels has taken them away.
        Return Grille.FindName(String.Format(EncryptedResources.LoadString(-2087661191), p_i, p_j))
    End Function

    '
    Private Sub FillLabelCells(ByVal p_FileName As String)
        '
        For l As Integer = 0 To 12 Step 6
            For c As Integer = 0 To 12 Step 6
                ' The Xor holds when exactly one coordinate is 6, which picks (0,6), (6,0), (6,12)
                ' and (12,6) out of the nine lattice points.
                If (l = 6) Xor (c = 6) Then
                    Cells(l, c) = p_FileName
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Marks the four edge-midpoint squares in Cells, which makes TryPlacePiece refuse them. It
    ''' also lays a bold label, stretched by a Viewbox, over each square and names it so FindViewbox
    ''' can locate it.
    ''' </summary>
    Public Sub AddCellLabels()
        '
        For l As Integer = 0 To 12 Step 6
            For c As Integer = 0 To 12 Step 6
                If (l = 6) Xor (c = 6) Then
                    Cells(l, c) = EncryptedResources.LoadString(-2087661306)
                    '
                    Dim txBloc As New TextBlock
                    With txBloc
                        .Text = EncryptedResources.LoadString(-2087661298)
                        .FontWeight = FontWeights.Bold
                        .Foreground = New SolidColorBrush(Color.FromArgb(&HFF, &H32, &H32, &H32))
                    End With
                    '
                    Dim viewbox As New Viewbox
                    With viewbox
                        .HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                        .VerticalAlignment = Windows.VerticalAlignment.Stretch
                        .SetValue(Grid.RowProperty, l)
                        .SetValue(Grid.ColumnProperty, c)
                        .Child = txBloc
                        .Name = String.Format(EncryptedResources.LoadString(-2087661191), l, c)
                    End With
                    Me.Grille.Children.Add(viewbox) '
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Clearing HasPendingRemoval first means later calls to ValidatePlay, SubmitTurn or
    ''' FadeCellLabels leave these squares alone.
    ''' </summary>
    Public Sub RemoveCellLabels()
        HasPendingRemoval = False
        For l As Integer = 0 To 12 Step 6
            For c As Integer = 0 To 12 Step 6
                If (l = 6) Xor (c = 6) Then
                    ' Only the label's mark is cleared: after a fade the square may hold a tile.
                    If Cells(l, c) = EncryptedResources.LoadString(-2087661306) Then Cells(l, c) = Nothing
                    Me.Grille.Children.Remove(Me.FindViewbox(l, c))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The handler detaches itself before the removal, so the storyboard does not call it again if
    ''' it is started once more.
    ''' </summary>
    Private Sub OnLabelFadeCompleted(ByVal sender As Object, ByVal e As EventArgs)
        Dim sb As Storyboard = sender
        RemoveHandler sb.Completed, AddressOf Me.OnLabelFadeCompleted
        Me.RemoveCellLabels()
    End Sub

    ''' <summary>
    ''' Runs only while labels are pending. The squares are emptied at once so tiles can go there,
    ''' and each label fades over 1.002 seconds. OnLabelFadeCompleted removes the labels afterwards.
    ''' </summary>
    Private Sub FadeCellLabels()
        If HasPendingRemoval Then
            Dim ctstTypePosition As Integer = 6
            HasPendingRemoval = False
            '
            For l As Integer = 0 To 12 Step ctstTypePosition
                For c As Integer = 0 To 12 Step ctstTypePosition
                    ' The loop visits (0,6), (6,0), (6,12) and (12,6) in that order. Only the
                    ' storyboard of (12,6), the last one started, gets the completion handler, so
                    ' RemoveCellLabels runs once after four fades of equal length.
                    If (l = 6) Xor (c = 6) Then
                        Cells(l, c) = Nothing
                        ' Expects the viewbox from AddCellLabels to still exist; FindViewbox
                        ' returns Nothing otherwise.
                        Dim vb As Viewbox = Me.FindViewbox(l, c)
                        Dim tb As TextBlock = vb.Child
                        '
                        Dim da As New DoubleAnimation
                        With da
                            ' TimeSpan arguments are days, hours, minutes, seconds and
                            ' milliseconds, so this is 1.002 seconds.
                            .Duration = New TimeSpan(0, 0, 0, 1, 2)
                            .From = 1.0
                            .[To] = 0.0
                        End With
                        '
                        Dim sb As New Storyboard
                        With sb
                            .Duration = da.Duration
                            .Children.Add(da)
                            Storyboard.SetTarget(da, tb)
                            Storyboard.SetTargetProperty(da, New PropertyPath(EncryptedResources.LoadString(-2087661290)))
                            '
                            If l = 12 AndAlso c = 6 Then
                                AddHandler .Completed, AddressOf Me.OnLabelFadeCompleted
                            End If
                            .Begin()
                        End With
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Cell size is the smaller of the available height and the width, divided by 14, which leaves
    ''' one cell of room around the 13-cell board. For example, a GridJeu 700 wide and 600 high with
    ''' row 1 at 50 gives min(536, 700)/14 ≈ 38.29. The board is then about 497.7 square, and the
    ''' rack is 38.29 high and 306.3 wide.
    ''' </summary>
    Friend Sub ResizeBoard()
        ' Any exception, such as GridJeu still being Nothing or a first child that is not a Grid,
        ' ends the method silently and keeps whatever sizes were already set.
        Try
            Dim g As Grid = DirectCast(Me.GridJeu.Children(0), Grid)
            Dim hauteurFFG As Double = g.RowDefinitions(1).ActualHeight
            Dim m_gridJeu As Grid = Me.GridJeu
            Dim HeuteurCellule As Double = Math.Min(m_gridJeu.ActualHeight - 14 - hauteurFFG, m_gridJeu.ActualWidth) / 14
            Dim dimensionGrilleJeu As Double = HeuteurCellule * 13
            '
            Grille.Height = dimensionGrilleJeu
            Grille.Width = Grille.Height
            '
            g.RowDefinitions(2).Height = New GridLength(HeuteurCellule)
            '
            With GameTable.Rack
                .Height = HeuteurCellule
                .Width = HeuteurCellule * 8
            End With
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Connected through the Handles clause once Grille_Loaded assigns GridJeu, so the board
    ''' follows every size change of the play area.
    ''' </summary>
    Private Sub Grille_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles GridJeu.SizeChanged
        ResizeBoard()
    End Sub

    ''' <summary>
    ''' p_i is the row and p_j the column, although the Piece constructor takes the column first.
    ''' Placement happens only on an empty square, which is then marked -1 as pending. Only with
    ''' animation True does the tile join PlacedPieces and get drag and drop handlers; otherwise
    ''' this board ignores its drags and ValidatePlay never checks it.
    ''' </summary>
    Friend Function TryPlacePiece(ByVal p_FileName As String, ByVal p_i As Integer, ByVal p_j As Integer, ByVal p_estBloquee As Boolean, ByVal animation As Boolean) As Boolean
        If IsNothing(Cells(p_i, p_j)) Then
            Dim piece As New Piece(GameTable, Me, p_FileName, p_j, p_i)
            AdjustPieceMargin(piece)
            Grille.Children.Add(piece)
            '
            If p_estBloquee Then
                piece.SetLocked(True)
            End If
            '
            Cells(p_i, p_j) = p_FileName
            CellTurns(p_i, p_j) = -1
            '
            If animation Then
                PlacedPieces.Add(piece)
                AddHandler piece.Piece_Drag, AddressOf Me.OnPieceDrag
                AddHandler piece.Piece_Drop, AddressOf Me.OnPieceDrop
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Empties both arrays at the tile's square before detaching it. Dropping a tile that is not in
    ''' PlacedPieces does no harm, since List.Remove just returns False.
    ''' </summary>
    Friend Sub RemovePieceFromBoard(ByVal p_piece As Piece)
        Dim numLigne As Integer = p_piece.GetRow()
        Dim numColonne As Integer = p_piece.GetColumn()
        '
        Cells(numLigne, numColonne) = Nothing 'Virer la lettre
        CellTurns(numLigne, numColonne) = Nothing 'Virer le jeton
        Me.DetachPiece(p_piece)

        'On supprime la pièce de la collection de pièces animées
        PlacedPieces.Remove(p_piece)
        p_piece = Nothing
    End Sub

    ''' <summary>
    ''' A top and left margin of 1 keeps the grid lines visible, as with the cell rectangles. On
    ''' column 12 or row 12, a margin of -1 on the right or bottom lets the tile reach one pixel
    ''' past its cell at the board's outer edge.
    ''' </summary>
    Private Sub AdjustPieceMargin(ByVal p_piece As Piece)
        With p_piece
            Dim numLigne As Integer = .GetRow()
            Dim numColonne As Integer = .GetColumn()
            '
            .GetLayoutRoot().Margin = New Thickness(1, 1, If(numColonne = 12, -1, 0), If(numLigne = 12, -1, 0))
        End With
    End Sub

    Private Sub MovePiece(ByVal p_piece As Piece, ByVal p_i As Integer, ByVal p_j As Integer)
        'Modifie les propriétés d'une case
        Dim numLigne As Integer = p_piece.GetRow()
        Dim numColonne As Integer = p_piece.GetColumn()
        ' The letter and lock state are read before RemovePieceFromBoard empties the square and
        ' disposes the tile. A new tile is then created at the target square with animation on, so
        ' it ends up last in PlacedPieces.
        Dim anciennLettre As String = Cells(numLigne, numColonne)
        Dim anciennBloque As Boolean = p_piece.IsLocked
        RemovePieceFromBoard(p_piece)
        TryPlacePiece(anciennLettre, p_i, p_j, anciennBloque, True)
    End Sub

    Friend Function GetPieceAt(ByVal p_ligne As Integer, ByVal p_colonne As Integer) As Piece
        ' The name is built from a fixed prefix plus the row and column formatted with a loaded
        ' pattern. Only a Piece named by the same scheme is found, and Nothing is returned
        ' otherwise.
        Return Grille.FindName(EncryptedResources.LoadString(-2087661048) & Format(p_ligne, EncryptedResources.LoadString(-2087661030)) & Format(p_colonne, EncryptedResources.LoadString(-2087661030)))
    End Function

    ''' <summary>
    ''' Lowers the rack and raises this board in z-order while a tile is dragged, so the tile is
    ''' drawn above the rack.
    ''' </summary>
    Private Sub OnPieceDrag(ByVal p_piece As Piece)
        'Lorsqu'on manipule et déplace une pièce sur la grille
        Me.GameTable.Rack.SetValue(Canvas.ZIndexProperty, -100)
        Me.SetValue(Canvas.ZIndexProperty, 50)
    End Sub

    ''' <summary>
    ''' Frees the square, creates a new rack tile with the same letter at slot p_numChev (locked
    ''' when p_modeAnimation is True), then disposes the board tile. RemovePieceFromBoard clears the
    ''' square and the list entry a second time, which changes nothing.
    ''' </summary>
    Private Sub ReturnPieceToRack(ByVal p_piece As Piece, ByVal p_numChev As Integer, ByVal p_modeAnimation As Boolean)
        With p_piece
            Cells(.GetRow(), .GetColumn()) = Nothing
            CellTurns(.GetRow(), .GetColumn()) = Nothing
            '
            GameTable.Rack.AddPiece(.Lettre, p_numChev, True).SetLocked(p_modeAnimation)
        End With
        '
        PlacedPieces.Remove(p_piece)
        RemovePieceFromBoard(p_piece)
    End Sub

    ''' <summary>
    ''' A tile dropped on an empty square of this board is rebuilt there by MovePiece. A drop on an
    ''' occupied square, including the tile's own square, cancels the drag. A drop on any other
    ''' control sends the tile back to the rack, using the new column as the rack slot.
    ''' </summary>
    Private Sub OnPieceDrop(ByVal p_piece As Piece, ByVal p_uc As UserControl, ByVal p_nouvelleLigne As Integer, ByVal p_nouvelleColonne As Integer)
        'Modifie les propriétés de la grille par rapport aux nouvelles propriétés de la pièce (cf. le if) ... au drop
        If p_uc Is Me Then 'Piéce ajoutée à la grille (en cours de propagation DragDrop)
            If IsNothing(Cells(p_nouvelleLigne, p_nouvelleColonne)) Then 'Donc la case n'est pas déjà remplie par une autre pièce
                MovePiece(p_piece, p_nouvelleLigne, p_nouvelleColonne)
            Else
                p_piece.CancelDrag()
            End If
        Else
            ReturnPieceToRack(p_piece, p_nouvelleColonne, False)
        End If
    End Sub


    ''' <summary>
    ''' Moves the tile at p_index, writes its letter and -1 at the new square, and empties its old
    ''' square. The old square is then handed back through the ByRef arguments, so the next call can
    ''' fill it.
    ''' </summary>
    Private Sub MovePieceAt(ByVal p_index As Integer, ByRef p_numLigne As Integer, ByRef p_numColonne As Integer)
        Dim piece As Piece = PlacedPieces(p_index)
        Dim anciennLigne As Integer = piece.GetRow()
        Dim anciennColonne As Integer = piece.GetColumn()
        '
        piece.Place(p_numLigne, p_numColonne)
        Cells(p_numLigne, p_numColonne) = piece.Lettre
        CellTurns(p_numLigne, p_numColonne) = -1
        Cells(anciennLigne, anciennColonne) = Nothing
        CellTurns(anciennLigne, anciennColonne) = Nothing
        '
        p_numLigne = anciennLigne
        p_numColonne = anciennColonne
    End Sub

    ''' <summary>
    ''' Chains MovePieceAt so each tile takes the square the previous one left; horizontal mode runs
    ''' from the list end back to p_index and vertical mode runs forward. For example, with tiles
    ''' listed at columns 3, 4 and 5 of row 2, ShiftRange(0, True, 2, 6) moves 5 to 6, then 4 to 5,
    ''' then 3 to 4, freeing column 3. p_index must be a valid index.
    ''' </summary>
    Friend Sub ShiftRange(ByVal p_index As Integer, ByVal p_modeHorizontal As Boolean, ByVal p_numLigne As Integer, ByVal p_numColonne As Integer)
        Dim piece As Piece = PlacedPieces(p_index)
        If p_modeHorizontal Then
            For i As Integer = PlacedPieces.Count - 1 To p_index Step -1
                MovePieceAt(i, p_numLigne, p_numColonne)
            Next
        Else
            For i As Integer = p_index To PlacedPieces.Count - 1
                MovePieceAt(i, p_numLigne, p_numColonne)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sends every tile of the turn back to the rack's next free slot. With no delegate this
    ''' happens at once. With a delegate, each rack copy fades in while the board tile fades out,
    ''' and only the last tile's SB3 triggers OnReturnAnimationCompleted. With a delegate but no
    ''' tiles, no storyboard starts and the delegate never runs.
    ''' </summary>
    Friend Sub FinishTurn(ByVal p_delegate As [Delegate])                   'L'actionADeclencherALaFin
        _finishAction = p_delegate
        GameTable.Rack.CurrentIndex = -1
        '
        With PlacedPieces
            Dim maxI As Integer = .Count - 1
            If IsNothing(p_delegate) Then
                Dim piece As Piece
                For i As Integer = 0 To maxI
                    piece = .Item(i)
                    GameTable.Rack.AddPiece(piece.Lettre, GameTable.Rack.NextFreeSlot(), True)
                Next
                '
                For i As Integer = maxI To 0 Step -1
                    ' Runs backwards because RemovePieceFromBoard drops each tile from
                    ' PlacedPieces; going forwards would shift the remaining indices and run past
                    ' the end.
                    RemovePieceFromBoard(.Item(i))
                Next
                PlacedPieces.Clear()
            Else
                For i As Integer = 0 To maxI
                    Dim piece As Piece = .Item(i)
                    '
                    Dim pieceRandom As Piece = GameTable.Rack.AddPiece(piece.Lettre, GameTable.Rack.NextFreeSlot(), True)
                    ' Opacity starts at 0 and the animation targets 1, so the rack tile fades in
                    ' while the board tile below fades to 0.
                    pieceRandom.Opacity = 0
                    pieceRandom.GetOpacityAnim().[To] = 1
                    pieceRandom.GetSB3().Begin()
                    With piece
                        .GetOpacityAnim().[To] = 0
                        Dim sb As Storyboard = .GetSB3()
                        If i = maxI Then
                            AddHandler sb.Completed, AddressOf Me.OnReturnAnimationCompleted
                        End If
                        sb.Begin()
                    End With
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Removes the tiles in reverse order for the same reason as FinishTurn. BeginInvoke queues the
    ''' saved callback, so it runs after this completion handler returns rather than inside it.
    ''' </summary>
    Private Sub OnReturnAnimationCompleted(ByVal p_sender As Object, ByVal p_e As EventArgs)
        With PlacedPieces
            For i As Integer = .Count - 1 To 0 Step -1
                RemovePieceFromBoard(.Item(i))
            Next
        End With
        '
        PlacedPieces.Clear()
        Me.Dispatcher.BeginInvoke(_finishAction)
    End Sub

    'Réinitialisation des variables du jeu pour le prochain tour, dépend de si on a réussi le tour précédent
    Friend Sub SubmitTurn(ByVal p_etatMachine As MoveError)
        ' ValidatePlay calls this only when a check fails, so the label markers it blanked are put
        ' back and those squares stay blocked.
        If HasPendingRemoval Then
            FillLabelCells(EncryptedResources.LoadString(-2087661306))
        End If
        '
        UiHelpers.SharedInstance.SetReason(p_etatMachine)
        ' True unless the player after the current one is the one stored as first clicked. With
        ' tiles on the board and this True, EndGame is called and the tiles return with an
        ' animation, and the turn advances once that ends. Otherwise the tiles return at once and
        ' the turn advances immediately.
        Dim estPresentJouerTour As Boolean = Not (GameTable.GetNextPlayer(GameTable._currentPlayer) = GameTable._firstClickedPlayer)
        If PlacedPieces.Count <> 0 AndAlso estPresentJouerTour Then
            GameTable.EndGame()
            FinishTurn(New Callback(Sub() GameTable.AdvanceTurn()))
        Else
            FinishTurn(Nothing)
            GameTable.AdvanceTurn()
        End If
    End Sub

    ''' <summary>
    ''' A square counts as played only when a committed turn owns it, meaning its value is neither
    ''' Nothing nor the pending -1.
    ''' </summary>
    Private Function HasPlayedTile(ByVal i As Integer, ByVal y As Integer) As Boolean
        'True --> Il y a une case jetée donc un chiffre
        Return Not IsNothing(CellTurns(i, y)) And Not CellTurns(i, y) = -1
    End Function

#Region "Valider mot"
    ''' <summary>
    ''' Looks for a committed tile next to the word spanning i to y on line p_numAxe. It checks the
    ''' two neighbouring lines over the same span, and the word's own line one square beyond each
    ''' end, clamped to the board; diagonal squares are not checked. For example, a word on row 3,
    ''' columns 4 to 6, checks (2,4)-(2,6), (3,3)-(3,7) and (4,4)-(4,6). It returns False when
    ''' nothing is found.
    ''' </summary>
    Private Function TouchesPlayedTile(ByVal p_modeAxe As Direction, ByVal p_numAxe As Integer, ByRef i As Integer, ByRef y As Integer) As Boolean
        'S'il y a une case jetée autour de la case donnée --> True !
        Dim existeLettreADroite As Boolean = False
        If p_modeAxe = Direction.Horizontal Then 'Horizontal
            If Not p_numAxe = 0 Then
                For k As Integer = i To y
                    If HasPlayedTile(p_numAxe - 1, k) Then Return True
                Next
            End If
            For k As Integer = Math.Max(i - 1, 0) To Math.Min(y + 1, 12)
                If HasPlayedTile(p_numAxe, k) Then Return True
            Next
            If p_numAxe < 12 Then
                For k As Integer = i To y
                    If HasPlayedTile(p_numAxe + 1, k) Then Return True
                Next
            End If
        Else
            If Not p_numAxe = 0 Then
                For k As Integer = i To y
                    If HasPlayedTile(k, p_numAxe - 1) Then Return True
                Next
            End If
            For k As Integer = Math.Max(i - 1, 0) To Math.Min(y + 1, 12)
                If HasPlayedTile(k, p_numAxe) Then Return True
            Next
            If p_numAxe < 12 Then
                For k As Integer = i To y
                    If HasPlayedTile(k, p_numAxe + 1) Then Return True
                Next
            End If
        End If
        '
        Return existeLettreADroite
    End Function

    ''' <summary>
    ''' Keeps squares whose owner is neither -1 nor the current player, which are the other players'
    ''' committed tiles that the word passes through.
    ''' </summary>
    Private Sub AddScoredCell(ByVal i As Integer, ByVal y As Integer)
        Dim nTour As Integer = CellTurns(i, y)
        If Not nTour = -1 AndAlso Not nTour = GameTable._currentPlayer Then
            _scoredCells.Add(New CellPosition(i, y))
        End If
    End Sub

    ''' <summary>
    ''' Widens i and y, passed by reference, to the whole run of filled squares along the line, then
    ''' joins their letters. The left scan stops before the first empty square or at 0, and the
    ''' right scan stops likewise or at 12. A single filled square gives an empty string, and an
    ''' empty square inside the range returns Nothing. For example, row 7 filled from columns 2 to 6
    ''' and called with i = 4, y = 6 ends with i = 2, y = 6 and five letters.
    ''' </summary>
    Private Function ReadWord(ByVal p_modeAxe As Direction, ByVal p_numAxe As Integer, ByRef i As Integer, ByRef y As Integer) As String
        'Cherche puis retourne le mot complet
        'p_numAxe --> Numéro ligne (horizontal) ou numéro colonne (vertical)
        Dim mot As String = String.Empty
        Dim j As Integer
        '
        If p_modeAxe = Direction.Horizontal Then
            For j = i To 1 Step -1
                If IsNothing(Cells(p_numAxe, j - 1)) Then Exit For
            Next
            '
            i = j
            For j = y To 12 - 1
                If IsNothing(Cells(p_numAxe, j + 1)) Then Exit For
            Next
            '
            y = j
            If Not i = y Then
                For j = i To y
                    If IsNothing(Cells(p_numAxe, j)) Then Return Nothing
                    mot += Cells(p_numAxe, j)
                    AddScoredCell(p_numAxe, j)
                Next
            End If
        Else
            For j = i To 1 Step -1
                If IsNothing(Cells(j - 1, p_numAxe)) Then Exit For
            Next
            '
            i = j
            For j = y To 12 - 1
                If IsNothing(Cells(j + 1, p_numAxe)) Then Exit For
            Next
            '
            y = j
            If Not i = y Then
                For j = i To y
                    If IsNothing(Cells(j, p_numAxe)) Then Return Nothing
                    mot += Cells(j, p_numAxe)
                    AddScoredCell(j, p_numAxe)
                Next
            End If
        End If
        Return mot
    End Function
    '
    Private Function CheckWord(ByVal p_mot As String, ByVal p_ligne As Integer, ByVal p_colonne As Integer) As Boolean
        'True si le mot est correct
        Dim longMot As Integer = p_mot.Length
        ' Words of zero or one letter pass without being recorded. When AllowShortWords is False,
        ' a word longer than two letters is refused if the square the callers pass, the word's
        ' last square, holds one particular loaded letter placed this turn. Every other word goes
        ' into WordsFormed for the bank check.
        If longMot > 1 Then
            If (Not AllowShortWords) AndAlso longMot > 2 AndAlso Cells(p_ligne, p_colonne) = EncryptedResources.LoadString(-2087661276) AndAlso CellTurns(p_ligne, p_colonne) = -1 Then
                Return False
            Else
                WordsFormed.Add(p_mot)
            End If
        End If
        Return True
    End Function
    '
    'Coeur de la validation des mots; recherche et mise en deux parties du cas horizontal et du cas vertical
    Friend Sub ValidatePlay()
        ' Label squares are blanked so they read as empty during the checks. SubmitTurn restores
        ' them if a check fails.
        If HasPendingRemoval Then
            FillLabelCells(Nothing)
        End If
        '
        UiHelpers.SharedInstance.SetReason(MoveError.None)
        '
        If PlacedPieces.Count < 2 Then
            SubmitTurn(MoveError.TooFewPieces)
            Return
        End If
        '
        'On récupère les plus petites/grandes valeurs des coordonnées x et y de la Grille
        With PlacedPieces
            Dim piece As Piece = .Item(0)
            Dim minLigne As Integer = piece.GetRow()
            Dim maxLigne As Integer = minLigne
            Dim minColonne As Integer = piece.GetColumn()
            Dim maxColonne As Integer = minColonne
            '
            Dim NbPieces As Integer = .Count
            ' Builds the bounding box of the turn's tiles. For example, tiles at (6,5), (6,6) and
            ' (6,7) give rows 6 to 6 and columns 5 to 7, so the play is horizontal on row 6.
            For i As Integer = 1 To NbPieces - 1
                piece = .Item(i)
                Dim ligne As Integer = CInt(piece.GetValue(Grid.RowProperty))
                Dim colonne As Integer = CInt(piece.GetValue(Grid.ColumnProperty))
                '
                If ligne < minLigne Then
                    minLigne = ligne
                End If
                If ligne > maxLigne Then
                    maxLigne = ligne
                End If
                If colonne < minColonne Then
                    minColonne = colonne
                End If
                If colonne > maxColonne Then
                    maxColonne = colonne
                End If
            Next
            '
            'Detection du mode actuel de placement de pièces
            Dim modeAxe As Direction
            ' Tiles spread over several rows must share one column, or the play fails with
            ' NotInLine. Tiles all in one row count as horizontal. Gaps between tiles are not
            ' checked here but by ReadWord.
            If maxLigne > minLigne Then
                'Mode vertical nécessaire puisque les lignes sont découpées
                If maxColonne > minColonne Then
                    'Il y a doublon
                    SubmitTurn(MoveError.NotInLine)
                    Return
                End If
                modeAxe = Direction.Vertical
            Else
                modeAxe = Direction.Horizontal
            End If
            '
            'Verif 1
            If IsNothing(Cells(6, 6)) Then
                SubmitTurn(MoveError.CenterNotCovered)
                Return
            End If
            'Verif 2
            'Récupérer le mot le plus grand formé à partir des nouvelles pièces et vérifier si contient bien la/les/aucune pièce(s)
            WordsFormed.Clear()
            _scoredCells.Clear()
            '
            Dim limite1 As Integer = If(modeAxe = Direction.Horizontal, minColonne, minLigne)                '1) Les premiers indices de la colonne ou de la ligne
            Dim limite2 As Integer = If(modeAxe = Direction.Horizontal, maxColonne, maxLigne)                'De même pour le second
            Dim ligneOuColonneRecherchee As Integer = If(modeAxe = Direction.Horizontal, minLigne, minColonne)        '2) Numéro de la ligne / colonne où tout va se passer (en ignorant tout le reste)
            ' limite1 and limite2 are passed by reference, so after this call they span the whole
            ' main word, including earlier tiles at either end. The cross-word loop below walks
            ' that full span. ReadWord also clears nothing, which is why _scoredCells was emptied
            ' just above.
            WordsFormed.Add(ReadWord(modeAxe, ligneOuColonneRecherchee, limite1, limite2))                '3)

            If IsNothing(WordsFormed(0)) Then
                SubmitTurn(MoveError.WordHasGap)
                Return
            End If
            '
            If Not CellTurns(6, 6) = -1 AndAlso Not TouchesPlayedTile(modeAxe, ligneOuColonneRecherchee, limite1, limite2) Then
                ' Reached when the centre tile comes from an earlier turn and the word touches no
                ' committed tile. A play that covers the centre itself this turn is exempt from
                ' the contact check.
                SubmitTurn(MoveError.NotConnected)
                Return
            End If
            '
            Dim mot As String = String.Empty
            Dim modeCroise As Direction
            Dim caseLimite1 As Integer
            Dim caseLimite2 As Integer
            '
            If modeAxe = Direction.Horizontal Then    'On va itérer dans la range colonne (puisque position trouvée = seule ligne)
                modeCroise = Direction.Vertical
                For cpt As Integer = limite1 To limite2
                    ' Only squares placed this turn get a cross word; squares from earlier turns
                    ' along the main word are skipped.
                    If Not CellTurns(minLigne, cpt) = -1 Then Continue For
                    caseLimite1 = minLigne
                    caseLimite2 = maxLigne
                    ' ReadWord starts from one filled square and only extends over filled squares,
                    ' so a cross word has no gap and is never Nothing here. A lone square gives an
                    ' empty string, which CheckWord lets through.
                    mot = ReadWord(modeCroise, cpt, caseLimite1, caseLimite2)
                    If Not CheckWord(mot, caseLimite2, cpt) Then
                        SubmitTurn(MoveError.InvalidCrossWord)
                        Return
                    End If
                Next
            Else
                modeCroise = Direction.Horizontal
                For cpt As Integer = limite1 To limite2
                    If Not CellTurns(cpt, minColonne) = -1 Then Continue For
                    caseLimite1 = minColonne
                    caseLimite2 = maxColonne
                    mot = ReadWord(modeCroise, cpt, caseLimite1, caseLimite2)
                    '
                    If Not CheckWord(mot, cpt, caseLimite2) Then
                        SubmitTurn(MoveError.InvalidCrossWord)
                        Return
                    End If
                Next
            End If
            '
            'Checker les mots dans la liste
            For Each mot In WordsFormed
                ' Words are looked up in lower case. The first unknown word is reported in upper
                ' case and ends the turn as a failure.
                If Not Lobby.Bank.Contains(mot.ToLower) Then
                    UiHelpers.SharedInstance.SetUnknownWord(mot.ToUpper)
                    SubmitTurn(MoveError.UnknownWord)
                    Return
                End If
            Next
            ' All checks passed. _scoredCells still holds the captured squares that ScoreTurn will
            ' consume.
            Lobby.ActiveTable.FinishTurn()

        End With
    End Sub
#End Region

    ''' <summary>
    ''' p_etatMachine is the current player's index. Captured squares are recoloured and reassigned
    ''' to this player, and the former owner's count is raised. For example, if player 1 lays 3
    ''' tiles and captures two squares of player 0 and one of player 2, TileCounts ends as 2, 0, 1,
    ''' 0, 6.
    ''' </summary>
    Private Sub ScoreTurn(ByVal p_etatMachine As Integer)
        'Met à jour les cases normales
        For i As Integer = 0 To 4
            TileCounts(i) = 0
        Next
        TileCounts(4) += PlacedPieces.Count
        '----- Recherche des mots bloqués
        With _scoredCells
            Dim tailleListeIndices As Integer = .Count
            For i As Integer = 0 To tailleListeIndices - 1
                With .Item(i)
                    Dim piece As Piece = GetPieceAt(.Row, .Column)
                    piece.GetColAnim().[To] = PlayerColors(p_etatMachine)
                    piece.GetSB().Begin()
                    ' The former owner is read here before the next lines overwrite it with the
                    ' current player. Reversing that order would credit the capture to the current
                    ' player.
                    TileCounts(CellTurns(.Row, .Column)) += 1
                    TileCounts(4) += 1
                    CellTurns(.Row, .Column) = p_etatMachine

                End With
            Next
        End With

        ' Placed tiles join the committed list before the bonus check, so the end-of-game removal
        ' below includes them.
        SubmittedPieces.AddRange(PlacedPieces)
        Dim MotErrone As Boolean
        If ShowTiles Then
            MotErrone = False
            ' The owner read in this loop is the current player, since CommitTurn set it just
            ' before calling this method.
            For Each piece In PlacedPieces
                Dim FileName As String = Letters(piece.GetRow(), piece.GetColumn())
                If FileName = EncryptedResources.LoadString(-2087661234) Then
                    Dim cptJoueur As Integer = CellTurns(piece.GetRow(), piece.GetColumn())
                    BonusCounts(cptJoueur) += 1
                ElseIf FileName = EncryptedResources.LoadString(-2087661226) Then
                    MotErrone = True
                End If
            Next
            '
            If MotErrone Then
                ' A placed tile on a second-kind square ends the game. In mode 0 every committed
                ' tile is removed at once and a 1.002-second timer starts, whose tick only stops
                ' and unhooks it. Other modes animate the tiles away first.
                HasEnded = True
                If AnimationMode = 0 Then
                    For Each piece In SubmittedPieces
                        RemovePieceFromBoard(piece)
                    Next
                    '
                    SubmittedPieces.Clear()
                    Dim timer As New DispatcherTimer
                    With timer
                        .Interval = New TimeSpan(0, 0, 0, 1, 2)
                        AddHandler timer.Tick, AddressOf Me.OnEndTimerTick
                        timer.Start()
                    End With
                Else
                    AnimateEndOfGame()
                End If
            End If
        End If
    End Sub

    '
    Friend Sub CommitTurn()
        ' The order matters. Labels fade first, then tiles are locked and owned by the current
        ' player, then ScoreTurn reads those owners and PlacedPieces, which is emptied only
        ' afterwards. This must follow a successful ValidatePlay, whose _scoredCells ScoreTurn
        ' consumes.
        Me.FadeCellLabels()
        '
        For Each piece As Piece In PlacedPieces
            With piece
                .SetLocked(True)
                CellTurns(.GetRow(), .GetColumn()) = GameTable._currentPlayer
                .GetColAnim().To = PlayerColors(GameTable._currentPlayer)
                .GetSB().Begin()
            End With
        Next
        '
        ScoreTurn(GameTable._currentPlayer)
        PlacedPieces.Clear()
    End Sub

#Region "Sabre / Couple"
    ''' <summary>
    ''' ScoreTurn calls this only when AnimationMode is not 0. Each committed tile gets its mode's
    ''' storyboard: 1 fades it out, 2 turns it the board colour, 3 shrinks it around its centre, and
    ''' 4 plays its exit storyboard. Only the last tile's storyboard triggers
    ''' OnEndAnimationCompleted, which removes them all. The Static duration of 1.002 seconds is
    ''' built once per instance.
    ''' </summary>
    Private Sub AnimateEndOfGame()
        Static duree As New Duration(New TimeSpan(0, 0, 0, 1, 2))
        Dim sb As Storyboard = Nothing
        '
        With SubmittedPieces
            Dim maxI As Integer = .Count - 1
            For i As Integer = 0 To maxI
                Dim piece As Piece = .Item(i)
                With piece
                    Select Case AnimationMode
                        Case 0

                        Case 1
                            sb = .GetSB3()
                            With .GetOpacityAnim()
                                .From = 1.0
                                .[To] = 0.0
                                .Duration = duree
                            End With
                        Case 2
                            sb = .GetSB()
                            .GetColAnim().[To] = UiHelpers.ColorFromHex(EncryptedResources.LoadString(-2087660877))
                        Case 3
                            sb = .GetSBGrow()
                            ' UpdateLayout makes ActualWidth and ActualHeight current, so the
                            ' scale centre falls in the middle of the tile.
                            .UpdateLayout()
                            .GetScale().CenterX = .ActualWidth / 2
                            .GetScale().CenterY = .ActualHeight / 2
                            With .GetGrowAnimX()
                                .From = 1.0
                                .[To] = 0.0
                                .Duration = duree
                            End With
                            With .GrowAnimY
                                .From = 1.0
                                .[To] = 0.0
                                .Duration = duree
                            End With
                        Case 4
                            sb = .SBExit
                            .GetExitAnim().Duration = duree
                    End Select
                End With
                With sb
                    If i = maxI Then
                        AddHandler .Completed, AddressOf Me.OnEndAnimationCompleted
                    End If
                    .Begin()
                End With
            Next
        End With
    End Sub

    ''' <summary>
    ''' Detaches and stops itself on the first tick, so the timer fires once and does nothing else.
    ''' </summary>
    Private Sub OnEndTimerTick(ByVal sender As Object, ByVal e As EventArgs)
        Dim timer As DispatcherTimer = sender
        RemoveHandler timer.Tick, AddressOf Me.OnEndTimerTick
        timer.Stop()
        timer = Nothing
    End Sub

    ''' <summary>
    ''' Unhooking from the storyboard that raised the event keeps a later Begin on the same tile
    ''' from repeating the removal.
    ''' </summary>
    Private Sub OnEndAnimationCompleted(ByVal sender As Object, ByVal e As EventArgs)
        RemoveHandler CType(sender, Storyboard).Completed, AddressOf Me.OnEndAnimationCompleted
        '
        For Each piece As Piece In SubmittedPieces
            RemovePieceFromBoard(piece)
        Next
        '
        SubmittedPieces.Clear()
    End Sub
#End Region

    Friend Function IsInputEnabled() As Boolean
        Return _inputEnabled
    End Function

    ''' <summary>
    ''' Controller is created in Grille_Loaded, so this needs Loaded to have fired. Key handling is
    ''' switched on and off together with the flag.
    ''' </summary>
    Friend Sub SetInputEnabled(ByVal p_value As Boolean)
        _inputEnabled = p_value
        If p_value Then
            Controller.SubscribeKeys()
        Else
            Controller.UnsubscribeKeys()
        End If
    End Sub

    ''' <summary>
    ''' Clicks reach the controller only while input is enabled. The clicked element, normally one
    ''' of the cell rectangles, is passed along.
    ''' </summary>
    Private Sub Rect_MouseLeftButtonDown(ByVal p_sender As Object, ByVal p_e As MouseButtonEventArgs)
        If _inputEnabled Then
            Controller.AttachToCell(p_e.OriginalSource)
        End If
    End Sub
End Class
