Imports System.ComponentModel

''' <summary>
''' Classe principale du jeu,
''' contient le plateau.
''' </summary>
Public NotInheritable Class WordGrid

#Region "Champs"

    ''' <summary>
    ''' Bounds 0 to 12 give a 13×13 board; Letters, Words and Lengths share the same cell indexes.
    ''' </summary>
    Public Letters(12, 12) As Char
    Public Words(12, 12) As String
    Public Lengths(12, 12) As Byte
    Public Difficulty As Byte
    Private y As Integer
    Private laneCount As Integer
    Private colCount As Integer
    Private scale As Integer
    Private credit As Integer
    Private truc As Double
    Private posx As Double
    Private posy As Double
    ''' <summary>
    ''' Shared by every WordGrid instance.
    ''' </summary>
    Public Shared _nextId As Integer
    Private nbcols As Integer
    ''' <summary>
    ''' Eight slots, indexes 0 to 7.
    ''' </summary>
    Private lanenb As Double() = New Double(7) {}
    Public IsEmpty As Boolean
    Public IsRunning As Boolean
    Public Origin As Placement
    Public Items As List(Of Placement)
    Public History As LinkedList(Of String) = New LinkedList(Of String)()
    Public Status As String = String.Empty
    Private snapshot As BoardSnapshot
    Private ni As Integer
    ''' <summary>
    ''' Shared, and no list is created here, so it is Nothing until assigned.
    ''' </summary>
    Public Shared Messages As List(Of String)
    Private wordCounts As Dictionary(Of String, Byte) = New Dictionary(Of String, Byte)()
    Public Width As Integer
    Public Height As Integer
    Public Score As Integer
    Public Cancelled As Boolean
    Public Progress As Integer
    Public Worker As BackgroundWorker
    Private listletters() As Char
    Private decode As ColumnLabeler
    Private returnPosition As RowLabeler
    Private insertletters As CellWriter

#End Region

#Region "Constructeurs"

    ''' <summary>
    ''' EvdaLio.Lobby.ActiveTable must be set before a WordGrid is built, since both fields are
    ''' read from it.
    ''' </summary>
    Public Sub New()
        Worker = EvdaLio.Lobby.ActiveTable.__n0f3aed116b0b5d9055515195()
        Me.IsEmpty = EvdaLio.Lobby.ActiveTable.Vidage
    End Sub

#End Region

#Region "Classes annexes"

    Private NotInheritable Class WordEntry
        Implements IComparable

        Public Index As Integer
        Public Text As String
        Public Parts As String()
        Public Row As Integer
        Public Column As Integer

    End Class

#End Region

#Region "Delegués"

    ''' <summary>
    ''' These callbacks address a cell by lane and column; CellWriter takes the letter as a Byte
    ''' code, not a Char.
    ''' </summary>
    Private Delegate Function RowLabeler(ByVal lane As Integer, ByVal col As Integer) As String
    Private Delegate Function ColumnLabeler(ByVal lane As Integer, ByVal col As Integer) As String
    Private Delegate Sub CellWriter(ByVal lane As Integer, ByVal col As Integer, ByVal letter As Byte)

#End Region

End Class
