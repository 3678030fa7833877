' Holds the entries of a word list: each WordItem pairs text with an optional mouse cursor.
' WordList adds either words with the hand cursor or a 23-character separator with none.
Imports System.Collections.ObjectModel
Imports System.Windows.Input

Public NotInheritable Class WordItem

    Public Sub New(ByVal mot As String,
                  Optional ByVal curseur As Cursor = Nothing)
        Word = mot
        Curs = curseur
    End Sub

    Public Property Word() As String
    Public Property Curs() As Cursor

    ''' <summary>
    ''' Returning Word means controls that display the item show its text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Word
    End Function
End Class


Public NotInheritable Class WordList
    Inherits ObservableCollection(Of WordItem)

    Public Sub AddWord(ByVal mot As String)
        MyBase.Add(New WordItem(mot, Cursors.Hand))
    End Sub

    Public Sub AddSeparator()
        MyBase.Add(New WordItem(New String("?"c, 23), Nothing))
    End Sub

End Class
