' Represents one candidate word on a 13 by 13 board and scores it for the rest of the program. The
' constructor binds reader and writer delegates so that every later method works in direction-free
' (Line, position) terms, whatever the word's direction. The shared board arrays, rack text,
' letter counts, word patterns and hook indexes are static and common to all instances.
' BuildHookIndex and BuildCombinationTable must run before the hook and probability methods.
' ComputeAnchorScore(True) and ComputeBestPlacement write the word's letters into the shared
' CellChars while they run and then write the stop string back, so two placements must not be
' evaluated at the same time.
Imports System.Globalization
Imports System.Text

''' <summary>
''' The Compute methods add to or overwrite fields such as Score, OpenEnds, HasBonus and
''' StartWordScore without resetting them first, so repeating a computation on one instance builds
''' on its earlier results.
''' </summary>
Public NotInheritable Class Placement
    Implements IComparable

#Region "Données"

    ''' <summary>
    ''' Row and Column are the zero-based board coordinates of the first letter; ToString shows each
    ''' of them plus one.
    ''' </summary>
    Public Row As Integer
    Public Column As Integer
    ''' <summary>
    ''' Text is indexed by offset from Start: Text(col - Start) is the letter that lands at position
    ''' col on Line.
    ''' </summary>
    Public Text As String
    Public IsHorizontal As Boolean
    ''' <summary>
    ''' Score starts at 0. ComputeBaseScore sets it to the new tiles plus twice OpenEnds, and
    ''' TryClaimBingo adds BingoBonus to it; CompareTo orders placements by it.
    ''' </summary>
    Public Score As Integer
    Public Subtotal As Integer
    Public OpenEnds As Integer
    ''' <summary>
    ''' LettreDuRackDuMot fills RemainingRack and TilesUsed, and the probability and hook methods
    ''' read them. ComputeAnchorScore and ComputeCrossWordScores copy both into the perpendicular
    ''' placements they build.
    ''' </summary>
    Public RemainingRack As String
    Public TilesUsed As Integer
    Public Weight As Double
    Public HasBonus As Boolean
    ''' <summary>
    ''' ComputeCrossScore(False) writes HorizontalMax, LeftPrefixScore and RightPrefixScore for an
    ''' extension before Start. ComputeCrossScore(True) writes VerticalMax, UpperScore and
    ''' LowerScore for an extension after End. MarkEdgeFlags and ComputeFinalScore read all six.
    ''' </summary>
    Public HorizontalMax As Double
    Public LeftPrefixScore As Double
    Public RightPrefixScore As Double
    Public VerticalMax As Double
    Public UpperScore As Double
    Public LowerScore As Double
    ''' <summary>
    ''' ComputeWordBonus sets StartWordScore or EndWordScore only when a two-letter pattern fits in
    ''' the two squares before Start or after End; otherwise they keep their earlier value.
    ''' </summary>
    Public StartWordScore As Double
    Public EndWordScore As Double
    Public CrossWord As String
    Public TouchesEndEdge As Boolean
    Public IsBingo As Boolean
    Public IsBlocked As Boolean
    ''' <summary>
    ''' The constructor sets Line, Start and End. Line is the row of a horizontal word or the column
    ''' of a vertical one; Start and End are the first and last positions along it, both inclusive.
    ''' </summary>
    Public Line As Integer
    Public Start As Integer
    Public [End] As Integer
    Public Length As Integer
    Public IsValidated As Boolean
    ''' <summary>
    ''' The constructor binds these four delegates once. Every method below then reads and writes in
    ''' (Line, position) terms, and the swap of indices for vertical words happens only inside the
    ''' bound helpers.
    ''' </summary>
    Private LetterAt As PrimaryReader
    Private WriteLetter As CellWriter
    Private CellAt As CellReader
    Private BonusAt As BonusReader
    ''' <summary>
    ''' LetterValues is looked up with an uppercase letter. The probability code treats each value
    ''' as the number of tiles bearing that letter in a pool of TileCount tiles.
    ''' </summary>
    Public Shared LetterValues As Dictionary(Of String, Byte)
    Public Shared TileCount As Integer
    Public Shared RackText As String
    Public Shared BlankValue As Integer
    Public Shared AllowCompounds As Boolean
    Public Shared AllowPluralS As Boolean
    Public Shared IsExtendedRules As Boolean
    Public Shared OpeningBonus As Integer
    Public Shared BingoBonus As Integer
    Public Shared Threshold As Integer
    Public Shared ExtraBonus As Integer
    Public Shared Handicap As Integer
    ''' <summary>
    ''' ComputeWordBonus and IsValidFragment use only the first two characters of each pattern,
    ''' writing them into the two squares before or after the word.
    ''' </summary>
    Public Shared PrefixPatterns As List(Of String)
    Public Shared SuffixPatterns As List(Of String)
    Public Shared ValidPatterns As List(Of String)
    Public Shared Alphabet As Dictionary(Of String, Byte)
    Public Shared DecayExponent As Double
    ''' <summary>
    ''' BuildHookIndex fills both indexes. A key is a letter followed by its index, counted from the
    ''' word's start in LeftHooks and from its end in RightHooks. Each value lists (length, index
    ''' into Lobby.Words) for words of 3 to 7 letters.
    ''' </summary>
    Public Shared LeftHooks As Dictionary(Of String, List(Of Tuple(Of Byte, Integer)))
    Public Shared RightHooks As Dictionary(Of String, List(Of Tuple(Of Byte, Integer)))
    Public Label As String
    ''' <summary>
    ''' LastHookScore stays -1 until CheckHook stores the result of EvaluateHookWords in it.
    ''' </summary>
    Public LastHookScore As Double = -1
    ''' <summary>
    ''' After BuildCombinationTable, ProbMot(j, i) holds the binomial coefficient C(i, j) for j from
    ''' 1 to 7 and i from 1 to TileCount. Row 0 and column 0 stay 0.
    ''' </summary>
    Private Shared ProbMot As Double(,)
    ''' <summary>
    ''' These three fields carry state from the three-argument ComputeProbability into the recursive
    ''' CalculerProbabilité. Each such call resets them before recursing.
    ''' </summary>
    Private _nTuilesPossibles As Integer
    Private _Nc As Integer()
    Private ProbabilitéCumulée As Double
    ''' <summary>
    ''' The three board arrays are 13 by 13, indexed (row, column) from 0 to 12, and every instance
    ''' shares them. A CellStrings entry of Nothing or empty marks a square with no tile yet.
    ''' CellChars holds the letter that LetterAt sees, including letters written there for the time
    ''' of an evaluation.
    ''' </summary>
    Public Shared CellChars As Char(,) = New Char(12, 12) {}
    Public Shared CellStrings As String(,) = New String(12, 12) {}
    Public Shared CellBonuses As Byte(,) = New Byte(12, 12) {}
    Public Shared ProbabilityGrid As Double(,) = New Double(8, 8) {}
    ''' <summary>
    ''' Holds 0! to 7!.
    ''' </summary>
    Private Shared Factorielle As Integer() = New Integer() {1, 1, 2, 6, 24, 120, 720, 5040}
    ''' <summary>
    ''' The three-argument ComputeProbability clears and refills this dictionary on every call, and
    ''' CalculerProbabilité reads it by position, so two probability evaluations must not
    ''' interleave.
    ''' </summary>
    Private Shared LettersSingleton As New Dictionary(Of Char, LetterCount)

#End Region

