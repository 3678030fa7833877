''' <summary>
''' Version allégée des lettres
''' </summary>
Public NotInheritable Class AlphabetTable

#Region "Champs"

    Private alphabet As Integer
    Private alphLength As Integer
    Private nbFrenchLetters As Integer
    Private codeBits As Integer = 15
    Private codes As Integer() = New Integer(254) {}
    Private letterValues As Dictionary(Of Char, Integer) = New Dictionary(Of Char, Integer)()

#End Region

#Region "Constructeurs"

    Public Sub New(ByVal st As String)
        alphabet = 0
        ' Every slot starts at -1, meaning no letter code; only char codes 0 to 254 fit.
        codes = Enumerable.ToArray(Enumerable.Repeat(-1, 255))
        Dim c As Char = "a"c
        Do While c <= "z"c
            letterValues.Add(c, (AscW(c) - AscW("a"c)))
            codes(AscW(c)) = (AscW(c) - AscW("a"c))
            ' Letters a to z get codes 0 to 25 in order.
            c = ChrW(AscW(c) + 1)
        Loop
        ' Only when st equals the LanguageFrench string do ä, ö and ü get codes 26 to 28.
        If st = My.Resources.Strings.LanguageFrench Then
            letterValues.Add("ä"c, 26)
            letterValues.Add("ö"c, 27)
            letterValues.Add("ü"c, 28)
            codes(228) = 26
            codes(246) = 27
            codes(252) = 28
        End If

        ' 26 letters, or 29 with the umlauts.
        alphLength = letterValues.Keys.Count
        nbFrenchLetters = alphLength
    End Sub

#End Region

#Region "Accès"

    ''' <summary>
    ''' Number of letters: the codes 0 to GetLetterCount() - 1 of the word list are letters.
    ''' </summary>
    Public Function GetLetterCount() As Integer
        Return alphLength
    End Function

    ''' <summary>
    ''' Width in bits of each code of the compressed word list.
    ''' </summary>
    Public Function GetCodeBits() As Integer
        Return codeBits
    End Function

    ''' <summary>
    ''' Letter code by char code, -1 for a char that is not a letter.
    ''' </summary>
    Public Function GetCodes() As Integer()
        Return codes
    End Function

    Public Function GetLetterValues() As Dictionary(Of Char, Integer)
        Return letterValues
    End Function

#End Region

End Class
