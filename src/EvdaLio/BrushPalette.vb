' Holds four brushes and four colours as shared fields; nothing is assigned here, so each brush
' stays Nothing until code sets it.
Imports System.Windows.Media

Public NotInheritable Class BrushPalette
    Public Shared BackgroundBrush As SolidColorBrush
    Public Shared AccentBrush As SolidColorBrush
    Public Shared HighlightBrush As SolidColorBrush
    Public Shared BorderBrush As SolidColorBrush
    Public Shared BackgroundColor As Color
    Public Shared AccentColor As Color
    Public Shared HighlightColor As Color
    Public Shared BorderColor As Color
End Class
