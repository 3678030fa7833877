' Stand-in for ComponentFactory.Krypton.Toolkit: the palette enums and style classes that the files set
' (KryptonManager, KryptonPalette, style states). They keep their values; nothing is drawn from them.
Namespace ComponentFactory.Krypton.Toolkit

    ''' <summary>
    ''' Each enum here holds only the members the program sets; Krypton's enums have many more,
    ''' which do not exist in this stub.
    ''' </summary>
    Public Enum PaletteModeManager
        Custom
    End Enum

    Public Enum PaletteMode
        Office2010Black
        Office2010Silver
    End Enum

    Public Enum PaletteButtonStyle
        Cluster
    End Enum

    Public Enum PaletteButtonSpecStyle
        Generic
        RibbonExpand
    End Enum

    Public Enum PaletteBackStyle
        PanelAlternate
    End Enum

    Public Enum LabelStyle
        NormalPanel
    End Enum

    Public Enum PaletteTrackBarSize
        Small
    End Enum

    Public Enum PaletteRelativeAlign
        Near
    End Enum

    Public Class PaletteContentText
        Public Property Font As Font
        Public Property TextH As PaletteRelativeAlign
    End Class

    Public Class PaletteContent
        Public Property Padding As Padding
        Public ReadOnly Property ShortText As New PaletteContentText
        Public ReadOnly Property LongText As New PaletteContentText
    End Class

    Public Class PaletteHeader
        Public ReadOnly Property Content As New PaletteContent
    End Class

    Public Class PaletteHeaderStyle
        Public ReadOnly Property StateCommon As New PaletteHeader
    End Class

    Public Class PaletteHeaderStyles
        Public ReadOnly Property HeaderForm As New PaletteHeaderStyle
    End Class

    Public Class PaletteForm
        Public ReadOnly Property Header As New PaletteHeader
    End Class

    Public Class KryptonPalette
        Inherits Component
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
        Public Property BasePaletteMode As PaletteMode
        Public ReadOnly Property HeaderStyles As New PaletteHeaderStyles
    End Class

    Public Class KryptonGlobalStrings
        Public Property Yes As String = "Yes"
        Public Property No As String = "No"
    End Class

    Public Class KryptonManager
        Inherits Component
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
        Public Property GlobalPalette As KryptonPalette
        Public Property GlobalPaletteMode As PaletteModeManager
        Public ReadOnly Property GlobalStrings As New KryptonGlobalStrings
    End Class

End Namespace
