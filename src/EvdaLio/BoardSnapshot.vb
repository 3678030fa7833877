''' <summary>
''' Keeps the character grid it is given, with public flags marking it solved or changed.
''' </summary>
Public NotInheritable Class BoardSnapshot

#Region "Champs"

    Public IsSolved As Boolean
    Public IsDirty As Boolean
    Private cells As Char(,)

#End Region

#Region "Constructeurs"

    Public Sub New(ByVal grid As Char(,))
        cells = grid
    End Sub

#End Region

End Class
