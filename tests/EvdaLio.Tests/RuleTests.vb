''' <summary>
''' The rules the robot's search rests on: AnagramSolver's fits and Placement's scores.
''' </summary>
Public Class RuleTests

    ''' <summary>An empty 13 × 13 board and no bonuses in force.</summary>
    Friend Shared Sub NewBoard()
        Placement.CellStrings = New String(12, 12) {}
        Placement.CellChars = New Char(12, 12) {}
        Placement.CellBonuses = New Byte(12, 12) {}
        Placement.BlankValue = 0
        Placement.AllowPluralS = False
        Placement.BingoBonus = 0
        Placement.ExtraBonus = 0
    End Sub

    <Theory>
    <InlineData("ab", "abc", True)>
    <InlineData("ba", "ab", True)>
    <InlineData("aa", "a", False)>
    <InlineData("abd", "abc", False)>
    Public Sub ContainsLettersUsesEachLetterOnce(ByVal word As String, ByVal letters As String, ByVal expected As Boolean)
        Assert.Equal(expected, AnagramSolver.ContainsLetters(word, letters))
    End Sub

    ''' <summary>
    ''' A fit keeps the cells before and after the word empty, uses a board letter as it is, takes
    ''' each rack tile once, and places at least two tiles.
    ''' </summary>
    <Theory>
    <InlineData("   a         ", "cat", "ct", "  cat        ")>
    <InlineData("   a         ", "at", "t", "")>
    <InlineData("             ", "tot", "ot", "")>
    <InlineData("ab    xy     ", "to", "ot", "   to        |         to  |          to |           to")>
    Public Sub FindWordPlacementsKeepsTheRowsRules(ByVal row As String, ByVal word As String, ByVal rack As String, ByVal expected As String)
        AnagramSolver.BaseLetters = rack
        Assert.Equal(expected, String.Join("|", AnagramSolver.FindWordPlacements(row.Substring(0, 13), word)))
    End Sub

    ''' <summary>
    ''' Rack letters go only to empty cells: a cell already played keeps its tile in the rack.
    ''' </summary>
    <Fact>
    Public Sub RackLettersLeftAndTilesUsed()
        NewBoard()
        Placement.CellStrings(4, 3) = "1"
        Placement.RackText = "chatxyz"
        Dim p As New Placement("chat", 4, 2, True)
        p.LettreDuRackDuMot()
        Assert.Equal("hxyz", p.RemainingRack)
        Assert.Equal(3, p.TilesUsed)
    End Sub

    ''' <summary>
    ''' One point per new tile, and twice each crossing tile of another player (the player's own,
    ''' BlankValue, count nothing), across or on the word's line; vertical words read the board
    ''' across.
    ''' </summary>
    <Theory>
    <InlineData(True, 5, 4)>
    <InlineData(False, 5, 4)>
    Public Sub BaseScoreCountsCrossingTiles(ByVal horizontal As Boolean, ByVal score As Integer, ByVal subtotal As Integer)
        NewBoard()
        Placement.BlankValue = 2
        ' The word "cat" on line 5 from 2; at its middle letter a tile of player 1 before the line
        ' and one of player 2 after it.
        Dim at = Sub(l As Integer, p As Integer, v As String)
                     If horizontal Then Placement.CellStrings(l, p) = v Else Placement.CellStrings(p, l) = v
                 End Sub
        at(4, 3, "1")
        at(6, 3, "2")
        Dim move As New Placement("cat", If(horizontal, 5, 2), If(horizontal, 2, 5), horizontal)
        move.ComputeBaseScore()
        Assert.Equal(score, move.Score)
        Assert.Equal(subtotal, move.Subtotal)
        Assert.Equal(1, move.OpenEnds)
    End Sub

    ''' <summary>
    ''' With the plural rule, a new "s" ending a crossing word of two tiles makes the move worth 0.
    ''' </summary>
    <Fact>
    Public Sub PluralSZeroesTheMove()
        NewBoard()
        Placement.AllowPluralS = True
        Placement.CellStrings(3, 4) = "1"
        Placement.CellStrings(4, 4) = "1"
        Dim move As New Placement("as", 5, 3, True)
        move.ComputeBaseScore()
        Assert.Equal(0, move.Score)
    End Sub

    ''' <summary>
    ''' The edge bonus: a word on line 0, 6 or 12 that touches column 0 or 12, or crosses column 6
    ''' off the centre line.
    ''' </summary>
    <Theory>
    <InlineData(6, 0, True)>
    <InlineData(12, 9, True)>
    <InlineData(0, 5, True)>
    <InlineData(6, 5, False)>
    <InlineData(3, 0, False)>
    Public Sub TryClaimBingoOnEdgeLines(ByVal line As Integer, ByVal start As Integer, ByVal claimed As Boolean)
        NewBoard()
        Placement.BingoBonus = 50
        Dim move As New Placement("chat", line, start, True)
        Assert.Equal(claimed, move.TryClaimBingo())
        Assert.Equal(If(claimed, 50, 0), move.Score)
    End Sub

    ''' <summary>
    ''' The hook index files each letter of the words of 3 to 7 letters by its place from the start
    ''' and from the end. A word at column 0 on a bonus line scores the bonus (plus 1) when a crossing
    ''' word through its first letter can be made from the rack and at most TilesUsed drawn tiles,
    ''' and nothing when it needs more.
    ''' </summary>
    <Theory>
    <InlineData("zin", 6)>
    <InlineData("z", 6)>
    <InlineData("", 0)>
    Public Sub HookIndexAndHookBonus(ByVal rackLeft As String, ByVal bonus As Double)
        NewBoard()
        Lobby.Words = New List(Of String) From {"ab", "chat", "zinc"}
        Placement.BuildHookIndex()
        Assert.False(Placement.LeftHooks.ContainsKey("a0"))
        Assert.Equal({"4:1"}, Placement.LeftHooks("h1").Select(Function(t) t.Item1 & ":" & t.Item2))
        Assert.Equal({"4:1"}, Placement.RightHooks("h2").Select(Function(t) t.Item1 & ":" & t.Item2))
        Placement.CellBonuses(3, 0) = 5
        Dim move As New Placement("cat", 3, 0, True) With {.RemainingRack = rackLeft, .TilesUsed = 2}
        Assert.Equal(bonus, move.ComputeHookBonus())
        Assert.Equal(bonus <> 0, move.HasBonus)
    End Sub

    ''' <summary>
    ''' The chance that the draws hold no copy of a letter: 9 copies among 100 tiles, 2 draws.
    ''' </summary>
    <Fact>
    Public Sub ProbabilityOfNoCopyInTheDraws()
        Placement.TileCount = 100
        Placement.LetterValues = New Dictionary(Of String, Byte) From {{"E", 9}}
        Dim move As New Placement("e", 6, 6, True)
        Assert.Equal(91 / 100 * 90 / 99, move.ComputeProbability("e", 2), 10)
        Assert.Equal(1.0, move.ComputeProbability("e", 0))
    End Sub

End Class
