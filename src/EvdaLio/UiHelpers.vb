' Shared UI helpers: reading the first matching XML element, searching sorted letter sequences,
' converting empty-tolerant integers, parsing hex colours, placing the rich-text caret, zooming
' child windows and optionally evaluating browser script. The functions are independent of each
' other. The only module-level values are CurrentLanguage and SharedInstance, which are set when
' the module is first used.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Text

Module UiHelpers

    ''' <summary>
    ''' Two-letter ISO code of the culture that is current when the module is first used, for
    ''' example "fr"; it is a public field and can be reassigned.
    ''' </summary>
    Public CurrentLanguage As String = CultureInfo.CurrentCulture.TwoLetterISOLanguageName

    Friend SharedInstance As New ErrorMessageTable

    Public Function GetFirstElementValue(ByVal doc As XDocument, ByVal name As String) As String
        ' First throws when no element has that name; the value is trimmed of surrounding white
        ' space.
        Return doc.Descendants(name).First.Value.Trim
    End Function

    ''' <summary>
    ''' Stops at the first character not below letter, so letters must be sorted ascending; e.g. "ACE"
    ''' searched for 'B' gives -1 on reaching 'C'.
    ''' </summary>
    Public Function FindCharIndexInBuilder(ByVal letters As StringBuilder,
                      ByVal letter As Char) As Integer
        For i = 0 To letters.Length - 1
            If letters(i) >= letter Then
                If letters(i) > letter Then
                    Return -1
                Else
                    Return i
                End If
            End If
        Next
        Return -1
    End Function

    Public Function FindCharIndexInArray(ByVal letters() As Char,
                      ByVal letter As Char) As Integer
        ' Same early exit as FindCharIndexInBuilder, so the array must be sorted ascending; for
        ' example, {'A','C','E'} searched for 'E' gives 2.
        For i = 0 To letters.Length - 1
            If letters(i) >= letter Then
                If letters(i) > letter Then
                    Return -1
                Else
                    Return i
                End If
            End If
        Next
        Return -1
    End Function

    ' gère le cas String.Empty
    Public Function ParseIntOrZero(ByVal text As String) As Integer
        ' Non-empty text goes through VB's conversion to Integer, so "12" gives 12. Nothing
        ' compares equal to String.Empty in VB, so it also gives 0.
        Return If(text <> String.Empty, text, 0)
    End Function

    Public Sub RestartMedia(ByVal media As MediaElement)
        ' Rewinds to the start before playing, so media that has already played is heard again
        ' from the beginning.
        media.Position = New TimeSpan
        media.Play()
    End Sub

    ' retourne la position d'un point par rapport à (0;0) d'un autre
    Public Function GetOriginOffset(ByVal element As FrameworkElement,
                      ByVal origin As FrameworkElement) As Point
        Return element.TransformToVisual(origin).Transform(New Point(0, 0))
    End Function

#Region "lego"
    Public Function BrushFromHex(ByVal hex As String) As SolidColorBrush
        Return New SolidColorBrush(ColorFromHex(hex))
    End Function

    Public Function ColorFromHex(ByVal hex As String) As Color
        Const styles As Integer =
                NumberStyles.AllowLeadingWhite Or
                NumberStyles.AllowTrailingWhite Or
                NumberStyles.AllowHexSpecifier

        ' Expects "#RRGGBB": the character at index 0 is skipped and each following pair is parsed
        ' as hex. For example, "#FF8000" gives red 255, green 128 and blue 0, and alpha is always
        ' fully opaque.
        Return Color.FromArgb(255,
                              Byte.Parse(hex.Substring(1, 2), styles),
                              Byte.Parse(hex.Substring(3, 2), styles),
                              Byte.Parse(hex.Substring(5, 2), styles))
    End Function
#End Region

#Region "rtb"

    Public Sub FocusAndMoveCaretToEnd(ByVal rtb As RichTextBox)
        With rtb
            .Focus()
            ' An empty selection at ContentEnd leaves the caret after the last character.
            .Selection.Select(.ContentEnd, .ContentEnd)
        End With
    End Sub

    Public Sub ClearFirstParagraphInlines(ByVal rich As RichTextBox)
        ' Assumes the first block is a Paragraph; DirectCast throws otherwise.
        DirectCast(rich.Blocks(0), Paragraph).Inlines.Clear()
    End Sub

#End Region

    Public Sub ApplyZoomTransform(ByVal win As ChildWindow)
        ' Deferred through the dispatcher so the content grid's ActualWidth and ActualHeight are
        ' read after the current call has returned.
        win.Dispatcher.BeginInvoke(
            Sub()

                ' Half the growth, e.g. zoom 1.5 gives 0.25; both axes are scaled alike.
                Dim d As Double = (Lobby.Current.ZoomFactor - 1) / 2
                Dim sca As New ScaleTransform() With {.ScaleX = Lobby.Current.ZoomFactor, .ScaleY = Lobby.Current.ZoomFactor}
                Dim tra As New TranslateTransform()
                With DirectCast(win.Content, Grid)
                    ' For example, zoom 1.5, grid width 400 and lobby width 800 give X = (400 -
                    ' 800) * 0.25 = -100, which the later scale turns into -150.
                    tra.X = (.ActualWidth - Lobby.Current.ActualWidth) * d
                    tra.Y = (.ActualHeight - Lobby.Current.ActualHeight) * d
                End With
                Dim tg = New TransformGroup()
                ' Translate is added before scale, so the offset is itself multiplied by the zoom.
                tg.Children.Add(tra)
                tg.Children.Add(sca)
                win.RenderTransform = tg
            End Sub)
    End Sub

    Public Function CapitalizeFirst(ByVal s As String) As String
        ' For example, "mot" gives "Mot", and an empty string gives an empty string because Left
        ' and Mid return an empty string past the end.
        Return Left(s, 1).ToUpper & Mid(s, 2)
    End Function


    Public Function EvaluateScript(ByVal script As String) As Object
        If App.HasQueryOverrides Then
            ' The parentheses make the browser parse the text as an expression, so an object
            ' literal such as {a:1} is returned rather than read as a block.
            Return System.Windows.Browser.HtmlPage.Window.Eval("(" & script & ")")
        Else
            ' Without query overrides no script runs.
            Return Nothing
        End If
    End Function

    Public Function BoolToInt(ByVal v As Boolean) As Integer
        Return If(v, 1, 0)
    End Function

End Module