#Region "Toutes les cases"

    ''' <summary>
    ''' Example: "abc" placed vertically at row 3, column 5 gives Line = 5, Start = 3 and End = 5.
    ''' LetterAt(5, 4) then reads CellChars(4, 5), the square in row 4 under the word's first
    ''' letter.
    ''' </summary>
    Public Sub New(ByVal Mot As String, ByVal iLig As Integer, ByVal iCol As Integer, ByVal VaHorizontalement As Boolean)
        Me.Text = Mot
        Me.Length = Mot.Length
        Me.Row = iLig
        Me.Column = iCol
        Me.IsHorizontal = VaHorizontalement
        If VaHorizontalement Then
            Me.Line = Me.Row
            Me.Start = Me.Column
            Me.LetterAt = AddressOf ReadLetterAlong
            Me.CellAt = AddressOf ReadCellAlong
            Me.WriteLetter = AddressOf WriteLetterAlong
            Me.BonusAt = AddressOf LettresBonusHoriz
        Else
            Me.Line = Me.Column
            Me.Start = Me.Row
            Me.LetterAt = AddressOf ReadLetterAcross
            Me.CellAt = AddressOf ReadCellAcross
            Me.WriteLetter = AddressOf WriteLetterAcross
            Me.BonusAt = AddressOf LettresBonusVert
        End If
        Me.[End] = Me.Start + Me.Length - 1
    End Sub

    ''' <summary>
    ''' Rebuilds both hook indexes from Lobby.Words and records only words of 3 to 7 letters. A word
    ''' with several letters appears under several keys, once per letter position.
    ''' </summary>
    Public Shared Sub BuildHookIndex()
        LeftHooks = New Dictionary(Of String, List(Of Tuple(Of Byte, Integer)))
        RightHooks = New Dictionary(Of String, List(Of Tuple(Of Byte, Integer)))
        With EvdaLio.Lobby.Words
            For Numero As Integer = 0 To .Count - 1
                Dim Mot As String = .ElementAt(Numero)
                Dim MotLength As Integer = Mot.Length
                If MotLength > 2 AndAlso MotLength < 8 Then
                    For iCar As Integer = 0 To MotLength - 1
                        ' Example: the third letter of a five-letter word gets index 2 in
                        ' LeftHooks and index 5 - 1 - 2 = 2 in RightHooks. Since no indexed word
                        ' is longer than 7 letters, every index is a single digit.
                        Dim Pos As String = Mot.Substring(iCar, 1) & iCar
                        If Not LeftHooks.ContainsKey(Pos) Then
                            LeftHooks.Add(Pos, New List(Of Tuple(Of Byte, Integer)))
                        End If
                        LeftHooks(Pos).Add(New Tuple(Of Byte, Integer)(CByte(MotLength), Numero))
                        Pos = Mot.Substring(iCar, 1) & (MotLength - 1 - iCar)
                        If Not RightHooks.ContainsKey(Pos) Then
                            RightHooks.Add(Pos, New List(Of Tuple(Of Byte, Integer)))
                        End If
                        RightHooks(Pos).Add(New Tuple(Of Byte, Integer)(CByte(MotLength), Numero))
                    Next
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns the other placement's Score minus this one's, so a sort puts higher scores first.
    ''' Example: this 10 and other 15 gives 5, so this placement sorts after the other.
    ''' </summary>
    Private Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return CType(obj, Placement).Score - Score
    End Function

    ''' <summary>
    ''' Joins one resource string per set flag into a suffix, then fills a resource format string
    ''' with the uppercase word, the 1-based row and column, a direction text, Score, Weight and the
    ''' suffix. The suffix part is empty when no flag is set.
    ''' </summary>
    Public Overrides Function ToString() As String
        With Me
            Dim sx As String = String.Empty
            If .HasBonus Then sx &= EncryptedResources.LoadString(-2087662311)
            If .IsBingo Then sx &= EncryptedResources.LoadString(-2087661226)
            If .TouchesEndEdge Then sx &= EncryptedResources.LoadString(-2087661234)
            ' The blocked flag is shown only when HasBonus is not set.
            If .IsBlocked AndAlso Not .HasBonus Then sx &= EncryptedResources.LoadString(-2087662303)
            Return String.Format(
                CultureInfo.InvariantCulture,
                EncryptedResources.LoadString(-2087662295),
                .Text.ToUpper,
                .Row + 1,
                .Column + 1,
                If(.IsHorizontal, EncryptedResources.LoadString(-2087662118), EncryptedResources.LoadString(-2087661226)),
                .Score,
                .Weight,
                If(sx <> String.Empty, EncryptedResources.LoadString(-2087662110) & sx, String.Empty))
        End With
    End Function

#End Region

#Region "Lettre du rack dans le mot"

    ''' <summary>
    ''' Works out which rack letters the word uses. For every position whose CellStrings entry is
    ''' Nothing, the first matching letter is removed from a copy of RackText. Example: rack
    ''' "abcdefg" and new squares needing "b" and "e" give RemainingRack "acdfg" and TilesUsed 2. A
    ''' letter with no match in the rack removes nothing and does not count.
    ''' </summary>
    Public Sub LettreDuRackDuMot()
        Dim sb As New StringBuilder(RackText)
        Dim Capacité As Integer = 6
        With Me
            For iCol As Integer = .Start To .Start + .Text.Length - 1
                If CellAt(.Line, iCol) Is Nothing Then
                    ' Capacité drops by one after each removal, so for a 7-letter rack the bound
                    ' always stays on the last character still present. RackText is expected to
                    ' hold at least 7 characters.
                    For iLet As Integer = 0 To Capacité
                        If sb(iLet) = .Text(iCol - .Start) Then
                            sb.Remove(iLet, 1)
                            Capacité -= 1
                            Exit For
                        End If
                    Next
                End If
            Next
            .RemainingRack = sb.ToString
            .TilesUsed = 6 - Capacité
        End With
    End Sub

#End Region

#Region "Parcours de la grille"

    ''' <summary>
    ''' Walks pos back from first toward 0 and stops on the first square holding the stop string
    ''' from LoadString(-2087659927). When none is found, the For loop leaves pos at -1. If first is
    ''' below 0, the loop does not run and pos is also -1. "Along" moves along Line; "Across"
    ''' (below) moves perpendicular to it.
    ''' </summary>
    Private Sub ScanBackAlong(ByRef pos As Integer, ByVal first As Integer, ByVal lineIndex As Integer)
        For pos = first To 0 Step -1
            If LetterAt(lineIndex, pos) = EncryptedResources.LoadString(-2087659927) Then Exit For
        Next
    End Sub

    Private Sub ScanBackAcross(ByRef pos As Integer, ByVal first As Integer, ByVal lineIndex As Integer)
        For pos = first To 0 Step -1
            If LetterAt(pos, lineIndex) = EncryptedResources.LoadString(-2087659927) Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Appends positions pos to last inclusive and appends nothing when pos &gt; last. Callers that
    ''' pass an expression such as iScan + 1 get a temporary copy, so their variables are unchanged.
    ''' </summary>
    Private Sub AppendAlong(ByVal sb As StringBuilder, ByRef pos As Integer, ByVal last As Integer, ByVal lineIndex As Integer)
        For pos = pos To last
            sb.Append(LetterAt(lineIndex, pos))
        Next
    End Sub

    Private Sub AppendAcross(ByVal sb As StringBuilder, ByRef pos As Integer, ByVal last As Integer, ByVal lineIndex As Integer)
        For pos = pos To last
            sb.Append(LetterAt(pos, lineIndex))
        Next
    End Sub

    ''' <summary>
    ''' Stops before the first stop string. A caller passing a variable gets pos set to that stop
    ''' square, or last + 1 if the run reaches last; ComputeCrossScore relies on this to detect the
    ''' board edge.
    ''' </summary>
    Private Sub AppendAlongUntilBlank(ByVal sb As StringBuilder, ByRef pos As Integer, ByVal last As Integer, ByVal lineIndex As Integer)
        For pos = pos To last
            If LetterAt(lineIndex, pos) = EncryptedResources.LoadString(-2087659927) Then Exit For
            sb.Append(LetterAt(lineIndex, pos))
        Next
    End Sub

    Private Sub AppendAcrossUntilBlank(ByVal sb As StringBuilder, ByRef pos As Integer, ByVal last As Integer, ByVal lineIndex As Integer)
        For pos = pos To last
            If LetterAt(pos, lineIndex) = EncryptedResources.LoadString(-2087659927) Then Exit For
            sb.Append(LetterAt(pos, lineIndex))
        Next
    End Sub

    ''' <summary>
    ''' CellAt reads CellStrings, the per-square tile text; LetterAt reads CellChars. The Across
    ''' variants swap the two indices.
    ''' </summary>
    Private Function ReadCellAlong(ByVal lineIndex As Integer, ByVal pos As Integer) As String
        Return CellStrings(lineIndex, pos)
    End Function

    Private Function ReadCellAcross(ByVal lineIndex As Integer, ByVal pos As Integer) As String
        Return CellStrings(pos, lineIndex)
    End Function

    Private Function ReadLetterAlong(ByVal lineIndex As Integer, ByVal pos As Integer) As String
        Return CStr(CellChars(lineIndex, pos))
    End Function

    Private Function ReadLetterAcross(ByVal lineIndex As Integer, ByVal pos As Integer) As String
        Return CStr(CellChars(pos, lineIndex))
    End Function

    ''' <summary>
    ''' CChar keeps only the first character of value.
    ''' </summary>
    Private Sub WriteLetterAlong(ByVal lineIndex As Integer, ByVal pos As Integer, ByVal value As String)
        CellChars(lineIndex, pos) = CChar(value)
    End Sub

    Private Sub WriteLetterAcross(ByVal lineIndex As Integer, ByVal pos As Integer, ByVal value As String)
        CellChars(pos, lineIndex) = CChar(value)
    End Sub

    ''' <summary>
    ''' Reads CellBonuses with the same index swap as the letter readers, so BonusAt(Line, pos)
    ''' follows the word's direction.
    ''' </summary>
    Private Function LettresBonusHoriz(ByVal iLig As Integer, ByVal iCol As Integer) As Byte
        Return CellBonuses(iLig, iCol)
    End Function

    Private Function LettresBonusVert(ByVal iLig As Integer, ByVal iCol As Integer) As Byte
        Return CellBonuses(iCol, iLig)
    End Function

