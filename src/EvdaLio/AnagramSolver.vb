' Checks whether words can be spelled from letter pools. ContainsLetters compares two strings,
' while CanFormWithBlanks and FindWordPlacements draw on the shared BaseLetters, which must be
' assigned before they run. FindWordPlacements also fits a word into a grid row, reusing letters
' already there.
Imports System.Text

Public NotInheritable Class AnagramSolver
    Public Shared GridLetters(,) As String
    Public Shared BaseLetters As String
    Public Shared UsedLetters As List(Of Char)
    Private Shared _letterCounts As New Dictionary(Of Char, Integer)
    ''' <summary>
    ''' Scratch buffer shared by every CanFormWithBlanks call, which refills it from BaseLetters
    ''' first.
    ''' </summary>
    Private Shared _remainingLetters As New StringBuilder(7)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each letter of word uses up one matching letter of letters: ANA against NAAB succeeds, AAA
    ''' fails at its third A, and an empty word returns True.
    ''' </summary>
    Public Shared Function ContainsLetters(ByVal word As String, ByVal letters As String) As Boolean
        Dim remaining As Integer = letters.Length
        Dim i As Integer
        For i = 0 To word.Length - 1
            Dim pos As Integer = letters.IndexOf(word(i))
            If pos = -1 Then
                Return False
            End If
            letters = letters.Remove(pos, 1)
            remaining -= 1
        Next
        If remaining <> 0 Then
            Return True
        End If
        Return i = word.Length
    End Function

    ''' <summary>
    ''' Pool letters found are overwritten with spaces so each is used once; a missing letter uses
    ''' up a blank, and the check fails once no blanks remain.
    ''' </summary>
    Public Shared Function CanFormWithBlanks(ByRef word As String, ByVal blanks As Long) As Boolean
        _remainingLetters.Clear()
        _remainingLetters.Append(BaseLetters)
        For Each letter As Char In word
            Dim pos As Integer = UiHelpers.FindCharIndexInBuilder(_remainingLetters, letter)
            If pos <> -1 Then
                _remainingLetters(pos) = " "c
            ElseIf blanks <> 0 Then
                blanks -= 1
            Else
                Return False
            End If
        Next
        Return True
    End Function

    Public Shared Function FindWordPlacements(ByVal row As String, ByVal word As String) As List(Of String)
        Dim result As New List(Of String)
        Dim wordLength As Integer = word.Length
        Dim lastStart As Integer = row.Length - wordLength
        Dim cells As Char() = row.ToCharArray()
        Dim letterCount As Integer = BaseLetters.Length
        Dim wordBuilder As New StringBuilder(word, 13)
        For start As Integer = 0 To lastStart
            ' A start is skipped when a letter touches either end of the word; the check after the
            ' word is skipped at lastStart, where the word reaches the row's end.
            If start > 0 AndAlso " "c <> cells(start - 1) Then
                Continue For
            End If
            If start < lastStart AndAlso " "c <> cells(wordLength + start) Then
                Continue For
            End If
            Dim available As Char() = BaseLetters.ToCharArray()
            Dim remaining As Integer = BaseLetters.Length
            Dim fits As Boolean = True
            ' A cell already holding the word's letter is reused; an empty cell takes a pool
            ' letter, marked used with a null char; anything else rejects the start.
            For j As Integer = 0 To wordLength - 1
                If wordBuilder(j) <> cells(j + start) Then
                    If cells(j + start) <> " "c Then
                        fits = False
                        Exit For
                    End If
                    Dim pos As Integer = Array.IndexOf(available, wordBuilder(j))
                    If pos = -1 Then
                        fits = False
                        Exit For
                    End If
                    available(pos) = ChrW(0)
                    remaining -= 1
                End If
            Next
            If Not fits Then
                Continue For
            End If
            ' Only placements using at least two pool letters are kept; each is padded to end at
            ' its column and then to 13 characters.
            If letterCount - remaining > 1 Then
                result.Add(word.PadLeft(start + wordLength).PadRight(13))
            End If
        Next
        Return result
    End Function
End Class
