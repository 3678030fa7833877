' Chat panel control that shows a transcript (ChatParagraph inside TxtTchat) and holds a message
' input (MessageInput, whose paragraph is parSaisie) with input history, smiley insertion and
' clipboard menus. Incoming text goes through AppendMessage or one of its wrappers into
' AppendText, then StringToLstInline, which splits it on a shared regex into Runs, smiley image
' containers and Hyperlinks; AppendInlines then adds them after a LineBreak, and
' PreSortieDeBoucleTchat decides whether to scroll to the end. The shared regexes and dictionaries
' come from InitializePatterns and must be built before any smiley parsing. Option Compare Text
' makes every =, <> and Like string test in this file ignore case.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>
''' Implements INotifyPropertyChanged so XAML bindings, which resolve against the control itself
''' because the constructor sets DataContext to Me, can be notified through OnPropertyChanged.
''' </summary>
Public NotInheritable Class Tchat
    Inherits UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' DataContext is set before InitializeComponent, so bindings in the loaded XAML resolve
    ''' against this instance from the start. The hover and smiley handlers attached here are
    ''' detached again in Tchat_Unloaded, so any item added here should also be removed there.
    ''' </summary>
    Public Sub New()
        '-----------------------------------------------
        Me.DataContext = Me
        InitializeComponent()
        Dim item As MenuItem
        ' The Where filter skips separators and other non-MenuItem entries. Only real menu items
        ' get the hover highlight.
        For Each item In Me.CmenuTchat.Items.Where(Function(o) TypeOf o Is MenuItem)
            AddHandler item.MouseEnter, AddressOf mnuItem_MouseEnter
            AddHandler item.MouseLeave, AddressOf mnuItem_MouseLeave
        Next
        Dim itemM As MenuItem
        For Each itemM In Me.cmenuMessage.Items.Where(Function(o) TypeOf o Is MenuItem)
            AddHandler itemM.MouseEnter, AddressOf mnuItemM_MouseEnter
            AddHandler itemM.MouseLeave, AddressOf mnuItemM_MouseLeave
        Next
        ' Each smiley Image in the combo box gets a click handler and a tooltip built from its
        ' Tag.
        For Each Obj As Object In SmileyComboBox.Items
            If TypeOf Obj Is Image Then
                Dim img As Image = CType(Obj, Image)
                AddHandler img.MouseLeftButtonDown, AddressOf Smiley_MouseLeftButtonDown
                ' The Tag must hold at least three "¤"-separated parts, or Tag(2) throws
                ' IndexOutOfRangeException.
                Dim Tag As String() = img.Tag.ToString().Split("¤"c)
                ' Tag(2 - 1) is Tag(1). For a language other than "fr" (compared without case),
                ' the title is part 0 minus its first character. For "fr" it is part 1, the same
                ' choice SmileyTextConteneurZeroKey makes.
                Dim Titre As String = If(UiHelpers.CurrentLanguage <> "fr", Tag(0).Substring(1), Tag(2 - 1))
                ToolTipService.SetToolTip(img, String.Format(CmdsGrpAnim, Titre, Tag(2)))
            End If
        Next
        ' _lastUpdate starts at construction time and is stamped again on every ScrollToEnd.
        Me._lastUpdate = Now
        '-----------------------------------------------
        Me.TxtTchat.Session = Me
        '-----------------------------------------------
    End Sub

    ''' <summary>
    ''' Raised only through OnPropertyChanged.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Delegate Sub MessageSentHandler(ByVal message As String)

    ''' <summary>
    ''' Multicast delegate built from every handler passed to AddMessageSentHandler. It is Nothing
    ''' while no handler is registered.
    ''' </summary>
    Private _messageSentHandlers As MessageSentHandler

    ''' <summary>
    ''' Synchronized on an instance method locks the instance, so concurrent add and remove calls
    ''' cannot lose each other's update to the delegate field.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub AddMessageSentHandler(ByVal handler As MessageSentHandler)
        ' Combine with a Nothing field returns the handler itself. Adding the same handler twice
        ' registers it twice.
        _messageSentHandlers = CType([Delegate].Combine(_messageSentHandlers, handler), MessageSentHandler)
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub RemoveMessageSentHandler(ByVal handler As MessageSentHandler)
        ' Remove drops the last matching registration. It returns Nothing once the list is empty,
        ' and it leaves the field unchanged when the handler is absent.
        _messageSentHandlers = CType([Delegate].Remove(_messageSentHandlers, handler), MessageSentHandler)
    End Sub

#Region "Access"

    '--------------------------------------------------------
    Public Shared _savedDraft As String = String.Empty
    '--------------------------------------------------------
    Public Shared _inputHistory As New List(Of String)
    ''' <summary>
    ''' -1 means "not browsing history". Any other value is the index in _inputHistory of the entry
    ''' now shown in the input. txtMessage_KeyUp reads it and rewrites it on every key release.
    ''' </summary>
    Private Shared PosHistFrappe As Integer = -1
    ''' <summary>
    ''' Matches one or more ¦-delimited tokens, each optionally padded by one space, at the very end
    ''' of the string. SetMessage uses it.
    ''' </summary>
    Private Shared RegexSuffixSmiley As New Regex("( ?¦[^¦]+¦ ?)+$") ' suffixe smiley
    '--------------------------------------------------------
    Private Shared Dic_TrsRps_Smileys As New Dictionary(Of String, String) ' réponses -> smiley
    ''' <summary>
    ''' Key is the smiley text as matched by the regexes below. The value's Source is reused for
    ''' inline images, and its Tag feeds SmileyTextConteneurZeroKey.
    ''' </summary>
    Private Shared Dic_TrsImgs_Smileys As New Dictionary(Of String, Image) ' remplacements images par nom
    ''' <summary>
    ''' Built only by InitializePatterns. StringToLstInline uses the first regex to find smileys and
    ''' links anywhere, and txtMessage_KeyUp uses the suffix regex to find a smiley just before the
    ''' caret.
    ''' </summary>
    Private Shared RegexTrsImgs_Smileys As Regex
    Private Shared RegexTrsImgs_SmileysSuff As Regex
    '--------------------------------------------------------
    Public _lastUpdate As DateTime = Nothing

#End Region

