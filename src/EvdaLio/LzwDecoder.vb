Imports System.Text

Public NotInheritable Class LzwDecoder
    Implements IKeyValueStore

#Region "Champs"

    Private maxCode As Integer
    Private codes As Integer()
    Private prefixes As Integer()
    Private suffixes As Integer()
    Private entries As Integer()()
    Private letterCount As Integer
    Private letterValues As Dictionary(Of Char, Integer)
    ''' <summary>
    ''' Shared by every decoder instance.
    ''' </summary>
    Private Shared buffer As Byte()
    Private words As List(Of String)
    Private builder As StringBuilder

#End Region

#Region "Constructeurs"

    Public Sub New(ByVal alphabet As AlphabetTable, ByVal size As Integer)
        letterCount = alphabet.GetLetterCount()
        ' The code space is 2 to the power of the code bits; 15 bits gives 32768.
        maxCode = 1 << alphabet.GetCodeBits()
        codes = alphabet.GetCodes()
        letterValues = alphabet.GetLetterValues()
        ' Both arrays get size slots, indexes 0 to size-1.
        prefixes = New Integer(size - 1) {}
        entries = New Integer(size - 1)() {}
    End Sub

#End Region

#Region "Décodage"

    ''' <summary>
    ''' Decodes a word list. data holds codes of the alphabet's code bits each, packed from the lowest
    ''' bit of the first byte up; bits left over at the end are padding. Codes below the letter count
    ''' are letters, the letter count itself ends a word, and, as in LZW, each later code stands for
    ''' the text of the code read before it followed by the first letter of the code read after it.
    ''' With the 26 letters a to z, the codes 0, 1, 26 give "ab", and 0, 26, 27 give "a", "a".
    ''' The words come back in ordinal order, which Contains relies on.
    ''' </summary>
    Public Function Decode(ByVal data As Byte()) As List(Of String)
        buffer = data
        Dim letters As Char() = New Char(letterCount - 1) {}
        For Each pair As KeyValuePair(Of Char, Integer) In letterValues
            letters(pair.Value) = pair.Key
        Next
        For code As Integer = 0 To letterCount
            entries(code) = New Integer() {code}
        Next
        Dim nextCode As Integer = letterCount + 1
        Dim limit As Integer = Math.Min(maxCode, entries.Length)
        Dim mask As Integer = maxCode - 1
        Dim width As Integer = Array.IndexOf(masks, mask) + 1
        Dim pending As Integer = 0
        Dim bits As Integer = 0
        Dim previous As Integer() = Nothing
        words = New List(Of String)
        builder = New StringBuilder
        For Each b As Byte In buffer
            pending = pending Or (CInt(b) << bits)
            bits += 8
            Do While bits >= width
                Dim code As Integer = pending And mask
                pending >>= width
                bits -= width
                ' The one code not yet defined when it is read is the one being defined now.
                Dim entry As Integer() = If(code < nextCode, entries(code), previous.Concat({previous(0)}).ToArray())
                For Each symbol As Integer In entry
                    If symbol = letterCount Then
                        words.Add(builder.ToString())
                        builder.Clear()
                    Else
                        builder.Append(letters(symbol))
                    End If
                Next
                If previous IsNot Nothing AndAlso nextCode < limit Then
                    entries(nextCode) = previous.Concat({entry(0)}).ToArray()
                    nextCode += 1
                End If
                previous = entry
            Loop
        Next
        words.Sort(StringComparer.Ordinal)
        Return words
    End Function

    ''' <summary>
    ''' True when the decoded list holds key exactly (case counts).
    ''' </summary>
    Public Function Contains(ByVal key As String) As Boolean Implements IKeyValueStore.Contains
        Return words.BinarySearch(key, StringComparer.Ordinal) >= 0
    End Function

#End Region

    ''' <summary>
    ''' masks(n) keeps the low n+1 bits; masks(7) is 255 for 8 bits, and the last is
    ''' Integer.MaxValue.
    ''' </summary>
    Private Shared masks As Integer() = New Integer() {1, 3, 7, 15, 31, 63, 127, 255, 511, 1023, 2047, 4095, 8191, 16383, 32767, 65535, 131071, 262143, 524287, 1048575, 2097151, 4194303, 8388607, 16777215, 33554431, 67108863, 134217727, 268435455, 536870911, 1073741823, 2147483647}

End Class