#End Region

#Region "Score de base"

    ''' <summary>
    ''' For each position, a new tile (empty cell) adds 1 to Score. OpenEnds gains one for each
    ''' non-empty perpendicular neighbour in the contiguous run above and below whose text differs
    ''' from BlankValue, and one for each existing tile on the word itself with such text. Score
    ''' ends as new tiles plus twice OpenEnds. Example: 3 new tiles, one existing counted tile and
    ''' one new tile under a 2-tile run gives OpenEnds 3, Subtotal 6 and Score 9.
    ''' </summary>
    Public Sub ComputeBaseScore()
        For i As Integer = 0 To Length - 1
            Dim col As Integer = i + Start
            Dim cell As String = CellAt(Line, col)
            ' In Visual Basic a String compared with = Nothing is also true for "", so empty text
            ' and Nothing both count as a free square here and throughout.
            If cell = Nothing Then
                If Text(i) = "s"c AndAlso AllowPluralS AndAlso Line > 1 AndAlso CellAt(Line - 1, col) <> Nothing AndAlso CellAt(Line - 2, col) <> Nothing Then
                    If Line = 12 OrElse CellAt(Line + 1, col) = Nothing Then
                        Score = 0
                        Return
                    End If
                End If
                Score += 1
                ' String.Empty comparison stops at the first square with no tile, including
                ' Nothing, so only the contiguous perpendicular run is counted.
                For r As Integer = Line - 1 To 0 Step -1
                    Dim above As String = CellAt(r, col)
                    If above = String.Empty Then Exit For
                    If above <> CStr(BlankValue) Then OpenEnds += 1
                Next
                For r As Integer = Line + 1 To 12
                    Dim below As String = CellAt(r, col)
                    If below = String.Empty Then Exit For
                    If below <> CStr(BlankValue) Then OpenEnds += 1
                Next
            ElseIf cell <> CStr(BlankValue) Then
                OpenEnds += 1
            End If
        Next
        ' OpenEnds is added twice: Subtotal holds it once and Score holds it twice.
        Subtotal = Score + OpenEnds
        Score = Subtotal + OpenEnds
    End Sub

#End Region

#Region "Probabilités"

    ''' <summary>
    ''' Sets TileCount to the sum of the consonant and vowel group sizes and fills ProbMot with C(i,
    ''' j) = i(i-1)...(i-j+1) / j!. Example with i = 5: C(5,1) = 5, C(5,2) = 20/2 = 10, C(5,3) =
    ''' 60/6 = 10. It must run before either ComputeProbability overload.
    ''' </summary>
    Public Shared Sub BuildCombinationTable()
        TileCount = EvdaLio.Chevalet.ConsonantGroupSizes.Sum() + EvdaLio.Chevalet.VowelGroupSizes.Sum()
        ProbMot = New Double(7, TileCount) {}
        For i As Integer = TileCount To 1 Step -1
            ProbMot(1, i) = i
            Dim Produit As Double = i
            ' Once j exceeds i, the factor i - j + 1 is 0 and the product stays 0, so C(i, j) = 0
            ' for every j > i without a special case.
            For j As Integer = 2 To 7
                Produit *= i - j + 1
                ProbMot(j, i) = Produit / Factorielle(j)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Gives the chance that NbCasesRestantes draws without replacement from TileCount tiles miss
    ''' every tile of the letter. Example: TileCount 100, 9 such tiles and 2 draws give 91/100 ×
    ''' 90/99 ≈ 0.827. With 0 draws it returns 1.
    ''' </summary>
    Public Function ComputeProbability(ByVal Lettre As String, ByVal NbCasesRestantes As Integer) As Double
        Dim Probabilité_ As Double = 1
        Dim nTerme As Integer = TileCount - LetterValues(Lettre.ToUpper)
        For iTerme As Integer = 0 To NbCasesRestantes - 1
            Probabilité_ *= (nTerme - iTerme) / (TileCount - iTerme)
        Next
        Return Probabilité_
    End Function

    ''' <summary>
    ''' Gives the chance that NbCasesRestantes draws from a pool of nCasesVide tiles contain at
    ''' least as many of each letter as Lettre holds. It counts the favourable combinations
    ''' recursively and divides by C(TileCount, NbCasesRestantes). Callers pass TileCount as
    ''' nCasesVide.
    ''' </summary>
    Private Function ComputeProbability(ByVal Lettre As String, ByVal NbCasesRestantes As Integer, ByVal nCasesVide As Integer) As Double
        Dim Letters As Dictionary(Of Char, LetterCount) = LettersSingleton
        Letters.Clear()
        ' Compter le nombre d'occurrences de chaque tuile parmi les tuiles restantes.
        For Each x As Char In Lettre.ToUpper.ToCharArray
            Dim LettreActuelle As LetterCount
            If Letters.ContainsKey(x) Then
                LettreActuelle = Letters(x)
                LettreActuelle.Occurrences += 1
            Else
                LettreActuelle = New LetterCount
                LettreActuelle.LetterValue = LetterValues(CStr(x))
                LettreActuelle.Occurrences = 1
                Letters.Add(x, LettreActuelle)
            End If
        Next
        _nTuilesPossibles = Letters.Count
        ReDim _Nc(_nTuilesPossibles - 1)
        ' Calculer la somme cumulée du nombre d'occurrences dans leur ordre inverse.
        For index As Integer = _nTuilesPossibles - 2 To 0 Step -1
            _Nc(index) = _Nc(index + 1) + Letters.ElementAt(index + 1).Value.Occurrences
        Next
        ' Préparer la procédure avant l'appel récursif.
        ProbabilitéCumulée = 0
        CalculerProbabilité(NbCasesRestantes, nCasesVide, 1, 0)
        ' The sum counts favourable draw sets; dividing by C(TileCount, n), the number of all sets
        ' of n draws, turns it into a probability.
        Return ProbabilitéCumulée / ProbMot(NbCasesRestantes, TileCount)
    End Function

    ' Calcule la somme des combinaisons possibles de mots sur les cases vides.
    Private Sub CalculerProbabilité(ByVal Nombre_Cases_Vides As Integer, ByVal Nombre_Cases_Restantes As Integer, ByVal Probabilité As Double,
                                    ByVal Décalage As Integer)
        ' Décalage selects the next letter in LettersSingleton. For each letter, the loop tries
        ' every count from its required occurrences up to what the empty squares and that letter's
        ' tile count allow. It multiplies in C(tiles of that letter, count) and removes that
        ' letter's tiles from the pool.
        If Décalage = _nTuilesPossibles Then
            ' Ajouter la probabilité actuelle a la probabilité cumulée.
            If Nombre_Cases_Vides > 0 Then
                Probabilité *= ProbMot(Nombre_Cases_Vides, Nombre_Cases_Restantes)
            End If
            ProbabilitéCumulée += Probabilité
        Else
            Dim Tuile As KeyValuePair(Of Char, LetterCount) = LettersSingleton.ElementAt(Décalage)

            Dim LettreCourante As LetterCount = Tuile.Value
            ' Squares still needed by later letters (_Nc) are held back, and the count is capped
            ' by this letter's tile count. Example: 4 empty squares, _Nc 2 and 3 tiles of the
            ' letter give À_Placer 2.
            Dim À_Placer As Integer = Nombre_Cases_Vides - _Nc(Décalage)
            If À_Placer > LettreCourante.LetterValue Then
                À_Placer = LettreCourante.LetterValue
            End If
            If À_Placer = 0 Then
                ProbabilitéCumulée += Probabilité * ProbMot(LettreCourante.Occurrences, LettreCourante.LetterValue)
            Else
                ' Faire une recursion afin de calculer la probabilité avec toute les
                ' combinaison possible de la tuile courante.
                For iTuile As Integer = LettreCourante.Occurrences To À_Placer
                    CalculerProbabilité(Nombre_Cases_Vides - iTuile, Nombre_Cases_Restantes - LettreCourante.LetterValue,
                                        Probabilité * ProbMot(iTuile, LettreCourante.LetterValue), Décalage + 1)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each candidate letter placed at letterPos in the perpendicular word, tries every letter
    ''' code in the hook square at hookPos. The letter counts only if the perpendicular word is in
    ''' Bank and, when lineWord has letters besides its gap, lineWord with the same hook letter at
    ''' linePos is in Bank as well. Returns the best letter value, or 0 when no letter fits.
    ''' </summary>
    Private Function EvaluateCrossLetters(ByRef letters As List(Of String), ByVal crossWord As StringBuilder, ByVal letterPos As Integer, ByVal hookPos As Integer, ByVal lineWord As StringBuilder, ByVal linePos As Integer) As Double
        Dim best As Double = 0
        For Each letter As String In letters
            crossWord(letterPos) = CChar(letter)
            Dim found As Boolean = False
            For Each pair As KeyValuePair(Of String, Byte) In EvdaLio.Chevalet.LetterCodes
                crossWord(hookPos) = CChar(pair.Key.ToLower)
                If EvdaLio.Lobby.Bank.Contains(crossWord.ToString) Then
                    ' lineWord always holds at least the gap character, so a length of 1 means no
                    ' letter lies beside the hook square along its line.
                    If lineWord.Length > 1 Then
                        lineWord(linePos) = crossWord(hookPos)
                        If Not EvdaLio.Lobby.Bank.Contains(lineWord.ToString) Then Continue For
                        found = True
                        Exit For
                    End If
                    found = True
                    Exit For
                End If
            Next
            If found Then
                ' The value is 1 minus (chance of missing the letter in TilesUsed draws) times
                ' (chance of missing it in 7 draws) raised to DecayExponent. Example: 0.8 and 0.5
                ' with exponent 1 give 1 - 0.4 = 0.6.
                best = Math.Max(best, 1 - ComputeProbability(letter, TilesUsed) * Math.Pow(ComputeProbability(letter, 7), DecayExponent))
            End If
        Next
        Return best
    End Function

    ''' <summary>
    ''' If one character of the pair is still in RemainingRack, p comes from the two-argument
    ''' overload for the other character over TilesUsed draws. Otherwise, if at least 2 tiles were
    ''' used, p comes from the pair overload. Otherwise p stays 1. The result is 1 - p × (pair
    ''' probability over 7 draws)^DecayExponent.
    ''' </summary>
    Private Function ComputePairProbability(ByVal pair As String) As Double
        Dim probability As Double = 1
        With Me
            If .RemainingRack.Contains(CStr(pair(0))) Then
                probability = ComputeProbability(CStr(pair(1)), .TilesUsed)
            ElseIf .RemainingRack.Contains(CStr(pair(1))) Then
                probability = ComputeProbability(CStr(pair(0)), .TilesUsed)
            ElseIf .TilesUsed >= 2 Then
                probability = ComputeProbability(pair, .TilesUsed, TileCount)
            End If
            Return 1 - probability * Math.Pow(ComputeProbability(pair, 7, TileCount), DecayExponent)
        End With
    End Function

#End Region

#Region "Perpendiculaire"

    ''' <summary>
    ''' Writes each lowercase letter code into sb(pos) and keeps those that make sb a word in Bank.
    ''' The letter code equal to LoadString(-2087661276) is skipped at or past the last position
    ''' unless AllowCompounds is set. sb is left holding the last letter tried.
    ''' </summary>
    Public Function CollectValidLetters(ByVal sb As StringBuilder, ByVal pos As Integer) As List(Of String)
        Dim letters As New List(Of String)
        For Each pair As KeyValuePair(Of String, Byte) In EvdaLio.Chevalet.LetterCodes
            If pair.Key = EncryptedResources.LoadString(-2087661276) Then
                If Not AllowCompounds AndAlso pos >= sb.Length - 1 Then Continue For
            End If
            sb(pos) = CChar(pair.Key.ToLower)
            If EvdaLio.Lobby.Bank.Contains(sb.ToString) Then
                letters.Add(pair.Key.ToLower)
            End If
        Next
        Return letters
    End Function

    Public Function ComputeCrossScore(ByVal VaHorizontalement As Boolean) As Double
        Dim iScan As Integer
        Dim PtsAvant As Double, PtsAprès As Double
        Dim Valeur As Double = 0
        With Me
            Dim sb As New StringBuilder
            Dim nCases_Bord As Integer
            Dim iCol As Integer
            ' sb becomes the word, the stop string in the gap and any letters beyond it up to the
            ' next stop. nCases_Bord, the gap index, equals the word length. Example: "cat" at
            ' Start 2 has its gap at position 5.
            If VaHorizontalement Then
                nCases_Bord = .Text.Length
                iCol = Start + nCases_Bord
                If iCol = 13 Then Return Valeur
                sb.Append(.Text & EncryptedResources.LoadString(-2087659927))
                AppendAlongUntilBlank(sb, iCol + 1, 12, Line)
            Else
                ' sb becomes the contiguous letters before the gap, the stop string and the word.
                ' The gap index is the number of letters before it.
                If Start = 0 Then Return Valeur
                iCol = Start - 1
                ScanBackAlong(iScan, iCol - 1, Line)
                AppendAlong(sb, iScan + 1, iCol - 1, Line)
                nCases_Bord = sb.Length
                sb.Append(EncryptedResources.LoadString(-2087659927) & .Text)
            End If

            Dim ListeMots As List(Of String) = CollectValidLetters(sb, nCases_Bord)

            If ListeMots.Count <> 0 Then
                Dim SbGauche As New StringBuilder
                Dim SbDroite As New StringBuilder
                ScanBackAcross(iScan, Line - 1, iCol)
                Dim iCaseBord As Integer
                Dim PtsMotGauche As Integer
                Dim PtsMotDroite As Integer
                Dim FinSbDroite As Integer
                ' SbGauche holds the column with spaces at the hook square (index PtsMotGauche)
                ' and at the gap on Line (index PtsMotDroite). SbDroite holds the hook square's
                ' own line with a space at the gap column (index FinSbDroite). The variable names
                ' do not match these roles, so use the indices as described here.
                If iScan > -1 Then
                    iCaseBord = iScan
                    ScanBackAcross(iScan, iScan - 1, iCol)
                    AppendAcross(SbGauche, iScan + 1, iCaseBord - 1, iCol)
                    PtsMotGauche = SbGauche.Length
                    SbGauche.Append(" "c)
                    AppendAcross(SbGauche, iCaseBord + 1, Line - 1, iCol)
                    PtsMotDroite = SbGauche.Length
                    SbGauche.Append(" "c)
                    AppendAcrossUntilBlank(SbGauche, Line + 1, 12, iCol)
                    ScanBackAlong(iScan, iCol - 1, iCaseBord)
                    AppendAlong(SbDroite, iScan + 1, iCol - 1, iCaseBord)
                    FinSbDroite = SbDroite.Length
                    SbDroite.Append(" "c)
                    AppendAlongUntilBlank(SbDroite, iCol + 1, 12, iCaseBord)
                    PtsAvant = EvaluateCrossLetters(ListeMots, SbGauche, PtsMotDroite, PtsMotGauche, SbDroite, FinSbDroite)
                End If
                If Line < 12 Then
                    SbGauche.Clear()
                    ScanBackAcross(iScan, Line - 1, iCol)
                    AppendAcross(SbGauche, iScan + 1, Line - 1, iCol)
                    PtsMotDroite = SbGauche.Length
                    SbGauche.Append(" "c)
                    iScan = Line + 1
                    AppendAcrossUntilBlank(SbGauche, iScan, 12, iCol)
                    ' iScan reaches 13 only when the column has no stop square after Line, and the
                    ' method then returns 0 without using any PtsAvant found above.
                    If iScan = 13 Then Return Valeur
                    Dim posCaseADroite As Integer = iScan
                    PtsMotGauche = SbGauche.Length
                    SbGauche.Append(" "c)
                    AppendAcrossUntilBlank(SbGauche, iScan + 1, 12, iCol)
                    SbDroite.Clear()
                    ScanBackAlong(iScan, iCol - 1, posCaseADroite)
                    AppendAlong(SbDroite, iScan + 1, iCol - 1, posCaseADroite)
                    FinSbDroite = SbDroite.Length
                    SbDroite.Append(" "c)
                    AppendAlongUntilBlank(SbDroite, iCol + 1, 12, posCaseADroite)
                    PtsAprès = EvaluateCrossLetters(ListeMots, SbGauche, PtsMotDroite, PtsMotGauche, SbDroite, FinSbDroite)
                End If
                ' The better side is stored: the end-side fields when VaHorizontalement is True,
                ' the start-side fields otherwise.
                Dim PtsMotFinal As Double = Math.Max(PtsAvant, PtsAprès)
                If VaHorizontalement Then
                    UpperScore = PtsAvant
                    LowerScore = PtsAprès
                    VerticalMax = PtsMotFinal
                Else
                    LeftPrefixScore = PtsAvant
                    RightPrefixScore = PtsAprès
                    HorizontalMax = PtsMotFinal
                End If
                ' The result is scaled by twice the word length. Example: length 5 and best side
                ' 0.4 give 4.0.
                Valeur = (.Length * 2) * PtsMotFinal
            End If
        End With
        Return Valeur
    End Function

    ''' <summary>
    ''' Takes the larger of the start-side and end-side extension scores. On either side, a bonus in
    ''' the gap square adds that bonus plus ExtraBonus and sets HasBonus. This only happens when the
    ''' gap lands on position 0 or 6 (Start 1 or 7) or on 6 or 12 (End 5 or 11). Example: Start 7,
    ''' value 3.2, bonus 4 and ExtraBonus 1 give 8.2.
    ''' </summary>
    Public Function ComputeMainScore() As Double
        Dim xValeur As Double = ComputeCrossScore(False)
        Dim lig As Integer
        If xValeur <> 0 Then
            lig = If(Start = 1, 0, If(Start = 7, 6, -1))
            If lig <> -1 AndAlso BonusAt(Line, lig) <> 0 Then
                xValeur += BonusAt(Line, lig) + ExtraBonus
                HasBonus = True
            End If
        End If

        Dim yValeur As Double = ComputeCrossScore(True)
        If yValeur <> 0 Then
            Dim col As Integer = If([End] = 5, 6, If([End] = 11, 12, -1))
            If col <> -1 AndAlso BonusAt(Line, col) <> 0 Then
                yValeur += BonusAt(Line, col) + ExtraBonus
                HasBonus = True
            End If
        End If

        Return Math.Max(xValeur, yValeur)
    End Function

