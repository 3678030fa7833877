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

    ''' <summary>
    ''' masks(n) keeps the low n+1 bits; masks(7) is 255 for 8 bits, and the last is
    ''' Integer.MaxValue.
    ''' </summary>
    Private Shared masks As Integer() = New Integer() {1, 3, 7, 15, 31, 63, 127, 255, 511, 1023, 2047, 4095, 8191, 16383, 32767, 65535, 131071, 262143, 524287, 1048575, 2097151, 4194303, 8388607, 16777215, 33554431, 67108863, 134217727, 268435455, 536870911, 1073741823, 2147483647}

End Class
