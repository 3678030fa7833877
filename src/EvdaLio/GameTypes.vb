''' <summary>
''' Why a play is refused. The value is the slot of ErrorMessageTable's list that holds the
''' message, so slots 4 to 10 carry the texts the table loads; None and UnknownWord have none there.
''' </summary>
Public Enum MoveError
    None = 0
    UnknownWord = 1
    TooFewPieces = 4
    NotInLine = 5
    CenterNotCovered = 6
    WordHasGap = 7
    NotConnected = 8
    InvalidCrossWord = 10
End Enum

''' <summary>
''' The axis a play or a word runs along.
''' </summary>
Public Enum Direction
    Horizontal
    Vertical
End Enum

''' <summary>
''' How new tiles come onto the rack; the stored setting is the value, 1 (Rotation) by default.
''' </summary>
Public Enum AnimationKind
    NoAnimation
    Rotation
    Bounce
    Fall
    Throwing
    Arising
    LetterLoop
    Grow
End Enum

''' <summary>
''' The word bank: answers whether a word is in the dictionary.
''' </summary>
Public Interface IKeyValueStore
    Function Contains(ByVal key As String) As Boolean
End Interface

''' <summary>
''' A panel shown in a tab of the Options window.
''' </summary>
Public Interface IVisibilityTarget
    ''' <summary>Marks the panel shown; the window calls it when its tab is selected.</summary>
    Sub refreshOption(ByVal value As Boolean)
    Sub Refresh()
    ''' <summary>Stores the panel's choices; True when it did.</summary>
    Function saveOption() As Boolean
End Interface

''' <summary>
''' Texts of the chat that the chat's code reads by these names.
''' </summary>
Friend Module ChatTexts
    ''' <summary>Three zero-width spaces: the mark that starts an input line the code wrote.</summary>
    Friend ReadOnly ZeroChars As String = New String(ChrW(&H200B), 3)

    ''' <summary>The smiley tooltip format ({0} title, {1} the typed code), a string of the resources.</summary>
    Friend ReadOnly Property CmdsGrpAnim As String
        Get
            Return My.Resources.Strings.ResourceManager.GetString("CmdsGrpAnim", My.Resources.Strings.Culture)
        End Get
    End Property
End Module

''' <summary>
''' An action to run later, such as the turn's end once the tiles have faded back.
''' </summary>
Public Delegate Sub Callback()
