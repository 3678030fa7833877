Friend NotInheritable Class ErrorMessageTable

#Region "Champs"

    Private ListErreurs As String()
    Private info As i
    Private message As String

#End Region

#Region "Constructeurs"

    Public Sub New()
        ' Slots 0 to 10, but only 4 to 10 are filled, so indexes 0 to 3 stay Nothing.
        ListErreurs = New String(10) {}

        ' Les erreurs
        ListErreurs(4) = My.Resources.Strings.ErrorGameTextLength
        ListErreurs(5) = My.Resources.Strings.ErrorGameWordAlignment
        ListErreurs(6) = My.Resources.Strings.ErrorGameStartPosition
        ListErreurs(7) = My.Resources.Strings.ErrorGameSplittedWord
        ListErreurs(8) = My.Resources.Strings.ErrorGameNoContact
        ListErreurs(9) = My.Resources.Strings.ErrorGameTimeOut
        ListErreurs(10) = My.Resources.Strings.ErrorGamePlural
    End Sub

#End Region

End Class
