Imports System.ComponentModel

''' <summary>
''' Classe principale du jeu,
''' contient le plateau.
''' </summary>
Public NotInheritable Class WordGrid

#Region "Champs"

    ''' <summary>
    ''' Bounds 0 to 12 give a 13×13 board; Letters, Words and Lengths share the same cell indexes.
    ''' </summary>
    Public Letters(12, 12) As Char
    Public Words(12, 12) As String
    Public Lengths(12, 12) As Byte
    Public Difficulty As Byte
    Private y As Integer
    Private laneCount As Integer
    Private colCount As Integer
    Private scale As Integer
    Private credit As Integer
    Private truc As Double
    Private posx As Double
    Private posy As Double
    ''' <summary>
    ''' Shared by every WordGrid instance.
    ''' </summary>
    Public Shared _nextId As Integer
    Private nbcols As Integer
    ''' <summary>
    ''' Eight slots, indexes 0 to 7.
    ''' </summary>
    Private lanenb As Double() = New Double(7) {}
    Public IsEmpty As Boolean
    Public IsRunning As Boolean
    Public Origin As Placement
    Public Items As List(Of Placement)
    Public History As LinkedList(Of String) = New LinkedList(Of String)()
    Public Status As String = String.Empty
    Private snapshot As BoardSnapshot
    Private ni As Integer
    ''' <summary>
    ''' Shared, and no list is created here, so it is Nothing until assigned.
    ''' </summary>
    Public Shared Messages As List(Of String)
    Private wordCounts As Dictionary(Of String, Byte) = New Dictionary(Of String, Byte)()
    Public Width As Integer
    Public Height As Integer
    Public Score As Integer
    Public Cancelled As Boolean
    Public Progress As Integer
    Public Worker As BackgroundWorker
    Private listletters() As Char
    Private decode As ColumnLabeler
    Private returnPosition As RowLabeler
    Private insertletters As CellWriter

#End Region

#Region "Constructeurs"

    ''' <summary>
    ''' EvdaLio.Lobby.ActiveTable must be set before a WordGrid is built, since both fields are
    ''' read from it.
    ''' </summary>
    Public Sub New()
        Worker = EvdaLio.Lobby.ActiveTable.Calculator
        Me.IsEmpty = EvdaLio.Lobby.ActiveTable.Vidage
    End Sub

#End Region