#End Region

#Region "Mots placés avant et après"

    ''' <summary>
    ''' Checks whether a two-letter pattern fits in the two free squares before Start or after End.
    ''' Each pattern is tested first as part of the word along Line, then for each of the two
    ''' squares the perpendicular word it would form. For every pattern that passes,
    ''' ComputePairProbability is stored in StartWordScore or EndWordScore, and a later passing
    ''' pattern overwrites an earlier one. Returns twice the word length times the larger of the
    ''' two.
    ''' </summary>
    Public Function ComputeWordBonus() As Double
        Dim Mot_Av_Desc As New StringBuilder
        Dim Mot_Ap_Asc As New StringBuilder
        Dim iPremier As Integer
        With Me
            If Start > 1 Then
                Dim iCol As Integer
                ' The loop completes with iCol = Start only when both squares Start-2 and Start-1
                ' hold the stop string.
                For iCol = Start - 2 To Start - 1
                    If LetterAt(Line, iCol) <> EncryptedResources.LoadString(-2087659927) Then
                        Exit For
                    End If
                Next
                If iCol = Start Then
                    ' The square before the pattern must also be free, or the pattern must reach
                    ' the board edge (Start 2), so the extended word does not join another word.
                    If Start = 2 OrElse LetterAt(Line, Start - 3) = EncryptedResources.LoadString(-2087659927) Then
                        Mot_Av_Desc.Clear()
                        Mot_Av_Desc.Append(EncryptedResources.LoadString(-2087661055))
                        Mot_Av_Desc.Append(.Text)
                        For Each Mot As String In PrefixPatterns
                            Mot_Av_Desc(0) = Mot(0)
                            Mot_Av_Desc(1) = Mot(1)
                            If EvdaLio.Lobby.Bank.Contains(Mot_Av_Desc.ToString) Then
                                Dim iCaseGaucheMot As Integer = -1
                                ' iCaseGaucheMot -1 checks the square just before Start with the
                                ' pattern's second character, and -2 checks the square before it
                                ' with the first character.
                                Do
                                    ' Chercher l'index de la case depuis laquelle le mot est formé.
                                    Dim iLig As Integer
                                    For iLig = Line - 1 To 0 Step -1
                                        If LetterAt(iLig, Start + iCaseGaucheMot) = EncryptedResources.LoadString(-2087659927) Then
                                            Exit For
                                        End If
                                    Next
                                    iLig += 1
                                    Mot_Ap_Asc.Clear()
                                    If iLig < Line Then
                                        iPremier = iLig
                                        AppendAcross(Mot_Ap_Asc, iPremier, Line - 1, Start + iCaseGaucheMot)
                                    End If
                                    Mot_Ap_Asc.Append(Mot(If(iCaseGaucheMot = -1, 1, 0)))
                                    Dim iCaseDroiteMot As Integer = Line + 1
                                    AppendAcrossUntilBlank(Mot_Ap_Asc, iCaseDroiteMot, 12, Start + iCaseGaucheMot)
                                    iCaseDroiteMot -= 1
                                    ' iCaseDroiteMot > iLig means the perpendicular run holds more
                                    ' than the pattern letter alone, and only such a run must be a
                                    ' word in Bank.
                                    If iCaseDroiteMot > iLig AndAlso Not EvdaLio.Lobby.Bank.Contains(Mot_Ap_Asc.ToString) Then
                                        Exit Do
                                    End If
                                    iCaseGaucheMot -= 1
                                Loop Until iCaseGaucheMot < -2
                                ' The loop ends at -3 only when both squares passed; an early Exit
                                ' Do leaves it at -1 or -2.
                                If iCaseGaucheMot = -3 Then StartWordScore = ComputePairProbability(Mot)
                            End If
                        Next
                    End If
                End If
            End If
            Dim LargeurMot As Integer = .Text.Length
            ' The two squares after End must be on the board, so End + 1 is at most 11.
            If Start + LargeurMot < 12 Then
                Dim xCase As Integer = Start + LargeurMot
                Dim iCol As Integer
                For iCol = xCase To xCase + 1
                    If LetterAt(Line, iCol) <> EncryptedResources.LoadString(-2087659927) Then
                        Exit For
                    End If
                Next
                ' As before Start: both squares must be free, and xCase + 2 must be free unless
                ' xCase + 1 is the last column (12).
                If iCol = xCase + 2 Then
                    If xCase = 11 OrElse LetterAt(Line, xCase + 2) = EncryptedResources.LoadString(-2087659927) Then
                        Mot_Av_Desc.Clear()
                        Mot_Av_Desc.Append(.Text)
                        Mot_Av_Desc.Append(EncryptedResources.LoadString(-2087661055))
                        For Each Mot As String In SuffixPatterns
                            Mot_Av_Desc(LargeurMot) = Mot(0)
                            Mot_Av_Desc(LargeurMot + 1) = Mot(1)
                            If EvdaLio.Lobby.Bank.Contains(Mot_Av_Desc.ToString) Then
                                Dim iCaseGaucheMot As Integer = 0
                                Do
                                    Dim iLig As Integer
                                    For iLig = Line - 1 To 0 Step -1
                                        If LetterAt(iLig, xCase + iCaseGaucheMot) = EncryptedResources.LoadString(-2087659927) Then
                                            Exit For
                                        End If
                                    Next
                                    iLig += 1
                                    Mot_Ap_Asc.Clear()
                                    If iLig < Line Then
                                        iPremier = iLig
                                        AppendAcross(Mot_Ap_Asc, iPremier, Line - 1, xCase + iCaseGaucheMot)
                                    End If
                                    Mot_Ap_Asc.Append(Mot(iCaseGaucheMot))
                                    Dim iCaseDroiteMot As Integer = Line + 1
                                    AppendAcrossUntilBlank(Mot_Ap_Asc, iCaseDroiteMot, 12, xCase + iCaseGaucheMot)
                                    iCaseDroiteMot -= 1
                                    If iCaseDroiteMot > iLig AndAlso Not EvdaLio.Lobby.Bank.Contains(Mot_Ap_Asc.ToString) Then
                                        Exit Do
                                    End If
                                    iCaseGaucheMot += 1
                                Loop Until iCaseGaucheMot > 1
                                If iCaseGaucheMot = 2 Then EndWordScore = ComputePairProbability(Mot)
                            End If
                        Next
                    End If
                End If
            End If
            Return (.Text.Length * 2) * Math.Max(StartWordScore, EndWordScore)
        End With
    End Function

    Public Function ComputeExtensionScore() As Double
        Dim Valeur As Double = ComputeWordBonus()
        If Valeur <> 0 Then
            Dim Supplément As Double = 0
            If StartWordScore > 0 AndAlso Start = 2 AndAlso Line Mod 6 = 0 AndAlso BonusAt(Line, 0) <> 0 Then
                Supplément = BonusAt(Line, 0) + ExtraBonus
            End If
            If EndWordScore > 0 AndAlso [End] = 10 AndAlso Line Mod 6 = 0 AndAlso BonusAt(Line, 12) <> 0 Then
                Supplément = Math.Max(Supplément, BonusAt(Line, 12) + ExtraBonus)
            End If
            Valeur += Supplément
        End If
        Return Valeur
    End Function

    ''' <summary>
    ''' Puts fragment next to a placeholder (after it when atEnd is False, before it otherwise). It
    ''' overwrites the placeholder's two characters with each pattern and returns True on the first
    ''' lowercase result found in Bank.
    ''' </summary>
    Public Function IsValidFragment(ByVal fragment As String, ByVal atEnd As Boolean) As Boolean
        Dim sb As New StringBuilder
        Dim first As Integer
        Dim patterns As List(Of String)
        If atEnd Then
            sb.Append(fragment)
            sb.Append(EncryptedResources.LoadString(-2087661055))
            first = fragment.Length
            patterns = SuffixPatterns
        Else
            sb.Append(EncryptedResources.LoadString(-2087661055))
            sb.Append(fragment)
            first = 0
            patterns = PrefixPatterns
        End If
        Dim second As Integer = first + 1
        For Each pattern As String In patterns
            sb(first) = pattern(0)
            sb(second) = pattern(1)
            If EvdaLio.Lobby.Bank.Contains(sb.ToString.ToLower) Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region "Mots croisés"

    ''' <summary>
    ''' For each new tile, builds the perpendicular word through it as a new Placement and scores
    ''' that word's extensions and pattern fits, keeping the maximum. With writeWord True, the
    ''' word's letters are first written into CellChars so the perpendicular runs include them. In
    ''' every case, the stop string is written back into each new-tile square at the end.
    ''' </summary>
    Public Function ComputeAnchorScore(ByVal writeWord As Boolean) As Double
        Dim best As Double = 0
        With Me
            If writeWord Then
                For col As Integer = Start To [End]
                    If LetterAt(Line, col) = EncryptedResources.LoadString(-2087659927) Then
                        WriteLetter(Line, col, CStr(.Text(col - Start)))
                    End If
                Next
            End If
            Dim first As Integer
            For col As Integer = Start To [End]
                ' The scan starts on Line itself, so the word's letter must already be in
                ' CellChars for the run to extend past it.
                If CellAt(Line, col) = Nothing Then
                    ScanBackAcross(first, Line, col)
                    first += 1
                    Dim last As Integer
                    For last = Line + 1 To 12
                        If LetterAt(last, col) = EncryptedResources.LoadString(-2087659927) Then Exit For
                    Next
                    ' The stop square after the run minus the first letter gives the run length.
                    ' Only runs of 2 or more letters form a perpendicular word.
                    Dim span As Integer = last - first
                    If span >= 2 Then
                        last -= 1
                        Dim sb As New StringBuilder
                        For r As Integer = first To last
                            sb.Append(LetterAt(r, col))
                        Next
                        Dim cross As Placement
                        If IsHorizontal Then
                            cross = New Placement(sb.ToString, first, col, False)
                        Else
                            cross = New Placement(sb.ToString, col, first, True)
                        End If
                        With cross
                            .RemainingRack = RemainingRack
                            .TilesUsed = TilesUsed
                            best = Math.Max(best, .ComputeCrossScore(False))
                            best = Math.Max(best, .ComputeCrossScore(True))
                            best = Math.Max(best, .ComputeWordBonus())
                        End With
                    End If
                End If
            Next
            For col As Integer = Start To [End]
                If CellAt(Line, col) = Nothing Then
                    WriteLetter(Line, col, EncryptedResources.LoadString(-2087659927))
                End If
            Next
        End With
        Return best
    End Function

    ''' <summary>
    ''' Appends the letters from first onward and leaves last on the final letter, or 12 when the
    ''' run reaches the edge.
    ''' </summary>
    Private Sub ReadWordBelow(ByVal sb As StringBuilder, ByVal first As Integer, ByRef last As Integer, ByVal lineIndex As Integer)
        For last = first To 12
            If LetterAt(last, lineIndex) = EncryptedResources.LoadString(-2087659927) Then Exit For
            sb.Append(LetterAt(last, lineIndex))
        Next
        last -= 1
    End Sub

    ''' <summary>
    ''' Finds the start of the run that ends at last and appends first to last. The square last
    ''' itself is always included.
    ''' </summary>
    Private Sub ReadWordAbove(ByVal sb As StringBuilder, ByRef first As Integer, ByVal last As Integer, ByVal lineIndex As Integer)
        For first = last - 1 To 0 Step -1
            If LetterAt(first, lineIndex) = EncryptedResources.LoadString(-2087659927) Then Exit For
        Next
        first += 1
        For pos As Integer = first To last
            sb.Append(LetterAt(pos, lineIndex))
        Next
    End Sub

    ''' <summary>
    ''' Returns True if some letter of Alphabet written at index 0 makes a word in Bank.
    ''' </summary>
    Private Function HasValidFirstLetter(ByVal sb As StringBuilder) As Boolean
        For Each pair As KeyValuePair(Of String, Byte) In Alphabet
            sb(0) = CChar(pair.Key)
            If EvdaLio.Lobby.Bank.Contains(sb.ToString) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same test at pos. The key equal to LoadString(-2087662100) is tried only at pos 1 when
    ''' AllowPluralS is set.
    ''' </summary>
    Private Function HasValidLetterAt(ByVal sb As StringBuilder, ByVal pos As Integer) As Boolean
        For Each pair As KeyValuePair(Of String, Byte) In Alphabet
            If pair.Key = EncryptedResources.LoadString(-2087662100) Then
                If AllowPluralS AndAlso pos <> 1 Then Continue For
            End If
            sb(pos) = CChar(pair.Key)
            If EvdaLio.Lobby.Bank.Contains(sb.ToString) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Walks bonusLine from col in steps of direction while bonus squares continue, up to limit.
    ''' Where the next line holds a word, some letter on the bonus square must be able to precede
    ''' it; each square of that word that is new or has BlankValue text adds 2 points. A non-zero
    ''' total updates best to points plus the stopping column plus ExtraBonus and sets HasBonus.
    ''' </summary>
    Private Sub UpdateBonusBelow(ByRef best As Double, ByVal bonusLine As Integer, ByVal col As Integer, ByVal limit As Integer, ByVal direction As Integer)
        Dim below As Integer = bonusLine + 1
        Dim origin As Integer = col
        Dim points As Integer = 0
        Dim word As StringBuilder
        Dim last As Integer
        Do While BonusAt(bonusLine, col) <> 0
            If LetterAt(below, col) <> EncryptedResources.LoadString(-2087659927) Then
                word = New StringBuilder(EncryptedResources.LoadString(-2087659927))
                ReadWordBelow(word, below, last, col)
                ' The walk also stops when the word is the single letter g and
                ' UiHelpers.CurrentLanguage equals a resource string.
                If Not HasValidFirstLetter(word) OrElse word(0) = "g"c AndAlso word.Length = 1 AndAlso UiHelpers.CurrentLanguage = EncryptedResources.LoadString(-2087659718) Then
                    ' A failure one step from the origin cancels all points. A later failure steps
                    ' col back to the last square that passed.
                    If col = origin + direction Then
                        points = 0
                        Exit Do
                    End If
                    col -= direction
                    Exit Do
                End If
                For r As Integer = below To last
                    If CDbl(CellAt(r, col)) = BlankValue OrElse CellAt(r, col) = Nothing Then
                        points += 2
                    End If
                Next
            End If
            If col = limit Then Exit Do
            col += direction
        Loop
        If points <> 0 Then
            best = Math.Max(best, points + col + ExtraBonus)
            HasBonus = True
        End If
    End Sub

    ''' <summary>
    ''' Mirror of UpdateBonusBelow for a word ending on the line before bonusLine. Some letter must
    ''' be able to follow that word. On failure col stays at the failing square, and points are
    ''' cleared only one step from the origin.
    ''' </summary>
    Private Sub UpdateBonusAbove(ByRef best As Double, ByVal bonusLine As Integer, ByVal col As Integer, ByVal limit As Integer, ByVal direction As Integer)
        Dim above As Integer = bonusLine - 1
        Dim origin As Integer = col
        Dim points As Integer = 0
        Dim word As StringBuilder
        Dim first As Integer
        Do While BonusAt(bonusLine, col) <> 0
            If LetterAt(above, col) <> EncryptedResources.LoadString(-2087659927) Then
                word = New StringBuilder
                ReadWordAbove(word, first, above, col)
                word.Append(" "c)
                If Not HasValidLetterAt(word, above - first + 1) Then
                    If col = origin + direction Then points = 0
                    Exit Do
                End If
                For r As Integer = first To above
                    If CDbl(CellAt(r, col)) = BlankValue OrElse CellAt(r, col) = Nothing Then
                        points += 2
                    End If
                Next
            End If
            If col = limit Then Exit Do
            col += direction
        Loop
        If points <> 0 Then
            best = Math.Max(best, points + col + ExtraBonus)
            HasBonus = True
        End If
    End Sub

    ''' <summary>
    ''' Like ComputeAnchorScore, but it neither writes nor clears letters. It also passes each
    ''' perpendicular placement's running best through ComputeFinalScore.
    ''' </summary>
    Public Function ComputeCrossWordScores() As Double
        Dim best As Double = 0
        With Me
            Dim first As Integer
            For col As Integer = Start To [End]
                If CellAt(Line, col) = Nothing Then
                    ScanBackAcross(first, Line, col)
                    first += 1
                    Dim last As Integer
                    For last = Line + 1 To 12
                        If LetterAt(last, col) = EncryptedResources.LoadString(-2087659927) Then Exit For
                    Next
                    Dim span As Integer = last - first
                    If span >= 2 Then
                        last -= 1
                        Dim sb As New StringBuilder
                        For r As Integer = first To last
                            sb.Append(LetterAt(r, col))
                        Next
                        Dim cross As New Placement(sb.ToString, If(IsHorizontal, first, col), If(IsHorizontal, col, first), Not IsHorizontal)
                        With cross
                            .RemainingRack = RemainingRack
                            .TilesUsed = TilesUsed
                            best = Math.Max(best, .ComputeCrossScore(False))
                            best = Math.Max(best, .ComputeCrossScore(True))
                            best = Math.Max(best, .ComputeFinalScore(best))
                            best = Math.Max(best, .ComputeWordBonus())
                        End With
                    End If
                End If
            Next
        End With
        Return best
    End Function

    Public Function ComputeBestPlacement() As Double
        Dim first As Integer
        Dim middleScore As Double, endScore As Double
        Dim best As Double = 0
        With Me
            For col As Integer = Start To [End]
                If LetterAt(Line, col) = EncryptedResources.LoadString(-2087659927) Then
                    WriteLetter(Line, col, CStr(.Text(col - Start)))
                End If
            Next
            Dim iCol As Integer = .Start
            Do
                If CellAt(Line, iCol) = Nothing Then
                    ScanBackAcross(first, Line, iCol)
                    first += 1
                    Dim last As Integer
                    For last = Line + 1 To 12
                        If LetterAt(last, iCol) = EncryptedResources.LoadString(-2087659927) Then Exit For
                    Next
                    last -= 1
                    Dim bonusLine As Integer
                    Select Case first
                        Case 1
                            bonusLine = 0
                        Case 7
                            bonusLine = 6
                        Case Else
                            Select Case last
                                Case 11
                                    bonusLine = 12
                                Case 5
                                    bonusLine = 6
                                Case Else
                                    bonusLine = -1
                            End Select
                    End Select
                    If bonusLine <> -1 AndAlso BonusAt(bonusLine, iCol) <> 0 Then
                        Dim updater As BonusUpdater
                        ' The bonus line is just before the run (first - bonusLine = 1), so the
                        ' walk checks the words on the next line; otherwise the run ends just
                        ' before the bonus line.
                        If first - bonusLine = 1 Then
                            updater = AddressOf UpdateBonusBelow
                        Else
                            updater = AddressOf UpdateBonusAbove
                        End If
                        ' lowest and highest bound the contiguous bonus squares around iCol on the
                        ' bonus line. A single square is skipped.
                        Dim lowest As Integer
                        For lowest = iCol - 1 To 0 Step -1
                            If BonusAt(bonusLine, lowest) = 0 Then Exit For
                        Next
                        lowest += 1
                        Dim highest As Integer
                        For highest = iCol + 1 To 12
                            If BonusAt(bonusLine, highest) = 0 Then Exit For
                        Next
                        highest -= 1
                        If lowest = highest Then
                            iCol += 1
                            Continue Do
                        End If
                        ' A stretch starting at 0 or 6 is walked forward. A stretch covering 6 is
                        ' walked both ways from 6. A stretch ending at 6 or 12 is walked backward.
                        ' middleScore and endScore are not reset between columns.
                        If lowest = 0 OrElse lowest = 6 Then
                            updater(best, bonusLine, lowest, highest, 1)
                        End If
                        If lowest <= 6 AndAlso highest >= 6 Then
                            updater(middleScore, bonusLine, 6, lowest, -1)
                            updater(middleScore, bonusLine, 6, highest, 1)
                            best = Math.Max(best, middleScore)
                        End If
                        If highest = 6 OrElse highest = 12 Then
                            updater(endScore, bonusLine, highest, lowest, -1)
                            If endScore > 0 Then
                                best = Math.Max(best, endScore)
                                iCol += 1
                            End If
                        End If
                    End If
                End If
                iCol += 1
            Loop While iCol <= .[End]
            ' The anchor fallback also writes the stop string back to the new-tile squares, so the
            ' loop after it finds them already cleared in CellChars.
            If best = 0 Then
                best = .ComputeAnchorScore(False)
            End If
            For col As Integer = Start To [End]
                If .CellAt(Line, col) = Nothing Then
                    .WriteLetter(Line, col, EncryptedResources.LoadString(-2087659927))
                End If
            Next
        End With
        Return best
    End Function

#End Region

#Region "Bords et bonus"

    Public Function TryClaimBingo() As Boolean
        With Me
            If .Line Mod 6 = 0 Then
                If .Start = 0 OrElse .[End] = 12 OrElse .Line <> 6 AndAlso .Start <= 6 AndAlso .[End] >= 6 Then
                    .IsBingo = True
                    .Score += BingoBonus
                    Return True
                End If
            End If
        End With
        Return False
    End Function

    Public Sub MarkEdgeFlags()
        With Me
            Dim startOk As Boolean
            If .Line = 0 OrElse .Line = 12 OrElse .Line = 6 AndAlso (.Start > 7 OrElse .[End] < 5) Then
                If Not .IsBingo Then
                    If .BonusAt(.Line, .Start) <> 0 OrElse .Start > 0 AndAlso .BonusAt(.Line, .Start - 1) <> 0 Then
                        If .Start < 6 Then
                            startOk = Not (.Start > 2 OrElse (.Start = 1 AndAlso .HorizontalMax > 0 OrElse .StartWordScore > 0))
                        Else
                            startOk = Not (.Start > 8 OrElse (.Start = 7 AndAlso (.HorizontalMax > 0 OrElse .BonusAt(.Line, 5) <> 0 AndAlso .StartWordScore > 0) OrElse .StartWordScore > 0))
                        End If
                    End If
                    If startOk Then
                        If BonusAt(.Line, .[End]) <> 0 OrElse .[End] < 12 AndAlso .BonusAt(.Line, .[End] + 1) <> 0 Then
                            If .[End] > 6 Then
                                .TouchesEndEdge = Not (.[End] < 10 OrElse (.[End] = 11 AndAlso .VerticalMax > 0 OrElse .EndWordScore > 0))
                            Else
                                .TouchesEndEdge = Not (.[End] < 4 OrElse (.[End] = 5 AndAlso (.VerticalMax > 0 OrElse .BonusAt(.Line, 7) <> 0 AndAlso .EndWordScore > 0) OrElse .EndWordScore > 0))
                            End If
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns True on the first square from first to last (stepping by direction) with no bonus.
    ''' If the range is empty in that direction, it returns False.
    ''' </summary>
    Private Function HasPlainCell(ByVal first As Integer, ByVal last As Integer, ByVal direction As Integer, ByVal col As Integer) As Boolean
        For r As Integer = first To last Step direction
            If BonusAt(r, col) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Keeps hook words no longer than maxLength and blanks the letter at the hook position, where
    ''' a negative blankIndex counts from the end (-1 is the last letter). The other letters are
    ''' matched against a copy of RemainingRack, and at most TilesUsed may be missing. It returns 1
    ''' as soon as a word needs nothing beyond the rack. It clears HasBonus and returns 0 when no
    ''' word is short enough or none fits; otherwise it returns 0 and leaves HasBonus as it was.
    ''' </summary>
    Private Function EvaluateHookWords(ByVal candidates As List(Of Tuple(Of Byte, Integer)), ByVal blankIndex As Integer, ByVal maxLength As Integer) As Double
        Dim result As Double = 0
        Dim matches As IEnumerable(Of Tuple(Of Byte, Integer)) = candidates.Where(Function(t) t.Item1 <= maxLength)
        If matches.Count = 0 Then
            HasBonus = False
            Return 0
        End If
        Dim combinations As New Dictionary(Of String, Integer)
        For Each candidate As Tuple(Of Byte, Integer) In matches
            Dim letters As Char() = EvdaLio.Lobby.Words(candidate.Item2).ToCharArray
            If blankIndex >= 0 Then
                letters(blankIndex) = " "c
            Else
                letters(letters.Count + blankIndex) = " "c
            End If
            Dim missing As New List(Of Char)
            Dim missingCount As Integer = 0
            Dim fits As Boolean = True
            Dim rackLeft As Integer = RemainingRack.Length
            Dim rack As Char() = RemainingRack.ToCharArray
            For Each letter As Char In letters.Where(Function(ch) ch <> " "c)
                If rackLeft <> 0 Then
                    Dim found As Boolean = False
                    For k As Integer = 0 To rack.Count - 1
                        If rack(k) = letter Then
                            found = True
                            rackLeft -= 1
                            rack(k) = " "c
                            Exit For
                        End If
                    Next
                    If found Then Continue For
                End If
                ' The limit is reached before counting, so with TilesUsed 2 a third missing letter
                ' marks the word as not fitting.
                If missingCount = TilesUsed Then
                    fits = False
                    Exit For
                End If
                missingCount += 1
                missing.Add(letter)
            Next
            If missingCount = 0 Then
                result = 1
                Return result
            End If
            If fits Then
                Dim sb As New StringBuilder
                For Each sortedLetter As Char In missing.OrderBy(Function(item) item)
                    sb.Append(sortedLetter)
                Next
                Dim key As String = sb.ToString
                If Not combinations.ContainsKey(key) Then
                    combinations.Add(key, missingCount)
                End If
            End If
        Next
        If combinations.Count = 0 Then
            HasBonus = False
            Return 0
        End If
        Return result
    End Function

    Private Sub CheckHook(ByVal bonus As Integer, ByVal direction As Integer, ByVal col As Integer, ByVal hooks As Dictionary(Of String, List(Of Tuple(Of Byte, Integer))), ByVal position As Integer, ByVal blankIndex As Integer)
        If HasPlainCell(Line + direction, 6, direction, col) Then
            Dim hookWords As List(Of Tuple(Of Byte, Integer)) = Nothing
            Dim index As Integer
            Select Case col
                Case 12
                    index = Length - 1
                Case 0
                    index = 0
                Case Else
                    index = 6 - Start
            End Select
            If hooks.TryGetValue(Text.Substring(index, 1) & position, hookWords) Then
                LastHookScore = EvaluateHookWords(hookWords, blankIndex, bonus)
            Else
                HasBonus = False
            End If
        End If
    End Sub

    Public Function ComputeHookBonus() As Double
        If Line Mod 6 = 0 Then
            Return 0
        End If
        Dim bonus As Integer = 0
        Dim result As Double = 0
        Dim col As Integer = If(Start = 0, 0, If([End] = 12, 12, If(Start <= 6 AndAlso [End] >= 6, 6, -1)))
        If col <> -1 AndAlso CellAt(Line, col) = Nothing AndAlso Line <> 0 AndAlso Line < 12 AndAlso Line <> 6 Then
            If CellAt(Line + If(Line < 6, 1, -1), col) = Nothing Then
                bonus = BonusAt(Line, col)
                If bonus = 0 Then
                    If col = 6 Then
                        Dim side As Integer = If(Line < 6, -1, 1)
                        If CellAt(Line - side, 6) = Nothing Then
                            bonus = BonusAt(Line + side, 6)
                            If bonus <> 0 Then bonus += 1
                        End If
                    ElseIf Line > 0 And Line < 12 Then
                        bonus = Math.Min(BonusAt(Line - 1, col) + BonusAt(Line + 1, col), 7)
                    End If
                End If
                If bonus <= 2 Then
                    Return 0
                End If
                HasBonus = True
                If Line <> 0 AndAlso Line < 6 Then
                    CheckHook(bonus, 1, col, LeftHooks, Line, Line)
                ElseIf Line > 6 AndAlso Line < 12 Then
                    CheckHook(bonus, -1, col, RightHooks, 12 - Line, Line - 13)
                End If
                If HasBonus Then
                    Return bonus + 1 + ExtraBonus
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns value unchanged unless it is non-zero and HasBonus is not set. A side is blocked
    ''' when a bonus two squares outside Start or End could be reached only by a one-square
    ''' extension, and the perpendicular path to the middle or edge line is empty. Then value
    ''' becomes 0 and IsBlocked is set.
    ''' </summary>
    Public Function ComputeFinalScore(ByVal value As Double) As Double
        If value <> 0 Then
            With Me
                If Not .HasBonus Then
                    Dim startBlocked As Boolean = False
                    Dim endBlocked As Boolean = False
                    Dim extra As Integer = 0
                    Dim edgeCol As Integer = If(.Start = 2, 0, If(.Start = 8, 6, -1))
                    ' Start 2 or 8 puts Start - 2 on position 0 or 6. Any tile in column Start - 1
                    ' between Line and that side's limit keeps value as it is.
                    If edgeCol <> -1 AndAlso .HorizontalMax > 0 AndAlso .BonusAt(.Line, .Start - 2) <> 0 AndAlso .StartWordScore = 0 Then
                        If LeftPrefixScore > 0 Then
                            Dim limit As Integer = If(.Line <= 6, 0, 6)
                            For r As Integer = Line To limit Step -1
                                If CellAt(r, .Start - 1) <> Nothing Then Return value
                            Next
                        End If
                        If RightPrefixScore > 0 Then
                            Dim limit As Integer = If(.Line >= 6, 12, 6)
                            For r As Integer = Line To limit
                                If CellAt(r, .Start - 1) <> Nothing Then Return value
                            Next
                        End If
                        extra = .BonusAt(.Line, .Start - 2)
                        startBlocked = True
                    End If
                    edgeCol = If(.[End] = 4, 6, If(.[End] = 10, 12, -1))
                    If edgeCol <> -1 AndAlso .VerticalMax > 0 AndAlso .BonusAt(.Line, .[End] + 2) <> 0 AndAlso .EndWordScore = 0 Then
                        If UpperScore > 0 Then
                            Dim limit As Integer = If(.Line <= 6, 0, 6)
                            For r As Integer = Line To limit Step -1
                                If CellAt(r, .[End] + 1) <> Nothing Then Return value
                            Next
                        End If
                        If LowerScore > 0 Then
                            Dim limit As Integer = If(.Line >= 6, 12, 6)
                            For r As Integer = Line To limit
                                If CellAt(r, .[End] + 1) <> Nothing Then Return value
                            Next
                        End If
                        extra = Math.Max(extra, .BonusAt(.Line, .[End] + 2))
                        endBlocked = True
                    End If
                    ' AndAlso binds tighter than OrElse, so the threshold test applies only to the
                    ' end-blocked branch. Example: Score 9, extra 4 and no opening or bingo bonus
                    ' give 11, against Threshold 10 + 2 × 4 = 18, so not blocked.
                    If startBlocked AndAlso (endBlocked OrElse .VerticalMax = 0 AndAlso EndWordScore = 0) OrElse
                       endBlocked AndAlso .HorizontalMax = 0 AndAlso StartWordScore = 0 AndAlso OpeningBonus + BingoBonus + .Score + extra / 2 >= Threshold + .Length * 2 Then
                        IsBlocked = True
                        Return 0
                    End If
                End If
            End With
        End If
        Return value
    End Function

#End Region

#Region "Types internes"

    ''' <summary>
    ''' LetterValue holds the letter's count from LetterValues, and Occurrences holds how many times
    ''' the letter appears in the string being evaluated.
    ''' </summary>
    Private NotInheritable Class LetterCount
        Public LetterValue As Integer
        Public Occurrences As Integer
    End Class

    ''' <summary>
    ''' BonusUpdater matches both UpdateBonusBelow and UpdateBonusAbove, so ComputeBestPlacement
    ''' picks one per run. The other four delegates are the direction-bound accessors set in the
    ''' constructor.
    ''' </summary>
    Private Delegate Sub BonusUpdater(ByRef best As Double, ByVal bonusLine As Integer, ByVal col As Integer, ByVal limit As Integer, ByVal direction As Integer)
    Private Delegate Function CellReader(ByVal lineIndex As Integer, ByVal pos As Integer) As String
    Private Delegate Function PrimaryReader(ByVal lineIndex As Integer, ByVal pos As Integer) As String
    Private Delegate Function BonusReader(ByVal lineIndex As Integer, ByVal pos As Integer) As Byte
    Private Delegate Sub CellWriter(ByVal lineIndex As Integer, ByVal pos As Integer, ByVal value As String)

#End Region

End Class
