Friend NotInheritable Class ErrorMessageTable

#Region "Champs"

    Private ListErreurs As String()
    Private _reason As MoveError
    Private _unknownWord As String

#End Region

#Region "Constructeurs"

    Public Sub New()
        ' Slots 0 to 10, but only 4 to 10 are filled, so indexes 0 to 3 stay Nothing.
        ListErreurs = New String(10) {}

        ' Les erreurs
        ListErreurs(MoveError.TooFewPieces) = My.Resources.Strings.ErrorGameTextLength
        ListErreurs(MoveError.NotInLine) = My.Resources.Strings.ErrorGameWordAlignment
        ListErreurs(MoveError.CenterNotCovered) = My.Resources.Strings.ErrorGameStartPosition
        ListErreurs(MoveError.WordHasGap) = My.Resources.Strings.ErrorGameSplittedWord
        ListErreurs(MoveError.NotConnected) = My.Resources.Strings.ErrorGameNoContact
        ListErreurs(9) = My.Resources.Strings.ErrorGameTimeOut
        ListErreurs(MoveError.InvalidCrossWord) = My.Resources.Strings.ErrorGamePlural
    End Sub

#End Region

#Region "Méthodes"

    ''' <summary>
    ''' Records why the current play is refused; None clears it.
    ''' </summary>
    Public Sub SetReason(ByVal reason As MoveError)
        _reason = reason
    End Sub

    ''' <summary>
    ''' Records the word an UnknownWord refusal names.
    ''' </summary>
    Public Sub SetUnknownWord(ByVal word As String)
        _unknownWord = word
    End Sub

    ''' <summary>
    ''' The reason of the last refusal, shown after the player's name when the turn passes: the
    ''' unknown word in the illegal-word text, else the list's text for the reason (Nothing for None).
    ''' </summary>
    Public Function GetPassText() As String
        If _reason = MoveError.UnknownWord Then
            Return String.Format(My.Resources.Strings.ErrorGameIllegalWord, _unknownWord)
        End If
        Return ListErreurs(_reason)
    End Function

#End Region

End Class
