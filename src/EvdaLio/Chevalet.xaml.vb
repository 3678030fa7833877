' Builds letter tables and vowel-count odds shared by all racks, then runs one player's eight-slot
' rack of tiles. InitializeTables must run once before any rack is built, because the constructor
' fills the bags from the group-size arrays. DrawTiles and FillRack take letter codes out of
' VowelBag and ConsonantBag and pass each letter to CreerTuille, which places it through AddPiece
' and plays the chosen animation. Slots, nombreDeCasesLibres and the child pieces are kept in step
' by AddPiece, RemovePiece and DeplacerTuille, and FindPieceBySlot finds a tile by the name its
' slot gives it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public NotInheritable Class Chevalet
	Inherits UserControl

	''' <summary>
	''' LetterCodes gives each letter its image number. VowelCodes and ConsonantCodes give each
	''' letter its position in VowelGroupSizes or ConsonantGroupSizes, and the bags store those
	''' positions.
	''' </summary>
	Public Shared LetterCodes, VowelCodes, ConsonantCodes As New Dictionary(Of String, Byte)
	Public Shared AlphabetSize As Integer
	Public Shared VowelGroupSizes, ConsonantGroupSizes As Integer()
	''' <summary>
	''' After InitializeTables it holds eight entries: entry n is the chance of drawing more than n
	''' vowels among seven tiles, and entry 7 is 0.
	''' </summary>
	Public Shared CumulativeProbabilities As New List(Of Double)

	''' <summary>
	''' One letter or Nothing per rack slot, indexed 0 to 7; it must match the pieces named for
	''' those slots.
	''' </summary>
	Friend Slots As String() = New String(7) {}
	Public ConsonantBag, VowelBag As New List(Of Byte)
	Private generateur As New Random()
	''' <summary>
	''' Goes down in AddPiece and up in RemovePiece. DrawTiles uses it to cap how many letters it
	''' draws.
	''' </summary>
	Private nombreDeCasesLibres As Integer = 7 '< nombre de pions à donner
	Friend Board As Table

	Public RemainingCounts As New Dictionary(Of String, Byte)
	Public RemainingTiles As Integer
	Friend CurrentIndex As Integer

	''' <summary>
	''' Read once from settings when the type is first used, with 1 as the default.
	''' </summary>
	Public Shared AnimationStyle As AnimationKind = CType(CInt(AppSettings.GetOrAddSetting(AppSettings.AnimationStyleKey, 1)), AnimationKind)
	Private Shared ReponsesVoyellesAutorisees As New List(Of String)

	''' <summary>
	''' Uses Dictionary.Add, so a second call throws on duplicate keys.
	''' </summary>
	Public Shared Sub InitializeTables()
		Dim i As Byte
		For i = 0 To 26 - 1
			LetterCodes.Add(ChrW(AscW("A"c) + i), i)
		Next

		' One string joins the vowels or the consonants depending on the language check. Each
		' letter's code is its position in the string.
		Dim Voyelles As String = EncryptedResources.LoadString(-2087661019) & If(UiHelpers.CurrentLanguage = EncryptedResources.LoadString(-2087659718), String.Empty, EncryptedResources.LoadString(-2087661007))
		For k As Integer = 0 To Voyelles.Length - 1
			VowelCodes.Add(Voyelles.Substring(k, 1), CByte(k))
		Next

		Dim Consonnes As String = EncryptedResources.LoadString(-2087660999) & If(UiHelpers.CurrentLanguage = EncryptedResources.LoadString(-2087659718), EncryptedResources.LoadString(-2087661007), String.Empty)
		For k As Integer = 0 To Consonnes.Length - 1
			ConsonantCodes.Add(Consonnes.Substring(k, 1), CByte(k))
		Next

		Select Case UiHelpers.CurrentLanguage
			Case EncryptedResources.LoadString(-2087659579)
				VowelGroupSizes = New Integer() {36, 48, 28, 28, 16, 8}
				ConsonantGroupSizes = New Integer() {8, 8, 16, 8, 12, 8, 2, 4, 22, 10, 24, 10, 2, 28, 30, 24, 4, 8, 2, 2}
			Case EncryptedResources.LoadString(-2087659718)
				VowelGroupSizes = New Integer() {22, 38, 20, 14, 16}
				ConsonantGroupSizes = New Integer() {4, 6, 8, 4, 4, 4, 2, 2, 12, 8, 16, 6, 2, 16, 16, 16, 6, 2, 2, 2, 2}
			Case Else
				VowelGroupSizes = New Integer() {10, 30, 12, 6, 12, 2, 2, 2, 2}
				ConsonantGroupSizes = New Integer() {4, 4, 8, 4, 6, 8, 2, 4, 6, 8, 18, 2, 2, 12, 14, 12, 4, 2, 2, 2}
				' This branch has nine vowel group sizes, so three more vowel entries and image
				' numbers 26 to 28 are added to match.
				With VowelCodes
					.Add(EncryptedResources.LoadString(-2087660846), 6)
					.Add(EncryptedResources.LoadString(-2087660838), 7)
					.Add(EncryptedResources.LoadString(-2087660830), 8)
				End With
				With LetterCodes
					.Add(EncryptedResources.LoadString(-2087660846), 26)
					.Add(EncryptedResources.LoadString(-2087660838), 27)
					.Add(EncryptedResources.LoadString(-2087660830), 28)
				End With
		End Select

		AlphabetSize = LetterCodes.Count

		'Fréquence de tirage successive de chaque type de tuile en fonction du nombre de tuiles de chaque type au total (Formule de Bernoulli)
		Dim Probabilite As Double = 0
		Dim NombreVoyelles As Integer = VowelGroupSizes.Sum
		Dim p_voyelle As Double = NombreVoyelles / (NombreVoyelles + ConsonantGroupSizes.Sum)
		Dim p_consonne As Double = 1 - p_voyelle

		Dim fact = New Integer() {1, 1, 2, 6, 24, 120, 720, 5040} 'factorielle

		For n As Integer = 7 To 1 Step -1
			' Each pass adds the binomial term C(7,n)·p^n·(1−p)^(7−n). With p = 0.5, the first
			' pass adds 1/128 ≈ 0.0078 for n = 7, and the last entry reached, for n = 1, is 1 −
			' 1/128.
			Probabilite += p_voyelle ^ n * p_consonne ^ (7 - n) * fact(7) / (fact(n) * fact(7 - n))
			CumulativeProbabilities.Insert(0, Probabilite)
		Next

		' The trailing 0 makes sure the scan in DrawTiles stops by index 7 at the latest, since
		' any random value is ≥ 0.
		CumulativeProbabilities.Add(0)

		Select Case UiHelpers.CurrentLanguage
			Case EncryptedResources.LoadString(-2087659718)
				ReponsesVoyellesAutorisees.AddRange({"E", "A"})
		End Select

	End Sub

	''' <summary>
	''' Rebuilds both bags with one byte per tile, the group position repeated by its count.
	''' RemainingCounts is set from the i-th key of each code table in enumeration order, so that
	''' order must match the group-size arrays.
	''' </summary>
	Public Sub ConfigureGroups(IndexLettresACreer As Integer(), IndexLettresAPlacerSurPlateau As Integer())
		Dim j1, j2 As Integer
		VowelBag.Clear()
		ConsonantBag.Clear()
		RemainingCounts.Clear()

		For Each lettre In LetterCodes.Keys
			RemainingCounts.Add(lettre, 0)
		Next

		For i = 0 To VowelGroupSizes.Count - 1
			For j1 = 1 To IndexLettresACreer(i)
				VowelBag.Add(CByte(i))
			Next
			RemainingCounts(VowelCodes.Keys(i)) = CByte(IndexLettresACreer(i))
		Next

		For i = 0 To ConsonantGroupSizes.Count - 1
			For j2 = 1 To IndexLettresAPlacerSurPlateau(i)
				ConsonantBag.Add(CByte(i))
			Next
			RemainingCounts(ConsonantCodes.Keys(i)) = CByte(IndexLettresAPlacerSurPlateau(i))
		Next

		RemainingTiles = VowelBag.Count + ConsonantBag.Count
	End Sub

	Public Sub New()
		InitializeComponent()

		'lettres initiales
		ConfigureGroups(VowelGroupSizes, ConsonantGroupSizes)
	End Sub

	''' <summary>
	''' Detaches the rack's handlers, so a disposed piece no longer calls back into this rack.
	''' </summary>
	Private Sub DragHandler_Piece_Destroyed(ByVal sender As Piece)
		With sender
			.Dispose()
			RemoveHandler .Piece_Drag, AddressOf Piece_DragStart
			RemoveHandler .Piece_Drop, AddressOf Piece_DragStop
			With .GetSB2()
				RemoveHandler .Completed, AddressOf UneTuilleEstFinieDAnimer
				RemoveHandler .Completed, AddressOf UneTuilleEstAnimee
			End With
		End With
	End Sub

	Public Sub ClearRack()

		With Chevalet
			For Each _piece In .Children
				If TypeOf _piece Is Piece Then
					DragHandler_Piece_Destroyed(CType(_piece, Piece))
				End If
			Next
			.Children.Clear()
		End With
		ConsonantBag.Clear()
		VowelBag.Clear()
		Content = Nothing

	End Sub

	Friend Function AddPiece(ByVal _Lettre As String, ByVal _Index As Integer, ByVal _animer As Boolean) As Piece
		' If the target slot is taken, neighbours shift first so the new piece gets a free slot.
		If _animer AndAlso Not IsNothing(Slots(_Index)) Then BougerLettresDansChevalet(_Index)

		Dim _piece As New Piece(Board, Me, _Lettre, _Index, 0)

		Chevalet.Children.Add(_piece)
		_piece.SetValue(Canvas.ZIndexProperty, 75)
		With _piece
			AddHandler .Piece_Drag, AddressOf Piece_DragStart
			AddHandler .Piece_Drop, AddressOf Piece_DragStop
		End With
		Slots(_Index) = _Lettre
		nombreDeCasesLibres -= 1
		Return _piece

	End Function

	Friend Sub RemovePiece(ByVal _Tuille As Piece)
		Slots(_Tuille.GetColumn()) = Nothing
		DragHandler_Piece_Destroyed(_Tuille)
		Chevalet.Children.Remove(_Tuille)
		nombreDeCasesLibres += 1
	End Sub

	Private Sub DeplacerTuille(ByVal _Tuille As Piece, ByVal _IndexCible As Integer)
		Dim _IndexSource As Integer = _Tuille.GetColumn()
		Slots(_Tuille.GetColumn()) = Nothing

		' Clears the slot name the tile still carries before Place renames the shifted neighbours,
		' so no two tiles share a slot name.
		_Tuille.Name = "q_"

		If Not IsNothing(Slots(_IndexCible)) Then BougerLettresDansChevalet(_IndexCible)

		_Tuille.Place(0, _IndexCible)
		Slots(_IndexCible) = _Tuille.Lettre
	End Sub

	Friend Function FindPieceBySlot(ByVal _Index As Integer) As Piece
		' Index 3 looks up P0003, the name Piece.Place gives slot 3. An empty slot yields Nothing.
		Return CType(Chevalet.FindName("P00" & Format(_Index, "00")), Piece)

	End Function

	'Ne sert qu'aux déplacements automatiques, pas par drag-n-drop
	Private Sub BougerLettresDansChevalet(ByVal _IndexCase As Integer)
		Dim CaseBlanche As Integer
		' If no empty slot lies to the left, the loop ends with CaseBlanche = -1.
		For CaseBlanche = _IndexCase - 1 To 0 Step -1
			If IsNothing(Slots(CaseBlanche)) Then Exit For
		Next

		If CaseBlanche > -1 Then
			' Example: target 3 with slot 1 empty moves tiles 2 and 3 to slots 1 and 2 and frees
			' slot 3. The caller then writes the new letter there.
			For i = CaseBlanche + 1 To _IndexCase
				FindPieceBySlot(i).Place(0, i - 1)
				Slots(i - 1) = Slots(i)
			Next
		Else
			' If there is no room on the left, it looks right of the target instead and shifts
			' tiles one step right.
			For CaseBlanche = _IndexCase + 1 To 7
				If IsNothing(Slots(CaseBlanche)) Then Exit For
			Next
			For i = CaseBlanche - 1 To _IndexCase Step -1
				FindPieceBySlot(i).Place(0, i + 1)
				Slots(i + 1) = Slots(i)
			Next

		End If
	End Sub

	Private Sub Piece_DragStart(ByVal Piece_Drag As Piece)
		Board.Rack.SetValue(Canvas.ZIndexProperty, 50)
		Board.PlayGrid.SetValue(Canvas.ZIndexProperty, -100)
	End Sub

	Private Sub Piece_DragStop(ByVal Sender As Piece, ByVal ParentControl As UserControl, ByVal X As Integer, ByVal Y As Integer)
		With Sender
			If ParentControl Is Me Then
				'Retour dans le chevalet
				.GetLayoutRoot().Margin = New Thickness(1, 1, 0, 0)
				' When the drop is on the rack, Y is the target slot index.
				DeplacerTuille(Sender, Y)
			Else
				'Message au Plateau pour qu'il prenne le relais
				If Board.PlayGrid.TryPlacePiece(.Lettre, X, Y, False, True) Then
					RemovePiece(Sender)
				Else
					'la case sur la table est déjà prise
					.CancelDrag()
				End If
			End If
		End With

	End Sub

	Friend Sub NotifyDragMove(ByVal _X As Integer, ByVal _Y As Integer, ByVal _IndexCase As Integer)
	End Sub

	Friend Sub MovePieceByIndex(ByVal _X As Integer, ByVal _Y As Integer)
		DeplacerTuille(FindPieceBySlot(_X), _Y)
	End Sub

	Friend Sub NotifyDragDrop(ByVal _X As Integer, ByVal _Y As Integer, ByVal _IndexCase As Integer)
	End Sub

	''' <summary>
	''' Letters given here come out of the bags one by one. List.Remove drops the first matching
	''' code, so they cannot be drawn again.
	''' </summary>
	Friend Sub FillRack(ByVal _Lettres As String, ByVal ReinitialiserTuilles As Boolean)
		Dim Index As Integer
		Dim TuilleActive As Piece
		If ReinitialiserTuilles Then
			For Index = 0 To 7
				TuilleActive = FindPieceBySlot(Index)
				If Not IsNothing(TuilleActive) Then RemovePiece(TuilleActive)
			Next
		End If
		' A tile in slot 7 moves to 6 first, shifting neighbours if 6 is taken.
		If Not IsNothing(Slots(7)) Then DeplacerTuille(FindPieceBySlot(7), 6)

		' Starting at -1 makes NextFreeSlot begin its search at slot 0.
		CurrentIndex = -1

		For Index = 0 To _Lettres.Length - 1
			Dim Lettre As String = _Lettres.Substring(Index, 1)
			Dim NumeroLettre As Byte

			'Retrait de la liste de lettre sur le plateau (pour les placements automatiques de mots)
			If VowelCodes.ContainsKey(Lettre) Then
				NumeroLettre = VowelCodes(Lettre)
				VowelBag.Remove(NumeroLettre)
			Else
				NumeroLettre = ConsonantCodes(Lettre)
				ConsonantBag.Remove(NumeroLettre)
			End If
			RemainingCounts(Lettre) -= 1

			CreerTuille(Index, _Lettres.Length - 1, Lettre, AddressOf UneTuilleEstAnimee)
		Next

		RemainingTiles -= _Lettres.Length
		' Every tile is locked once the rack is filled.
		For Index = 0 To 7
			If Not IsNothing(Slots(Index)) Then
				FindPieceBySlot(Index).SetLocked(True)
			End If
		Next

	End Sub

	Private Sub UneTuilleEstAnimee(ByVal sender As Object, ByVal e As EventArgs)
		RemoveHandler CType(sender, Storyboard).Completed, AddressOf UneTuilleEstAnimee
	End Sub

	''' <summary>
	''' Searches cyclically from the slot after CurrentIndex and wraps from 7 to 0.
	''' </summary>
	Friend Function NextFreeSlot() As Integer
		Do
			If CurrentIndex = 7 Then
				CurrentIndex = 0
			Else
				CurrentIndex += 1
			End If
		Loop Until IsNothing(Slots(CurrentIndex))
		Return CurrentIndex
	End Function

	Private Sub CreerTuille(ByVal Index As Integer, ByVal NombreDeLettres As Integer, ByVal _Lettre As String, _EventHandler As EventHandler)
		Dim _piece As Piece = AddPiece(_Lettre, NextFreeSlot(), True)
		Dim Story As Storyboard = Nothing

		With _piece
			Select Case AnimationStyle
				Case AnimationKind.NoAnimation
					Story = .GetSBNoAnim()
				Case AnimationKind.Rotation
					Story = .GetSBRotate()
				Case AnimationKind.Bounce
					Story = .GetSBBounce()
				Case AnimationKind.Fall
					Story = .GetSBFall()
					.GetFallAnim().From = -UiHelpers.GetOriginOffset(_piece, Lobby.Current).Y
				Case AnimationKind.Throwing
					Story = .GetSBThrow()
					.GetThrowBackEase().Amplitude = 4 + Rnd() * 4
					.GetThrowAnimX().From = Lobby.Current.ActualWidth - UiHelpers.GetOriginOffset(_piece, Lobby.Current).X
					.GetThrowAnimY().From = -Rnd() * 20 - 20
				Case AnimationKind.Arising
					Story = .GetSBArising()
				Case AnimationKind.LetterLoop
					Story = .GetSB2()
					Dim NumeroImage As Byte = LetterCodes(_Lettre)
					With .GetLoopsAnim()
						.From = NumeroImage
						' Runs the frame from the letter's image number through every letter image
						' plus Piece.AnimLoops extra frames. For example, code 2 with 26 letters
						' gives 2 to 28 + AnimLoops.
						.To = NumeroImage + LetterCodes.Count + Piece.AnimLoops
					End With
				Case AnimationKind.Grow
					Story = .GetSBGrow()
					.UpdateLayout()
					.GetScale().CenterX = .ActualWidth / 2
					.GetScale().CenterY = .ActualHeight / 2
			End Select
			With Story
				' Only the last tile of a batch gets the completion handler, so it fires once per
				' batch.
				If Index = NombreDeLettres Then
					AddHandler .Completed, _EventHandler
				End If
				.Begin()
			End With
		End With
	End Sub

	''' <summary>
	''' Removes itself before starting the turn, so a storyboard that plays again does not start a
	''' second turn.
	''' </summary>
	Private Sub UneTuilleEstFinieDAnimer(ByVal sender As Object, ByVal e As EventArgs)
		RemoveHandler CType(sender, Storyboard).Completed, AddressOf UneTuilleEstFinieDAnimer
		Lobby.ActiveTable.StartTurn()
	End Sub

	Friend Sub SetAllPiecesEnabled(ByVal _pleine As Boolean)
		For i = 0 To 8 - 1
			If Not IsNothing(Slots(i)) Then
				FindPieceBySlot(i).SetLocked(_pleine)
			End If
		Next
	End Sub

	''' <summary>
	''' Puts every tile's lock back in step with the table: locked unless it is the human's turn.
	''' </summary>
	Friend Sub RefreshPieces()
		SetAllPiecesEnabled(Not Board.Actif)
	End Sub


	''' <summary>
	''' Empties Pool by picking a random remaining letter each pass. The caller checks that the list
	''' is not empty first.
	''' </summary>
	Private Function ShufflePools(Pool As List(Of String)) As String
		Dim ListeEnString As String = String.Empty
		Dim n As Integer = Pool.Count
		Do
			Dim k As Integer = generateur.[Next](n)
			ListeEnString &= Pool(k)
			Pool.RemoveAt(k)
			n -= 1
		Loop While n <> 0

		Return ListeEnString
	End Function


	''' <summary>
	''' Returns the new letters in random order, or an empty string when the rack is full and no
	''' reset was asked for.
	''' </summary>
	Friend Function DrawTiles(ByVal _ReinitialiserTuilles As Boolean) As String
		'Lettres données aux joueur réstant vivants

		Dim ReponseAutorisee As Boolean
		Dim LettresTirees As String = String.Empty
		Dim Index As Integer

		If _ReinitialiserTuilles Then
			For Index = 0 To 7
				Dim _piece = FindPieceBySlot(Index)
				If Not IsNothing(_piece) Then
					RemovePiece(_piece)
				End If
			Next
		ElseIf nombreDeCasesLibres = 0 Then
			Return LettresTirees
		End If

		If Not IsNothing(Slots(7)) Then DeplacerTuille(FindPieceBySlot(7), 6)

		CurrentIndex = -1

		Dim NombreTuillesBlanches As Integer = 0
		' Counts rack letters found in VowelCodes, and notes whether one of the listed letters
		' kept outside VowelCodes is already present.
		For Index = 0 To 8 - 1
			If Slots(Index) IsNot Nothing Then
				If VowelCodes.ContainsKey(Slots(Index)) Then
					NombreTuillesBlanches += 1
				ElseIf ReponsesVoyellesAutorisees.Contains(Slots(Index)) Then
					ReponseAutorisee = True
				End If
			End If
		Next

		Dim ListeNouvellesLettres As New List(Of String)

		Dim Rndm As Double = generateur.NextDouble()
		Dim nombreDeLettres As Integer
		' Picks the vowel count with binomial odds: it stops at the first n where Rndm ≥ the
		' chance of more than n vowels.
		For nombreDeLettres = 0 To 7
			If Rndm >= CumulativeProbabilities(nombreDeLettres) Then
				Exit For
			End If
		Next

		'Ajout d'au moins (nombreDeLettres - NombreTuillesBlanches) voyelles
		Dim NombreAAjouter As Integer = If(nombreDeLettres <= NombreTuillesBlanches, 0, Math.Min(Math.Min(nombreDeLettres - NombreTuillesBlanches, nombreDeCasesLibres), VowelBag.Count))

		' If too few consonants are left to fill the remaining slots, as many vowels as free slots
		' are drawn instead, up to the vowels left.
		If ConsonantBag.Count < nombreDeCasesLibres - NombreAAjouter Then
			NombreAAjouter = Math.Min(VowelBag.Count, nombreDeCasesLibres)
		End If

		For Index = 1 To NombreAAjouter
			Dim rj As Integer = generateur.Next(VowelBag.Count)
			Dim ImageAsciiAAjouter As KeyValuePair(Of String, Byte) = VowelCodes.ElementAt(VowelBag(rj))
			Dim LettreAAjouter As String = ImageAsciiAAjouter.Key
			VowelBag.RemoveAt(rj)
			ListeNouvellesLettres.Add(LettreAAjouter)
			RemainingCounts(LettreAAjouter) -= 1
		Next

		'Ajout de (NombreDeCasesLibres - voyellesAjoutées) consonnes
		Dim nombreDeCases As Integer = Math.Min(nombreDeCasesLibres - NombreAAjouter, ConsonantBag.Count)
		For Index = 1 To nombreDeCases
			Dim rj As Integer
			Dim ImageAsciiAAjouter As KeyValuePair(Of String, Byte)
			Dim LettreAAjouter As String
			Do
				rj = generateur.Next(ConsonantBag.Count)
				ImageAsciiAAjouter = ConsonantCodes.ElementAt(ConsonantBag(rj))
				LettreAAjouter = ImageAsciiAAjouter.Key
				' While more than 50 tiles remain, a listed letter drawn as a consonant is kept if
				' none is present yet. A second one is kept only with 10% odds, and otherwise the
				' draw is repeated.
				If ReponsesVoyellesAutorisees.Contains(LettreAAjouter) AndAlso RemainingTiles > 50 Then
					If ReponseAutorisee Then
						If Rnd() < 0.1 Then
							Exit Do
						End If
					Else
						ReponseAutorisee = True
						Exit Do
					End If
				Else
					Exit Do
				End If
			Loop
			ConsonantBag.RemoveAt(rj)
			ListeNouvellesLettres.Add(LettreAAjouter)
			RemainingCounts(LettreAAjouter) -= 1
		Next

		' Counts only what was drawn here, not the tiles placed by FillRack.
		RemainingTiles -= (NombreAAjouter + nombreDeCases)

		If ListeNouvellesLettres.Count Then
			LettresTirees = ShufflePools(ListeNouvellesLettres)

			Dim j As Integer = LettresTirees.Length - 1

			For Index = 0 To j
				' The last tile's animation calls UneTuilleEstFinieDAnimer, which starts the next
				' turn.
				CreerTuille(Index, j, LettresTirees.Substring(Index, 1), AddressOf UneTuilleEstFinieDAnimer)
			Next
		End If

		Return LettresTirees
	End Function
End Class
