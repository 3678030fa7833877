Imports System.Windows

Partial Public Class Piece
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents Piece As System.Windows.Controls.UserControl
    Friend WithEvents Trs As System.Windows.Media.TranslateTransform
    Friend WithEvents Scale As System.Windows.Media.ScaleTransform
    Friend WithEvents Rotate As System.Windows.Media.PlaneProjection
    Friend WithEvents SB As System.Windows.Media.Animation.Storyboard
    Friend WithEvents ColAnim As System.Windows.Media.Animation.ColorAnimation
    Friend WithEvents SB2 As System.Windows.Media.Animation.Storyboard
    Friend WithEvents LoopsAnim As System.Windows.Media.Animation.DoubleAnimation
    Friend WithEvents SB3 As System.Windows.Media.Animation.Storyboard
    Friend WithEvents OpacityAnim As System.Windows.Media.Animation.DoubleAnimation
    Friend WithEvents SBNoAnim As System.Windows.Media.Animation.Storyboard
    Friend WithEvents SBThrow As System.Windows.Media.Animation.Storyboard
    Friend WithEvents ThrowAnimX As System.Windows.Media.Animation.DoubleAnimation
    Friend WithEvents ThrowAnimY As System.Windows.Media.Animation.DoubleAnimation
    Friend WithEvents ThrowBackEase As System.Windows.Media.Animation.BackEase
    Friend WithEvents SBArising As System.Windows.Media.Animation.Storyboard
    Friend WithEvents BlurAnim As System.Windows.Media.Animation.DoubleAnimation
    Friend WithEvents SBFall As System.Windows.Media.Animation.Storyboard
    Friend WithEvents FallAnim As System.Windows.Media.Animation.DoubleAnimation
    Friend WithEvents SBExit As System.Windows.Media.Animation.Storyboard
    Friend WithEvents ExitAnim As System.Windows.Media.Animation.DoubleAnimation
    Friend WithEvents SBRotate As System.Windows.Media.Animation.Storyboard
    Friend WithEvents RotateAnim As System.Windows.Media.Animation.DoubleAnimation
    Friend WithEvents SBGrow As System.Windows.Media.Animation.Storyboard
    Friend WithEvents GrowAnimX As System.Windows.Media.Animation.DoubleAnimation
    Friend WithEvents GrowAnimY As System.Windows.Media.Animation.DoubleAnimation
    Friend WithEvents SBFlash As System.Windows.Media.Animation.Storyboard
    Friend WithEvents LayoutRoot As System.Windows.Controls.Grid
    Friend WithEvents TT As System.Windows.Media.TranslateTransform
    Friend WithEvents BordPiece As System.Windows.Controls.Border
    Friend WithEvents Bckg As System.Windows.Media.SolidColorBrush
    Friend WithEvents txtLettre As System.Windows.Controls.TextBlock
    Friend WithEvents ColLettre As System.Windows.Media.SolidColorBrush

    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Application.LoadComponent(Me, New System.Uri("/EvdaLio;component/Piece.xaml", System.UriKind.Relative))
        Me.Piece = CType(Me.FindName("Piece"), System.Windows.Controls.UserControl)
        Me.Trs = CType(Me.FindName("Trs"), System.Windows.Media.TranslateTransform)
        Me.Scale = CType(Me.FindName("Scale"), System.Windows.Media.ScaleTransform)
        Me.Rotate = CType(Me.FindName("Rotate"), System.Windows.Media.PlaneProjection)
        Me.SB = CType(Me.FindName("SB"), System.Windows.Media.Animation.Storyboard)
        Me.ColAnim = CType(Me.FindName("ColAnim"), System.Windows.Media.Animation.ColorAnimation)
        Me.SB2 = CType(Me.FindName("SB2"), System.Windows.Media.Animation.Storyboard)
        Me.LoopsAnim = CType(Me.FindName("LoopsAnim"), System.Windows.Media.Animation.DoubleAnimation)
        Me.SB3 = CType(Me.FindName("SB3"), System.Windows.Media.Animation.Storyboard)
        Me.OpacityAnim = CType(Me.FindName("OpacityAnim"), System.Windows.Media.Animation.DoubleAnimation)
        Me.SBNoAnim = CType(Me.FindName("SBNoAnim"), System.Windows.Media.Animation.Storyboard)
        Me.SBThrow = CType(Me.FindName("SBThrow"), System.Windows.Media.Animation.Storyboard)
        Me.ThrowAnimX = CType(Me.FindName("ThrowAnimX"), System.Windows.Media.Animation.DoubleAnimation)
        Me.ThrowAnimY = CType(Me.FindName("ThrowAnimY"), System.Windows.Media.Animation.DoubleAnimation)
        Me.ThrowBackEase = CType(Me.FindName("ThrowBackEase"), System.Windows.Media.Animation.BackEase)
        Me.SBArising = CType(Me.FindName("SBArising"), System.Windows.Media.Animation.Storyboard)
        Me.BlurAnim = CType(Me.FindName("BlurAnim"), System.Windows.Media.Animation.DoubleAnimation)
        Me.SBFall = CType(Me.FindName("SBFall"), System.Windows.Media.Animation.Storyboard)
        Me.FallAnim = CType(Me.FindName("FallAnim"), System.Windows.Media.Animation.DoubleAnimation)
        Me.SBExit = CType(Me.FindName("SBExit"), System.Windows.Media.Animation.Storyboard)
        Me.ExitAnim = CType(Me.FindName("ExitAnim"), System.Windows.Media.Animation.DoubleAnimation)
        Me.SBRotate = CType(Me.FindName("SBRotate"), System.Windows.Media.Animation.Storyboard)
        Me.RotateAnim = CType(Me.FindName("RotateAnim"), System.Windows.Media.Animation.DoubleAnimation)
        Me.SBGrow = CType(Me.FindName("SBGrow"), System.Windows.Media.Animation.Storyboard)
        Me.GrowAnimX = CType(Me.FindName("GrowAnimX"), System.Windows.Media.Animation.DoubleAnimation)
        Me.GrowAnimY = CType(Me.FindName("GrowAnimY"), System.Windows.Media.Animation.DoubleAnimation)
        Me.SBFlash = CType(Me.FindName("SBFlash"), System.Windows.Media.Animation.Storyboard)
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), System.Windows.Controls.Grid)
        Me.TT = CType(Me.FindName("TT"), System.Windows.Media.TranslateTransform)
        Me.BordPiece = CType(Me.FindName("BordPiece"), System.Windows.Controls.Border)
        Me.Bckg = CType(Me.FindName("Bckg"), System.Windows.Media.SolidColorBrush)
        Me.txtLettre = CType(Me.FindName("txtLettre"), System.Windows.Controls.TextBlock)
        Me.ColLettre = CType(Me.FindName("ColLettre"), System.Windows.Media.SolidColorBrush)
    End Sub
End Class
