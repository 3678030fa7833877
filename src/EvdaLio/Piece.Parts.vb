''' <summary>
''' Accessors of the piece's named parts, which its board and rack drive.
''' </summary>
Partial Public Class Piece

    ''' <summary>
    ''' Each getter hands back the piece's own part, not a copy, because these are reference types;
    ''' what the board or rack sets on it, such as a Value, an easing or a Begin, acts on this
    ''' piece's display.
    ''' </summary>
    Friend Function GetLayoutRoot() As Grid
        Return LayoutRoot
    End Function

    Friend Function GetTrs() As TranslateTransform
        Return Trs
    End Function

    Friend Function GetScale() As ScaleTransform
        Return Scale
    End Function

    Friend Function GetSB() As Storyboard
        Return SB
    End Function

    Friend Function GetColAnim() As ColorAnimation
        Return ColAnim
    End Function

    Friend Function GetSB2() As Storyboard
        Return SB2
    End Function

    Friend Function GetLoopsAnim() As DoubleAnimation
        Return LoopsAnim
    End Function

    Friend Function GetSB3() As Storyboard
        Return SB3
    End Function

    Friend Function GetOpacityAnim() As DoubleAnimation
        Return OpacityAnim
    End Function

    ''' <summary>
    ''' SBNoAnim, SBRotate, SBFall, SBThrow, SBArising and SBGrow match AnimationKind's NoAnimation,
    ''' Rotation, Fall, Throwing, Arising and Grow by name; Bounce is served by GetSBBounce.
    ''' </summary>
    Friend Function GetSBNoAnim() As Storyboard
        Return SBNoAnim
    End Function

    Friend Function GetSBRotate() As Storyboard
        Return SBRotate
    End Function

    Friend Function GetSBFall() As Storyboard
        Return SBFall
    End Function

    Friend Function GetFallAnim() As DoubleAnimation
        Return FallAnim
    End Function

    Friend Function GetSBThrow() As Storyboard
        Return SBThrow
    End Function

    ''' <summary>
    ''' The easing is returned apart from its animations so a caller can tune it; BackEase carries
    ''' the motion back past its ends by its Amplitude.
    ''' </summary>
    Friend Function GetThrowBackEase() As BackEase
        Return ThrowBackEase
    End Function

    ''' <summary>
    ''' X and Y are separate animations, so a throw to one point needs both set.
    ''' </summary>
    Friend Function GetThrowAnimX() As DoubleAnimation
        Return ThrowAnimX
    End Function

    Friend Function GetThrowAnimY() As DoubleAnimation
        Return ThrowAnimY
    End Function

    Friend Function GetSBArising() As Storyboard
        Return SBArising
    End Function

    Friend Function GetSBGrow() As Storyboard
        Return SBGrow
    End Function

    Friend Function GetGrowAnimX() As DoubleAnimation
        Return GrowAnimX
    End Function

    Friend Function GetExitAnim() As DoubleAnimation
        Return ExitAnim
    End Function

    ''' <summary>The bounce of a new rack tile is the piece's flash storyboard.</summary>
    Friend Function GetSBBounce() As Storyboard
        ' A bounce arrival and a flash therefore share one storyboard: beginning either restarts
        ' the other on this piece.
        Return SBFlash
    End Function
End Class