#Region "Recherche"

    ''' <summary>
    ''' Starts a search afresh: no candidate and no best move yet, and the board of the active table
    ''' read again, its letters in lower case (a space for an empty cell) in Letters and the owner of
    ''' each tile in Words.
    ''' </summary>
    Public Sub ResetSearch()
        Origin = Nothing
        Items = New List(Of Placement)
        Cancelled = False
        IsRunning = True
        With EvdaLio.Lobby.ActiveTable.PlayGrid
            For r As Integer = 0 To 12
                For c As Integer = 0 To 12
                    Letters(r, c) = If(.Cells(r, c) Is Nothing, " "c, Char.ToLower(.Cells(r, c)(0)))
                    Words(r, c) = .CellTurns(r, c)
                Next
            Next
        End With
    End Sub

    ''' <summary>
    ''' Hands the rack of the player whose turn it is to the search: its letters in lower case, sorted
    ''' for AnagramSolver, the tiles left in the bag for the probabilities, the player whose own tiles
    ''' score nothing, and the table's rule on plural S.
    ''' </summary>
    Public Sub LoadRack()
        With EvdaLio.Lobby.ActiveTable
            Dim rack As String = String.Concat(.Rack.Slots.Where(Function(s) s IsNot Nothing)).ToLower()
            AnagramSolver.BaseLetters = String.Concat(rack.OrderBy(Function(ch) ch))
            Placement.RackText = rack
            Placement.LetterValues = .Rack.RemainingCounts
            Placement.BlankValue = ._currentPlayer
            Placement.AllowPluralS = .AvecS
        End With
    End Sub

    ''' <summary>
    ''' The robot's search. Each word of the list is tried on every row and column where
    ''' AnagramSolver fits it with at least two tiles of the rack. A fit must keep the board's rules
    ''' (the first play covers the centre, later ones touch a tile, every crossing word is in the
    ''' bank). Placement scores it: the new tiles and the tiles taken from others, the edge square,
    ''' less the best the next player could make of it. Every fit goes to Items, highest score first,
    ''' and the best rated becomes Origin, the move the robot plays.
    ''' </summary>
    Public Sub RunSearch()
        ' Placement reads the board with its own mark in the empty cells.
        Dim blank As Char = CChar(EncryptedResources.LoadString(-2087659927))
        For r As Integer = 0 To 12
            For c As Integer = 0 To 12
                Placement.CellChars(r, c) = If(Letters(r, c) = " "c, blank, Letters(r, c))
                Placement.CellStrings(r, c) = Words(r, c)
            Next
        Next
        Dim best As Double = Double.MinValue
        For Each horizontal As Boolean In {True, False}
            For line As Integer = 0 To 12
                Dim row As New Text.StringBuilder(13)
                For pos As Integer = 0 To 12
                    row.Append(If(horizontal, Letters(line, pos), Letters(pos, line)))
                Next
                ' Letters already on the line may stand in for tiles the rack lacks.
                Dim onLine As Integer = row.ToString().Count(Function(ch) ch <> " "c)
                For Each word As String In EvdaLio.Lobby.Words
                    If Not AnagramSolver.CanFormWithBlanks(word, onLine) Then Continue For
                    For Each fit As String In AnagramSolver.FindWordPlacements(row.ToString(), word)
                        Dim start As Integer = fit.Length - fit.TrimStart().Length
                        If Not IsPlayable(word, line, start, horizontal) Then Continue For
                        Dim p As New Placement(word, If(horizontal, line, start), If(horizontal, start, line), horizontal)
                        p.LettreDuRackDuMot()
                        p.ComputeBaseScore()
                        If p.Score = 0 Then Continue For
                        p.TryClaimBingo()
                        p.Weight = p.Score - Math.Max(p.ComputeMainScore(), p.ComputeExtensionScore())
                        Items.Add(p)
                        If p.Weight > best Then
                            best = p.Weight
                            Origin = p
                        End If
                    Next
                Next
            Next
        Next
        Items.Sort()
    End Sub

    ''' <summary>
    ''' Whether word, laid on line from start, keeps the board's rules. line is a row when horizontal
    ''' is True, else a column, and start a position along it.
    ''' </summary>
    Private Function IsPlayable(ByVal word As String, ByVal line As Integer, ByVal start As Integer, ByVal horizontal As Boolean) As Boolean
        Dim at As Func(Of Integer, Integer, Char) =
            Function(l, p) If(l < 0 OrElse l > 12, " "c, If(horizontal, Letters(l, p), Letters(p, l)))
        Dim touches As Boolean = False
        For pos As Integer = start To start + word.Length - 1
            If at(line, pos) <> " "c Then
                touches = True
                Continue For
            End If
            ' A new tile: the run it makes across the line, if any, must be a word.
            Dim first As Integer = line
            Do While at(first - 1, pos) <> " "c
                first -= 1
            Loop
            Dim last As Integer = line
            Do While at(last + 1, pos) <> " "c
                last += 1
            Loop
            If last > first Then
                touches = True
                Dim cross As New Text.StringBuilder
                For l As Integer = first To last
                    cross.Append(If(l = line, word(pos - start), at(l, pos)))
                Next
                If Not EvdaLio.Lobby.Bank.Contains(cross.ToString()) Then Return False
            End If
        Next
        ' With the centre empty this is the first play, which must cover it.
        If Words(6, 6) Is Nothing Then Return line = 6 AndAlso start <= 6 AndAlso start + word.Length > 6
        Return touches
    End Function

#End Region

#Region "Classes annexes"

    Private NotInheritable Class WordEntry
        Implements IComparable

        Public Index As Integer
        Public Text As String
        Public Parts As String()
        Public Row As Integer
        Public Column As Integer

        ''' <summary>
        ''' Entries sort by their text.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Return String.CompareOrdinal(Text, CType(obj, WordEntry).Text)
        End Function

    End Class

#End Region

#Region "Delegués"

    ''' <summary>
    ''' These callbacks address a cell by lane and column; CellWriter takes the letter as a Byte
    ''' code, not a Char.
    ''' </summary>
    Private Delegate Function RowLabeler(ByVal lane As Integer, ByVal col As Integer) As String
    Private Delegate Function ColumnLabeler(ByVal lane As Integer, ByVal col As Integer) As String
    Private Delegate Sub CellWriter(ByVal lane As Integer, ByVal col As Integer, ByVal letter As Byte)

#End Region

End Class