#Region "Controls"

    ''' <summary>
    ''' These fields are filled by name in InitializeComponent. Several differ from their XAML
    ''' names: MnuClear is "mnuEffacer", ChatParagraph is "Par", MessageInput is "txtMessage",
    ''' SmileyComboBox is "cbxSmiley" and FilterBorder is "FiltreBorder".
    ''' </summary>
    Friend WithEvents LayoutRoot As Grid
    Friend WithEvents txtPos As TextBox
    Friend WithEvents ScrollBorder As Border
    Friend WithEvents TScrollViewer As ScrollViewer
    Friend WithEvents CmenuTchat As ContextMenu
    Friend WithEvents MnuCopier As MenuItem
    Friend WithEvents mnuEnregistrer As MenuItem
    Friend WithEvents MnuClear As MenuItem
    Friend WithEvents TxtTchat As RichTextBoxExt
    Friend WithEvents ChatParagraph As Paragraph
    Friend WithEvents gridBottom As Grid
    Friend WithEvents cmenuMessage As ContextMenu
    Friend WithEvents MnuCutMessage As MenuItem
    Friend WithEvents MnuCopyMessage As MenuItem
    Friend WithEvents mnuCollerM As MenuItem
    Friend WithEvents MnuClearMessage As MenuItem
    Friend WithEvents MessageBorder As Border
    Friend WithEvents MessageInput As RichTextBox
    Friend WithEvents parSaisie As Paragraph
    Friend WithEvents SmileyComboBox As ComboBox
    Friend WithEvents FilterBorder As Border
    Friend WithEvents cbxFiltre As ComboBox

    ''' <summary>
    ''' Guards InitializeComponent so that a second call does not load the XAML again.
    ''' </summary>
    Private _contentLoaded As Boolean

    <DebuggerNonUserCode()>
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Application.LoadComponent(Me, New Uri("/EvdaLio;component/Tchat.xaml", UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Grid)
        Me.txtPos = CType(Me.FindName("txtPos"), TextBox)
        Me.ScrollBorder = CType(Me.FindName("ScrollBorder"), Border)
        Me.TScrollViewer = CType(Me.FindName("TScrollViewer"), ScrollViewer)
        Me.CmenuTchat = CType(Me.FindName("cmenuTchat"), ContextMenu)
        Me.MnuCopier = CType(Me.FindName("mnuCopier"), MenuItem)
        Me.mnuEnregistrer = CType(Me.FindName("mnuEnregistrer"), MenuItem)
        Me.MnuClear = CType(Me.FindName("mnuEffacer"), MenuItem)
        Me.TxtTchat = CType(Me.FindName("TxtTchat"), RichTextBoxExt)
        Me.ChatParagraph = CType(Me.FindName("Par"), Paragraph)
        Me.gridBottom = CType(Me.FindName("gridBottom"), Grid)
        Me.cmenuMessage = CType(Me.FindName("cmenuMessage"), ContextMenu)
        Me.MnuCutMessage = CType(Me.FindName("mnuCouperM"), MenuItem)
        Me.MnuCopyMessage = CType(Me.FindName("mnuCopierM"), MenuItem)
        Me.mnuCollerM = CType(Me.FindName("mnuCollerM"), MenuItem)
        Me.MnuClearMessage = CType(Me.FindName("mnuEffacerM"), MenuItem)
        Me.MessageBorder = CType(Me.FindName("MessageBorder"), Border)
        Me.MessageInput = CType(Me.FindName("txtMessage"), RichTextBox)
        Me.parSaisie = CType(Me.FindName("parSaisie"), Paragraph)
        Me.SmileyComboBox = CType(Me.FindName("cbxSmiley"), ComboBox)
        Me.FilterBorder = CType(Me.FindName("FiltreBorder"), Border)
        Me.cbxFiltre = CType(Me.FindName("cbxFiltre"), ComboBox)
    End Sub

#End Region

#Region "General"

    ''' <summary>
    ''' Detaches handlers attached in the constructor or through Handles, so the control's elements
    ''' stop calling back into this instance. ClearChat calls it.
    ''' </summary>
    Private Sub Tchat_Unloaded()
        '-------------------------------------------------------------------------
        RemoveHandler txtPos.TextChanged, AddressOf txtPos_TextChanged
        RemoveHandler MessageInput.KeyUp, AddressOf txtMessage_KeyUp
        RemoveHandler MnuCopier.Click, AddressOf mnuCopier_Click
        RemoveHandler MnuClear.Click, AddressOf mnuEffacer_Click
        RemoveHandler mnuEnregistrer.Click, AddressOf mnuEnregistrer_Click
        RemoveHandler CmenuTchat.MouseLeave, AddressOf cmenuTchat_MouseLeave
        RemoveHandler CmenuTchat.Opened, AddressOf cmenuTchat_Opened
        RemoveHandler Me.Loaded, AddressOf Tchat_Loaded
        Dim item As MenuItem
        For Each item In Me.CmenuTchat.Items.Where(Function(o) TypeOf o Is MenuItem)
            RemoveHandler item.MouseEnter, AddressOf mnuItem_MouseEnter
            RemoveHandler item.MouseLeave, AddressOf mnuItem_MouseLeave
        Next
        Dim itemM As MenuItem
        For Each itemM In Me.cmenuMessage.Items.Where(Function(o) TypeOf o Is MenuItem)
            RemoveHandler itemM.MouseEnter, AddressOf mnuItemM_MouseEnter
            RemoveHandler itemM.MouseLeave, AddressOf mnuItemM_MouseLeave
        Next
        For Each Obj As Object In SmileyComboBox.Items
            If TypeOf Obj Is Image Then
                RemoveHandler CType(Obj, Image).MouseLeftButtonDown, AddressOf Smiley_MouseLeftButtonDown
            End If
        Next
        RemoveHandler cmenuMessage.MouseLeave, AddressOf cmenuMessage_MouseLeave
        RemoveHandler cmenuMessage.Opened, AddressOf cmenuMessage_Opened
        RemoveHandler MnuCutMessage.Click, AddressOf mnuCouperM_Click
        RemoveHandler mnuCollerM.Click, AddressOf mnuCollerM_Click
        RemoveHandler MnuCopyMessage.Click, AddressOf mnuCopierM_Click
        '-------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Tears the control down in order: bindings first, then handlers, then the transcript content,
    ''' then the visual tree. ChatParagraph is Nothing afterwards, so no append method may be called
    ''' on this instance after ClearChat.
    ''' </summary>
    Public Sub ClearChat()
        '-------------------------------------------------------------------------
        Me.DataContext = Nothing
        Tchat_Unloaded()
        Me.ChatParagraph.Inlines.Clear()
        Me.TxtTchat.Blocks.Remove(Me.ChatParagraph)
        Me.ChatParagraph = Nothing
        Me.TScrollViewer.Content = Nothing
        Me.MessageBorder.Child = Nothing
        Me.LayoutRoot.Children.Clear()
        Me.Content = Nothing
        '-------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Forwards the Loaded event to OnLoadCompleted.
    ''' </summary>
    Private Sub Tchat_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
        Catch
        End Try
        OnLoadCompleted()
    End Sub

    ''' <summary>
    ''' Raises PropertyChanged for the named property. Callers pass the property name themselves.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Shared Function CurrentInstance() As Tchat
    End Function

    Public Shared Function DefaultInstance() As Tchat
    End Function

    Public ReadOnly Property ZoomFactor As Double
        Get
        End Get
    End Property

#End Region

#Region "Affichage"

    Private DéplaceImStart As Boolean
    ''' <summary>
    ''' Starts True so the transcript follows new messages. txtPos_TextChanged switches it off once
    ''' the view is more than 4 pixels above the bottom.
    ''' </summary>
    Private ScrollWithMessageFeed As Boolean = True
    Private SmileysAChanges As Boolean

    ''' <summary>
    ''' The selection keeps the background brush, and the selection text gets the bitwise inverse of
    ''' each colour channel (Not on a Byte is 255 minus the value). For example, a background of
    ''' (30, 144, 255) gives selected text of (225, 111, 0).
    ''' </summary>
    Protected Sub ApplySelectionColors(ByVal textBox As TextBox)
        Dim col As Color = BrushPalette.BackgroundBrush.Color
        With textBox
            .SelectionBackground = BrushPalette.BackgroundBrush
            .SelectionForeground = New SolidColorBrush(Color.FromArgb(&HFF, Not col.R, Not col.G, Not col.B))
        End With
    End Sub

    Public Sub OnLoadCompleted()
    End Sub

    ''' <summary>
    ''' Within 4 pixels of the bottom counts as "at the end". For example, ScrollableHeight 500 with
    ''' VerticalOffset 497 gives 3, so the transcript keeps auto-scrolling. An offset of 490 gives
    ''' 10 and stops it.
    ''' </summary>
    Private Sub txtPos_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtPos.TextChanged
        With Me.TScrollViewer
            ScrollWithMessageFeed = (.ScrollableHeight - .VerticalOffset <= 4)
        End With
    End Sub

    ''' <summary>
    ''' Detaches the txtPos handler while the caret and scroll position move, so the move itself
    ''' cannot recompute ScrollWithMessageFeed. The handler is attached again at the end.
    ''' </summary>
    Public Sub ScrollToEnd()
        '-------------------------------------------------------------------------
        RemoveHandler Me.txtPos.TextChanged, AddressOf txtPos_TextChanged
        With Me.TxtTchat
            ' Collapses the transcript selection to the end of the content, so the caret sits
            ' after the newest message.
            .Selection.Select(.ContentEnd, .ContentEnd)
        End With
        With Me.TxtTchat
            ' Records the text position under the current mouse point in the control's
            ' LastPointer.
            .LastPointer = .GetPositionFromPoint(.MousePosition)
        End With
        ScrollViewerExtensions.ScrollToBottom(Me.TScrollViewer)
        _lastUpdate = Now
        AddHandler Me.txtPos.TextChanged, AddressOf txtPos_TextChanged
        '-------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Builds one styled Run. A Nothing colour leaves Foreground inherited, and italic and
    ''' underline are set only when requested, never cleared.
    ''' </summary>
    Private Function InlineChanger( _
                                    ByVal Texte As String, _
                                    ByVal CouleurDeTexte As SolidColorBrush, _
                                    ByVal PoidsDePolice As FontWeight, _
                                    ByVal Italique As Boolean, _
                                    ByVal Souligne As Boolean _
                                    ) As Run
        Dim Varret As New Run()
        With Varret
            .Text = Texte
            If CouleurDeTexte IsNot Nothing Then .Foreground = CouleurDeTexte
            .FontWeight = PoidsDePolice
            If Italique Then .FontStyle = FontStyles.Italic
            If Souligne Then .TextDecorations = TextDecorations.Underline
        End With
        Return Varret
    End Function

    ''' <summary>
    ''' A LineBreak always comes first, so each message starts on its own line. In an empty
    ''' paragraph this means the first message is also preceded by a break.
    ''' </summary>
    Public Sub AppendInlines(ByVal Inls As List(Of Inline))
        Me.ChatParagraph.Inlines.Add(New LineBreak)
        With Me.ChatParagraph.Inlines
            For Each inl As Inline In Inls
                .Add(inl)
            Next
        End With
    End Sub

    Protected Sub AppendText( _
                                  ByVal texte As String, _
                                  ByVal parseSmileys As Boolean, _
                                  ByVal CouleurDeTexte As SolidColorBrush, _
                                  ByVal PoidsDePolice As FontWeight, _
                                  ByVal Italique As Boolean, _
                                  ByVal Souligner As Boolean _
                                  )

        ' The text is trimmed before parsing, so leading and trailing spaces never reach the
        ' transcript.
        AppendInlines(StringToLstInline(texte.Trim, parseSmileys, CouleurDeTexte, PoidsDePolice, Italique, Souligner))

    End Sub

    ''' <summary>
    ''' Runs after every append. It acts only when the transcript selection is empty, so an active
    ''' user selection is never moved.
    ''' </summary>
    Private Sub PreSortieDeBoucleTchat()
        '-------------------------------------------------------------------------
        With Me.TxtTchat
            If .Selection.End.CompareTo(.Selection.Start) = 0 Then
                If ScrollWithMessageFeed Then
                    ' BeginInvoke defers ScrollToEnd until the dispatcher has processed the
                    ' current work, so the new inlines are already in place when the view scrolls.
                    Me.Dispatcher.BeginInvoke(New Action(AddressOf Me.ScrollToEnd))
                Else
                    With Me.TxtTchat
                        ' When not following the feed, the caret is placed at the point 6 pixels
                        ' in and 8 pixels below the current vertical offset. This keeps it inside
                        ' the visible area instead of at the new end.
                        Dim pos As TextPointer = .GetPositionFromPoint(New Point(6, Me.TxtTchat.VerticalOffset + 8))
                        If pos.CompareTo(.Selection.Start) <> 0 Then
                            .Selection.Select(pos, pos)
                        End If
                    End With
                End If
            End If
        End With
        '-------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' The txtPos handler is detached for the whole append and scroll decision, so only scrolling
    ''' outside this method updates ScrollWithMessageFeed.
    ''' </summary>
    Public Sub AppendMessage( _
                             ByVal texte As String, _
                             ByVal parseSmileys As Boolean, _
                             ByVal CouleurDeTexte As SolidColorBrush, _
                             ByVal PoidsDePolice As FontWeight, _
                             ByVal Italique As Boolean, _
                             ByVal Souligner As Boolean _
                             )

        RemoveHandler Me.txtPos.TextChanged, AddressOf txtPos_TextChanged
        Me.AppendText(texte, parseSmileys, CouleurDeTexte, PoidsDePolice, Italique, Souligner)
        Me.PreSortieDeBoucleTchat()
        AddHandler Me.txtPos.TextChanged, AddressOf txtPos_TextChanged
    End Sub

    ''' <summary>
    ''' Adds a break only when the paragraph has content and does not already end with one, so
    ''' repeated calls never stack empty lines.
    ''' </summary>
    Public Sub AddLineBreak()
        '-------------------------------------------------------------------------
        Dim Inls As InlineCollection = Me.ChatParagraph.Inlines
        If Inls.Count <> 0 AndAlso Not TypeOf Inls.Last Is LineBreak Then
            RemoveHandler Me.txtPos.TextChanged, AddressOf txtPos_TextChanged
            Me.ChatParagraph.Inlines.Add(New LineBreak)
            PreSortieDeBoucleTchat()
            AddHandler Me.txtPos.TextChanged, AddressOf txtPos_TextChanged
        End If
        '-------------------------------------------------------------------------
    End Sub

#Region "access"

    ''' <summary>
    ''' Unlike AppendMessage, this clears the input box and always schedules a scroll to the end,
    ''' whatever ScrollWithMessageFeed says.
    ''' </summary>
    Public Sub InlineAjoutOutput(ByVal texte As String)
        Me.AppendText(texte, True, BrushPalette.BackgroundBrush, FontWeights.Normal, False, False)
        UiHelpers.ClearFirstParagraphInlines(Me.MessageInput)
        Me.Dispatcher.BeginInvoke(New Action(AddressOf Me.ScrollToEnd))
    End Sub

    Public Sub ProcessStatus(ByVal texte As String, ByVal emetteur As String)


    End Sub

    ''' <summary>
    ''' Italic is always False on this path.
    ''' </summary>
    Public Sub AppendStyled( _
                                ByVal texte As String, _
                                ByVal Exterieur As Boolean, _
                                ByVal bold As Boolean, _
                                ByVal underline As Boolean, _
                                ByVal CouleurDeTexte As SolidColorBrush _
                                )
        If CouleurDeTexte Is Nothing Then
            CouleurDeTexte = BrushPalette.HighlightBrush
        End If
        ' Exterieur switches smiley and link parsing. A Nothing colour falls back to HighlightBrush.
        AppendMessage(texte, Exterieur, CouleurDeTexte, If(bold, FontWeights.Bold, FontWeights.Normal), False, underline)
    End Sub

    Public Sub InlineAjoutCore(ByVal texte As String, ByVal emetteur As String)

    End Sub

    ''' <summary>
    ''' Exterieur True gives a notice in BorderBrush with no smiley parsing. False gives AccentBrush
    ''' with smiley and link parsing.
    ''' </summary>
    Public Sub PostMessage(ByVal texte As String, ByVal Exterieur As Boolean)
        If Exterieur Then
            AppendNotice(texte, False)
        Else
            AppendMessage(texte, True, BrushPalette.AccentBrush, FontWeights.Normal, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Notices always use BorderBrush at normal weight, with parsing left to the caller.
    ''' </summary>
    Public Sub AppendNotice(ByVal texte As String, ByVal parseSmileys As Boolean)
        AppendMessage(texte, parseSmileys, BrushPalette.BorderBrush, FontWeights.Normal, False, False)
    End Sub

    Public Sub FocusInput()
        MessageInput.Focus()
    End Sub

    ''' <summary>
    ''' Scrolls the transcript later on the dispatcher, but moves focus and the caret to the end of
    ''' the input at once.
    ''' </summary>
    Public Sub ScrollAndRefresh()
        Me.Dispatcher.BeginInvoke(New Action(AddressOf Me.ScrollToEnd))
        UiHelpers.FocusAndMoveCaretToEnd(Me.MessageInput)
    End Sub

#End Region

    ''' <summary>
    ''' Walks the matches in order. pos always marks the first character not yet turned into an
    ''' inline, and the text between matches becomes plain Runs. For example, with a 6-character
    ''' text and one match at index 2, length 2, the result is Run(0–1), the match inline, then pos
    ''' = 4 and Run(4–5) at the end. With parseSmileys False or no matches, the whole text is one Run.
    ''' Empty text gives no inlines.
    ''' </summary>
    Private Function StringToLstInline( _
                                       ByVal texte As String, _
                                       ByVal parseSmileys As Boolean, _
                                       ByVal CouleurDeTexte As SolidColorBrush, _
                                       ByVal PoidsDePolice As FontWeight, _
                                       ByVal Italique As Boolean, _
                                       ByVal Souligner As Boolean _
                                       ) As List(Of Inline)
        Dim Inls As New List(Of Inline)
        Dim pos As Integer = 0
        If parseSmileys Then
            ' Needs RegexTrsImgs_Smileys, which is built by InitializePatterns, whenever
            ' parseSmileys is True.
            For Each mt As Match In RegexTrsImgs_Smileys.Matches(texte)
                ' Plain text between the previous match and this one becomes its own Run with the
                ' caller's styling.
                If mt.Index > pos Then
                    Inls.Add(InlineChanger(texte.Substring(pos, mt.Index - pos), CouleurDeTexte, PoidsDePolice, Italique, Souligner))
                End If
                ' A match that is a dictionary key is a smiley. Any other match is handled below
                ' as a link.
                If Dic_TrsImgs_Smileys.ContainsKey(mt.Value) Then
                    Dim smiley As Image = Dic_TrsImgs_Smileys(mt.Value)
                    ' SmileysKey is the key read and written by IsSmileysEnabled and
                    ' SetSmileysEnabled. When it is on, a copy of the image is inlined. Otherwise
                    ' the smiley is shown as text.
                    If CBool(AppSettings.GetOrAddSetting(AppSettings.SmileysKey, Nothing)) Then
                        ' A new Image that shares only the Source is created for each occurrence,
                        ' because a WPF element can have only one parent and the dictionary image
                        ' can be inserted only once.
                        Dim uiContainer As New InlineUIContainer
                        Dim Field As New Image
                        With Field
                            .Source = smiley.Source
                            .Height = 17
                            ' The -8 top margin and the 4-pixel downward translation lower the
                            ' image without raising the line height much.
                            .Margin = New Thickness(0, -8, 0, 0)
                            Dim trf As New TranslateTransform()
                            trf.Y = 4
                            .RenderTransform = trf
                        End With
                        uiContainer.Child = Field
                        Inls.Add(uiContainer)
                        pos = mt.Index + mt.Length
                    Else
                        ' With smileys switched off, the smiley is shown as its text form instead
                        ' of an image.
                        Inls.Add(InlineChanger(SmileyTextConteneurZeroKey(smiley), CouleurDeTexte, PoidsDePolice, Italique, Souligner))
                        pos = mt.Index + mt.Length
                    End If
                Else
                    Dim lien As New Hyperlink
                    If mt.Value Like "" Then
                        Dim url As String
                        Dim texteLien As String
                        With mt
                            If .Value Like "" Then
                                url = .Groups(6).Value
                                texteLien = .Groups(7).Value
                            Else
                                url = .Groups(10).Value
                                texteLien = url
                            End If
                            ' Continue For inside the Catch still runs the Finally, so pos always
                            ' moves past the match. An invalid URL is then shown as a plain Run
                            ' and never becomes a link.
                            Try
                                lien.NavigateUri = New Uri(Uri.EscapeUriString(url))
                            Catch
                                Inls.Add(InlineChanger(url, CouleurDeTexte, PoidsDePolice, Italique, Souligner))
                                Continue For
                            Finally
                                pos = .Index + .Length
                            End Try
                        End With
                        With lien
                            .TargetName = ""
                            If mt.Value Like "" Then
                                .Foreground = CouleurDeTexte
                            End If
                            If Italique Then
                                .FontStyle = FontStyles.Italic
                            End If
                            .FontWeight = PoidsDePolice
                            .Command = New LinkCommand()
                            .Inlines.Add(texteLien)
                        End With
                        Inls.Add(lien)
                    ElseIf mt.Value Like "" Then
                        Dim adresse As String
                        Dim texteAdresse As String
                        With mt
                            adresse = mt.Groups(12).Value
                            texteAdresse = adresse
                            ' Same pattern as above: a URI that fails to parse is added as plain
                            ' text, and the Finally still advances pos past the match.
                            Try
                                lien.NavigateUri = New Uri("" & adresse)
                            Catch
                                Inls.Add(InlineChanger(adresse, CouleurDeTexte, PoidsDePolice, Italique, Souligner))
                                Continue For
                            Finally
                                pos = .Index + .Length
                            End Try
                        End With
                        With lien
                            If Italique Then
                                .FontStyle = FontStyles.Italic
                            End If
                            .FontWeight = PoidsDePolice
                            .Command = New LinkCommand()
                            .Inlines.Add(texteAdresse)
                        End With
                        Inls.Add(lien)
                    Else
                        ' Tries ever shorter prefixes of the match, from its full length down to
                        ' 10 characters, until the Uri constructor accepts one. For example, a
                        ' 25-character match accepted only at 22 characters links those 22, and
                        ' the remaining 3 are handled as later text.
                        Dim longueur As Integer
                        For longueur = mt.Length To 10 Step -1
                            Try
                                lien.NavigateUri = New Uri(mt.Value.Substring(0, longueur))
                                Exit For
                            Catch
                            End Try
                        Next
                        ' For a match of 10 or more characters, a loop that finds no accepted
                        ' prefix ends with longueur at 9. The whole match is then kept as plain
                        ' text.
                        If longueur = 9 Then
                            Inls.Add(InlineChanger(mt.Value, CouleurDeTexte, PoidsDePolice, Italique, Souligner))
                            pos = mt.Index + mt.Length
                        Else
                            ' The link text is built with a Nothing colour, so it keeps the
                            ' Hyperlink's own foreground instead of the message colour.
                            lien.Inlines.Add(InlineChanger(mt.Value.Substring(0, longueur), Nothing, PoidsDePolice, Italique, Souligner))
                            lien.TargetName = ""
                            Inls.Add(lien)
                            pos = mt.Index + longueur
                        End If
                    End If
                End If
            Next
        End If
        ' Whatever follows the last match, or the whole text when nothing matched, becomes the
        ' final Run.
        If pos < texte.Length Then
            Inls.Add(InlineChanger(texte.Substring(pos), CouleurDeTexte, PoidsDePolice, Italique, Souligner))
        End If
        Return Inls
    End Function

#Region "Menu Tchat"

    ''' <summary>
    ''' With nothing selected, the whole transcript is selected for the copy and the caret is put
    ''' back at its old start afterwards. A clipboard failure is ignored.
    ''' </summary>
    Private Sub mnuCopier_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuCopier.Click
        Dim debut As TextPointer = Nothing
        Dim texte As String
        With Me.TxtTchat
            If .Selection.Text = String.Empty Then
                debut = .Selection.Start
                .SelectAll()
            End If
            texte = .Selection.Text
            If debut IsNot Nothing Then
                .Selection.Select(debut, debut)
            End If
        End With
        Try
            Clipboard.SetText(texte)
        Catch
        End Try
        FocusInput()
    End Sub

    ''' <summary>
    ''' Only the inlines are cleared. ChatParagraph itself stays in place, so later appends still
    ''' work.
    ''' </summary>
    Private Sub mnuEffacer_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuClear.Click
        Me.ChatParagraph.Inlines.Clear()
        FocusInput()
    End Sub

    ''' <summary>
    ''' Saves the selection, or the whole transcript when nothing is selected, as UTF-8 text. The
    ''' caret is restored only after the file stream is closed.
    ''' </summary>
    Private Sub mnuEnregistrer_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuEnregistrer.Click
        With New SaveFileDialog()
            .DefaultExt = ""
            .Filter = My.Resources.Strings.SaveDlgFilter & ""
            ' The dialog result is nullable, so Nothing (cancel) counts as False and nothing is
            ' written.
            If .ShowDialog() Then
                Dim encodage As New UTF8Encoding()
                Dim debut As TextPointer = Nothing
                Using fichier As FileStream = CType(.OpenFile(), FileStream)
                    Dim octets As Byte()
                    With Me.TxtTchat
                        If .Selection.Text = String.Empty Then
                            debut = .Selection.Start
                            .SelectAll()
                        End If
                        octets = encodage.GetBytes(Me.TxtTchat.Selection.Text)
                    End With
                    fichier.Write(octets, 0, octets.Length)
                End Using
                If debut IsNot Nothing Then
                    Me.TxtTchat.Selection.Select(debut, debut)
                End If
            End If
        End With
        FocusInput()
    End Sub

    Private Sub cmenuTchat_Closed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmenuTchat.Closed
        ' Focus goes back to the input only after the menu's own close handling has finished.
        Dispatcher.BeginInvoke(New Action(AddressOf FocusInput))
    End Sub

    ''' <summary>
    ''' While the menu is open or hovered, focus stays on the transcript so its selection remains
    ''' active for Copy and Save.
    ''' </summary>
    Private Sub cmenuTchat_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs) Handles CmenuTchat.MouseLeave
        TxtTchat.Focus()
    End Sub

    Private Sub cmenuTchat_Opened(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmenuTchat.Opened
        TxtTchat.Focus()
    End Sub

    Private Sub mnuItem_MouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Fixed light grey hover background, reset to Nothing on leave.
        CType(sender, MenuItem).Background = New SolidColorBrush(Color.FromArgb(&HFF, 229, 229, 229))
        TxtTchat.Focus()
    End Sub

    Private Sub mnuItem_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        CType(sender, MenuItem).Background = Nothing
    End Sub

#End Region

#End Region

#Region "Saisie"

    ''' <summary>
    ''' Removes ¦ and line breaks from outgoing text, so a message is sent as one line free of the ¦
    ''' tokens that RegexSuffixSmiley looks for.
    ''' </summary>
    Private RegexRemH As New Regex("[¦\r\n]")
    ''' <summary>
    ''' Set on an Up/Down key press and used once on the matching key release. History moves only on
    ''' a press followed by a release of those keys.
    ''' </summary>
    Private PosHistPrec As TextPointer

#Region "Texte Message : Keys handlers"

#Region "-"

    Private Sub txtMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MessageInput.KeyDown
        Select Case e.Key
            Case Key.Up, Key.Down
                PosHistPrec = Me.MessageInput.Selection.Start
            Case Else
                PosHistPrec = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' Trace with history ["a", "b", "c"]: from -1, Down shows "c" (index 2), a second Down shows
    ''' "b", then Up shows "c", and Up at the last index returns to _savedDraft and sets the
    ''' position to -1. Down moves towards older entries and stops at index 0.
    ''' </summary>
    Private Sub txtMessage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MessageInput.KeyUp
        Dim deplace As Integer = -1 ' pour garder la position
        Select Case e.Key
            Case Key.Enter
                EnvoiMessageSaisie()
                e.Handled = True
            Case Key.Up, Key.Down
                If PosHistPrec IsNot Nothing Then
                    PosHistPrec = Nothing
                    Dim chaine As String = String.Empty
                    If PosHistFrappe <> -1 Then
                        If e.Key = Key.Down Then
                            deplace = Math.Max(0, PosHistFrappe - 1)
                        ElseIf PosHistFrappe = _inputHistory.Count - 1 Then
                            PosHistFrappe = -1
                            chaine = _savedDraft
                            deplace = -1
                        Else
                            deplace = PosHistFrappe + 1
                        End If
                        If deplace <> -1 Then
                            chaine = _inputHistory.Item(deplace)
                        End If
                    Else
                        If e.Key = Key.Up Then
                            chaine = _savedDraft
                        ElseIf _inputHistory.Count <> 0 Then
                            deplace = _inputHistory.Count - 1
                            chaine = _inputHistory.Item(deplace)
                        End If
                    End If
                    SetMessage(chaine)
                End If

            ' Escape leaves the input unchanged, but still resets the history position to -1 at
            ' the end.
            Case Key.Escape

            Case Else
                ' With smileys switched on, any other key checks whether the text just before the
                ' caret ends in a known smiley and turns it into an image.
                If CBool(AppSettings.GetOrAddSetting(AppSettings.SmileysKey, Nothing)) Then
                    Dim parent As DependencyObject = Me.MessageInput.Selection.Start.Parent
                    If TypeOf parent Is Run Then
                        Dim Rn As Run = CType(parent, Run)

                        ' Walks back one position at a time from the end of the caret's Run until
                        ' it reaches the caret. cpt then counts the characters after the caret.
                        ' For example, "hi :) there" with the caret after ":)" gives cpt 6 and
                        ' RunTxt "hi :)".
                        Dim start As TextPointer = Rn.ElementEnd.GetPositionAtOffset(-1, LogicalDirection.Forward)
                        Dim cpt As Integer = 0
                        Dim posent As TextPointer = Me.MessageInput.Selection.Start
                        While start.CompareTo(posent) <> 0
                            start = start.GetPositionAtOffset(-1, LogicalDirection.Forward)
                            cpt += 1
                        End While

                        Dim RunTxt As String = Rn.Text.Substring(0, Rn.Text.Length - cpt)
                        Dim SmileyMatch As Match = RegexTrsImgs_SmileysSuff.Match(RunTxt)
                        ' The suffix regex allows trailing spaces, so the match is trimmed before
                        ' the dictionary lookup.
                        If SmileyMatch.Success AndAlso Dic_TrsImgs_Smileys.ContainsKey(SmileyMatch.Value.TrimEnd) Then
                            ' Selects the matched smiley text just before the caret, then
                            ' TxtTchatSmileyAjout inserts the image at that selection.
                            Me.MessageInput.Selection.Select(start.GetPositionAtOffset(-SmileyMatch.Length, LogicalDirection.Forward), start)
                            TxtTchatSmileyAjout(CType(Dic_TrsImgs_Smileys.Item(SmileyMatch.Value.TrimEnd).Source, BitmapImage))
                        End If
                    End If
                End If
        End Select
        ' deplace starts at -1, so every key that does not navigate history, Enter included, ends
        ' history browsing.
        PosHistFrappe = deplace
    End Sub

    ''' <summary>
    ''' Rebuilds the plain text of the input. Runs are copied as they are, and every other inline
    ''' must be an InlineUIContainer holding an Image with a BitmapImage source, or the casts throw.
    ''' </summary>
    Private Sub EnvoiMessageSaisie()
        Dim str As New Text.StringBuilder()
        For Each StringConstruct As Inline In Me.parSaisie.Inlines
            If TypeOf StringConstruct Is Run Then
                str.Append(CType(StringConstruct, Run).Text)
            Else
                Dim nomImage As String = CType(CType(CType(StringConstruct, InlineUIContainer).Child, Image).Source, BitmapImage).UriSource.ToString()
                ' The key drops the first 9 and the last 4 characters of the image URI. For
                ' example, a 30-character URI gives the 17 characters from index 9. A URI of 12
                ' characters or fewer throws here.
                Dim smileytxt As String = Dic_TrsRps_Smileys.Item(nomImage.Substring(9, nomImage.Length - 13))
                str.Append(smileytxt)
            End If
        Next
        ' Removes ¦ and line breaks, cuts to at most 250 characters, then trims, so trailing
        ' spaces left by the cut are dropped as well.
        Dim chaine As String = Left(RegexRemH.Replace(str.ToString, ""), 250).Trim
        If chaine <> String.Empty Then
        End If
    End Sub

    ''' <summary>
    ''' Formats the resource text with the command name and shows it as a notice, without smiley or
    ''' link parsing.
    ''' </summary>
    Public Sub ShowUnknownCommand(ByVal Commande As String)
        AppendMessage(String.Format(My.Resources.Strings.CmdUnknown, Commande), False, BrushPalette.BorderBrush, FontWeights.Normal, False, False)
    End Sub

#End Region

#Region "-"

    ''' <summary>
    ''' For a non-empty string, the first inline is removed only if it is a Run and the new Run is
    ''' put at the front, while other inlines such as images stay after it. An empty string clears
    ''' every inline and leaves one Run holding only ZeroChars. The caret always ends at the end of
    ''' the input.
    ''' </summary>
    Private Sub SetMessage(ByVal Chaine As String)
        Dim avant As String = String.Empty
        With Me.parSaisie.Inlines
            If Chaine <> String.Empty Then
                Dim inlinedebut As String = String.Empty
                If .Count <> 0 Then
                    If TypeOf .Item(0) Is Run Then
                        Dim ch0 As String = CType(.Item(0), Run).Text
                        If ch0.StartsWith(ZeroChars) Then
                            Dim mtags As MatchCollection = RegexSuffixSmiley.Matches(ch0.Substring(3))
                            If mtags.Count <> 0 Then
                                inlinedebut = mtags(0).Groups(3).Value
                            End If
                        ElseIf ch0 <> String.Empty Then
                            inlinedebut = ch0
                        End If
                        Me.parSaisie.Inlines.RemoveAt(0)
                    End If
                End If
            Else
                avant = ZeroChars
                .Clear()
            End If
            Dim nR As New Run()
            nR.Text = avant & Chaine
            .Insert(0, nR)
        End With
        With Me.MessageInput
            .Selection.Select(.ContentEnd, .ContentEnd)
        End With
    End Sub

    Public Sub SetInputAndFocus(ByVal Message As String)
        SetMessage(Message)
        FocusInput()
    End Sub

    ''' <summary>
    ''' Returns False when the clipboard call fails. Cut then keeps the selected text instead of
    ''' deleting text that was never copied.
    ''' </summary>
    Private Function MnuEditerCpCore() As Boolean
        Try
            Clipboard.SetText(Me.MessageInput.Selection.Text)
        Catch
            Return False
        End Try
        Return True
    End Function

    Private Sub mnuCouperM_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuCutMessage.Click
        If MnuEditerCpCore() Then
            Me.MessageInput.Selection.Text = String.Empty
        End If
    End Sub

    Private Sub mnuCopierM_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuCopyMessage.Click
        MnuEditerCpCore()
        FocusInput()
    End Sub

    ''' <summary>
    ''' When reading the clipboard fails, the input is left untouched.
    ''' </summary>
    Private Sub mnuCollerM_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuCollerM.Click
        Dim text As String
        Try
            text = Clipboard.GetText
        Catch
            Exit Sub
        End Try
        Me.MessageInput.Selection.Text = text
    End Sub

    Private Sub mnuEffacerM_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MnuClearMessage.Click
        ' Clears the input through the shared helper, the same way InlineAjoutOutput does after
        ' output.
        UiHelpers.ClearFirstParagraphInlines(Me.MessageInput)
    End Sub

    Private Sub cmenuMessage_Closed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmenuMessage.Closed
        Dispatcher.BeginInvoke(New Action(AddressOf FocusInput))
    End Sub

    ''' <summary>
    ''' These handlers mirror the transcript menu's, but keep focus on the input instead.
    ''' </summary>
    Private Sub cmenuMessage_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs) Handles cmenuMessage.MouseLeave
        MessageInput.Focus()
    End Sub

    Private Sub cmenuMessage_Opened(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmenuMessage.Opened
        MessageInput.Focus()
    End Sub

    Private Sub mnuItemM_MouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
        CType(sender, MenuItem).Background = New SolidColorBrush(Color.FromArgb(&HFF, 229, 229, 229))
        MessageInput.Focus()
    End Sub

    Private Sub mnuItemM_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        CType(sender, MenuItem).Background = Nothing
    End Sub

#End Region

#End Region

#End Region

#Region "Parser de text pour smileys"

#Region "Access"

    Public Function IsSmileysEnabled() As Boolean
        ' Here the default argument is True. The other reads of SmileysKey in this file pass
        ' Nothing, and CBool(Nothing) is False.
        Return CBool(AppSettings.GetOrAddSetting(AppSettings.SmileysKey, True))
    End Function

    Public Sub SetSmileysEnabled(ByVal useSmileys As Boolean)
        AppSettings.SetSetting(AppSettings.SmileysKey, useSmileys)
    End Sub

#End Region

#Region "Load"

    ''' <summary>
    ''' The regexes and dictionaries are Shared, so one call serves every instance.
    ''' RegexTrsImgs_Smileys and RegexTrsImgs_SmileysSuff stay Nothing until this runs.
    ''' StringToLstInline with parseSmileys True and the smiley check in txtMessage_KeyUp both need them.
    ''' </summary>
    Public Shared Sub InitializePatterns()
        ' Fixed alternatives that always come before the smiley names in the main regex.
        Dim prefix As String = "(?:_o/_|<3|\(.\)_\(.\)|"
        Dic_TrsImgs_Smileys.Clear()
        Dic_TrsRps_Smileys.Clear()
        Dim smileie As New List(Of String)
        Dim tests As New Regex("(?<NomSmiley>(?!ImpostorSmley)([^]¤]+))¤((?<NomJoliSpec>.+)¤)?(?<reponses>[^¤]+)")
        Dic_TrsImgs_Smileys.Clear()
        Dic_TrsRps_Smileys.Clear()

        ' The names are joined as regex alternatives. Both regexes are rebuilt from scratch on
        ' each call.
        Dim smilinverse As String = String.Join("|", smileie)
        RegexTrsImgs_Smileys = New Regex(prefix & smilinverse & ")")
        ' Matches a smiley name at the end of the string, followed only by spaces. This is what
        ' lets typing a space after a smiley still trigger the replacement.
        RegexTrsImgs_SmileysSuff = New Regex("(?:" & smilinverse & ") *$")
    End Sub

#End Region

#Region "Coll?"

    ''' <summary>
    ''' Inserts a smiley image at the input's selection. It is 16 pixels high here, against 17 in
    ''' the transcript, and uses the same margin and shift.
    ''' </summary>
    Private Sub TxtTchatSmileyAjout(ByVal img As BitmapImage)

        Dim Field As New Image
        With Field
            .Source = img
            .Height = 16
            .Margin = New Thickness(0, -8, 0, 0)
            Dim trf2 As New TranslateTransform()
            trf2.Y = 4
            .RenderTransform = trf2
        End With

        Dim uiContainer As New InlineUIContainer
        uiContainer.Child = Field

        With Me.MessageInput.Selection
            ' Looks at the position one step before the caret. When that position is not inside a
            ' Run, eNes stays True and an extra Run is inserted before the image.
            Dim Pos As TextPointer = .Start.GetPositionAtOffset(-1, LogicalDirection.Forward)
            Dim Content As DependencyObject = Pos.Parent
            Dim eNes As Boolean = False

            If Not TypeOf Content Is Run Then
                eNes = True
            Else
                Dim VarRn As Run = CType(Content, Run)
                Dim VarText As String = VarRn.Text
                Dim cpt As Integer = VarText.Length
                Dim start As TextPointer = VarRn.ContentEnd
                ' Walks back from the end of the Run to Pos, decrementing cpt, so cpt ends as the
                ' Run text index at Pos.
                While start.CompareTo(Pos) <> 0
                    start = start.GetPositionAtOffset(-1, LogicalDirection.Forward)
                    cpt -= 1
                End While
                eNes = VarText.Substring(cpt, 1) <> ""
            End If

            If eNes Then
                Dim rnX As New Run
                rnX.Text = ""
                .Insert(rnX)
            End If

            .Insert(uiContainer)
        End With
    End Sub

#End Region

#Region "Text"

    ''' <summary>
    ''' Gets the text form of a smiley from its Tag. The first character of part 0 must be a digit
    ''' (rang), or CInt throws. For example, rang 2 returns part 3. Rang 0 returns the lower-cased
    ''' title, chosen by language as in the constructor.
    ''' </summary>
    Private Function SmileyTextConteneurZeroKey(ByVal R As Image) As String
        Dim tags As String() = CType(R.Tag, String).Split("¤"c)
        Dim rang As Integer = CInt(tags(0).Substring(0, 1))
        If rang <> 0 Then
            Return tags(rang + 1)
        End If
        Return String.Format("{0}", If(UiHelpers.CurrentLanguage <> "fr", tags(0).Substring(1), tags(1))).ToLowerInvariant
    End Function

    ''' <summary>
    ''' Inserts the selected smiley as an image or as text, depending on the setting. Focus and
    ''' caret move to the end of the input later on the dispatcher, after the combo box has handled
    ''' the click.
    ''' </summary>
    Private Sub SmileyChooser()
        Dim img As Image = CType(SmileyComboBox.SelectedItem, Image)
        With Me.MessageInput
            If CBool(AppSettings.GetOrAddSetting(AppSettings.SmileysKey, Nothing)) Then
                TxtTchatSmileyAjout(CType(img.Source, BitmapImage))
            Else
                .Selection.Text = SmileyTextConteneurZeroKey(img)
            End If
            Me.Dispatcher.BeginInvoke(New Action(Sub() UiHelpers.FocusAndMoveCaretToEnd(Me.MessageInput)))
        End With
    End Sub

    ''' <summary>
    ''' A cleared selection (Nothing) is ignored, so clearing the combo box inserts nothing.
    ''' </summary>
    Private Sub cbxSmiley_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If SmileyComboBox.SelectedItem IsNot Nothing Then SmileyChooser()
    End Sub

    ''' <summary>
    ''' SelectionChanged does not fire when the already selected item is chosen again. This click
    ''' handler covers that case.
    ''' </summary>
    Private Sub Smiley_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If SmileyComboBox.SelectedItem Is sender Then
            SmileyChooser()
        End If
    End Sub

    Private Sub cbxSmiley_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' A click outside the rightmost 20 pixels of the combo box inserts the current smiley
        ' directly and marks the drop-down to be closed when its popup closes.
        If e.GetPosition(SmileyComboBox).X < SmileyComboBox.ActualWidth - 20 Then
            SmileyChooser()
            _closeDropDownPending = True
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Set by cbxSmiley_MouseLeftButtonDown and cleared by PopupClosed, so a drop-down close is
    ''' forced only once per click.
    ''' </summary>
    Private _closeDropDownPending As Boolean
    Private Sub PopupClosed(ByVal sender As Object, ByVal e As EventArgs)
        If _closeDropDownPending Then
            SmileyComboBox.IsDropDownOpen = False
            _closeDropDownPending = False
            Dispatcher.BeginInvoke(New Action(Sub() UiHelpers.FocusAndMoveCaretToEnd(Me.MessageInput)))
        End If
    End Sub

#End Region

#Region "-"

    ''' <summary>
    ''' Toggling the setting in either direction returns focus and caret to the end of the input.
    ''' </summary>
    Private Sub chkSmileys_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dispatcher.BeginInvoke(New Action(Sub() UiHelpers.FocusAndMoveCaretToEnd(Me.MessageInput)))
    End Sub

    Private Sub chkSmileys_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dispatcher.BeginInvoke(New Action(Sub() UiHelpers.FocusAndMoveCaretToEnd(Me.MessageInput)))
    End Sub

#End Region

    ''' <summary>
    ''' Command given to every transcript Hyperlink. CanExecute returns True for any parameter, so
    ''' links are never shown as disabled.
    ''' </summary>
    Private NotInheritable Class LinkCommand
        Implements ICommand

        Public Sub New()
        End Sub

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
        End Sub
    End Class

#End Region


End Class
