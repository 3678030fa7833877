' Shows a help page in a child window: LoadHelpPage reads a XAML resource chosen by page name and
' interface language, TraiteStyle rewrites its tokens into one justified paragraph, and AffAide
' loads that into the rich text box and turns its hyperlinks into images, command links or
' external links. Visited pages are kept in _history, with _historyIndex pointing at the one
' shown. PushPage drops forward entries before adding a page, while Previous and Next only move
' the index. While the window is open, the active table's help button stays disabled.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Windows.Browser
Imports System.IO
Imports System.Windows.Resources
Imports System.Windows.Media.Imaging
Imports System.Windows.Documents
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Partial Public NotInheritable Class Aide
    Inherits ChildWindow
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Command attached in AffAide to links whose address starts with bwd; and a digit; it is built
    ''' with a reference to this window.
    ''' </summary>
    Private _rouge As New AideCommand(Me)

    ''' <summary>
    ''' Page names in visiting order, seeded by the constructor; PushPage only removes entries after
    ''' the current one, so the first entry stays.
    ''' </summary>
    Public _history As New List(Of String)
    ''' <summary>
    ''' Position in _history of the page shown; starts at 0 and must stay within 0 to _history.Count
    ''' - 1.
    ''' </summary>
    Public _historyIndex As Integer

    Public Sub New(ByVal page As String)
        ' The window is its own DataContext so bindings can read IsNotFirst and IsNotLast.
        DataContext = Me
        InitializeComponent()
        ' Disabled while this window is open; btnClose_Click enables it again.
        If Lobby.ActiveTable IsNot Nothing Then
            CType(Lobby.ActiveTable.btnAide, Control).IsEnabled = False
        End If
        _history.Add(page)
        LoadHelpPage(page, True)
    End Sub

    Public Property IsNotFirst() As Boolean
        Get
            Return _historyIndex > 0
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property IsNotLast() As Boolean
        Get
            ' With 3 entries, index 1 gives 1 < 2, so True; index 2 gives False.
            Return _historyIndex < _history.Count - 1
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    '    lecture du fichier XAML contenant la page 
    '    d'aide puis appel à la fonction d'ajustement de mise en page

    Public Sub LoadHelpPage(ByVal act As String, ByVal load As Boolean)
        ' Both navigation properties are announced before loading, because the callers in this
        ' class change _history or _historyIndex first.
        RaisePropertyChanged("IsNotFirst")
        RaisePropertyChanged("IsNotLast")
        BusyIndicator1.IsBusy = True
        ' The resource path is content/aide/<page>.xaml, or contentNL/aide/<page>.xaml when the
        ' language is NL; for example, gid32 in NL gives contentNL/aide/gid32.xaml.
        Dim xamlfile = Application.GetResourceStream(New Uri(String.Format("content{0}/aide/{1}.xaml", If(UiHelpers.CurrentLanguage = "NL", "NL", ""), act), UriKind.Relative))
        Dim reader As StreamReader = New StreamReader(xamlfile.Stream)
        Dim xaml As String
        Using reader
            xaml = reader.ReadToEnd
        End Using
        AffAide(xaml)
    End Sub

    '    fonction de mise en page de la page d'aide

    Private Function TraiteStyle(ByVal xml As String) As String
        ' All content ends up in one Paragraph opened here with justified text, preserved
        ' whitespace and the XAML namespaces, and closed before returning.
        Dim retour As New System.Text.StringBuilder("<Paragraph TextAlignment=""Justify"" xml:space = ""preserve"" xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation"" xmlns:x=""http://schemas.microsoft.com/winfx/2006/xaml"" >")
        ' Inner Paragraph tags are dropped so all paragraphs merge into the single one; CRLF is
        ' reduced to CR.
        xml = xml.Replace("<Paragraph>", String.Empty)
        xml = xml.Replace("</Paragraph>", String.Empty)
        xml = xml.Replace(vbCrLf, vbCr)
        Dim pos As Integer = 0
        Dim mailRegex As New Regex("([^<.]*)@([^<]*)")
        Dim regexLink As New Regex("([^<]*)(http(s)?://([^>]*))")
        ' A token is a quoted string starting with ;aide1, with an optional @ in group 1 and the
        ' body up to the next quote in group 2.
        Dim DicoRegex As New Regex(""";aide1(@?)([^""]*)"";")
        For Each m As Match In DicoRegex.Matches(xml)
            Dim p As Integer = m.Index
            Dim str As String = String.Empty
            ' An @ after ;aide1 makes most branches below emit ;p; instead of their usual
            ' replacement.
            Dim prv As Boolean = (m.Groups(1).Value = "@")
            Dim part As String = m.Groups(2).Value.ToLower
            ' Branches are tried in order with VB Like patterns, and the first match decides str;
            ' a body that matches none leaves str empty, which deletes the token.
            If part Like "[a-z0-9]* [a-z0-9]* [a-z0-9]*" Then
                ' The page name is the body from index 4 up to its last CR, passed through
                ' UiHelpers.CapitalizeFirst.
                Dim pageName As String = UiHelpers.CapitalizeFirst(part.Substring(4, part.LastIndexOf(vbCr) - 4))
                Me.Title = "Aide " & pageName
                ' Deferred to the dispatcher: an attribute of one element of the hosting HTML page
                ' is set from stored strings followed by the page name, with spaces turned into
                ' underscores.
                Me.Dispatcher.BeginInvoke(Sub() HtmlPage.Document.GetElementById(EncryptedResources.LoadString(-2087659700)).SetAttribute(EncryptedResources.LoadString(-2087659690), EncryptedResources.LoadString(-2087659680) & pageName.Replace(" "c, "_"c)))
            ElseIf part Like "[a-z0-9][ tehno;]*" Then
                str = ";DCover;"
            ElseIf part = "b" Then
                If prv Then
                    str = ";p;"
                Else
                    str = ";b;"
                End If
            ElseIf part = "i" Then

                If prv Then
                    str = ";p;"
                Else
                    str = ";I;"
                End If

            ElseIf part Like "[uo]*" Then

                If prv Then
                    str = ";p;"
                Else
                    str = EncryptedResources.LoadString(-2087660181)
                End If

            ElseIf part Like "em *[;#]" Then
                If prv Then
                    str = ";p;"
                Else str = ";li TextAlignment=""" & regexLink.Match(part).Groups(1).Value & """>"
                End If
            ElseIf part Like "s[tp][br;#ecioda ;]*" Then
                If prv Then
                    str = ";p;"
                Else : str = EncryptedResources.LoadString(-2087660086) & mailRegex.Match(part).Value & ";"
                End If

            ElseIf part Like "h[r;#e][#;fa]*" Then
                str = ";x:" & mailRegex.Match(part).Value & ";"

            ElseIf part Like "*;#;#;" Then
                str = ";x:" & mailRegex.Matches(part)(1).Value & ";"
            ElseIf part = "_ ; l i #" Then
                str = ";li TextAlignment=""Justify"" #"
            ElseIf part Like "s;a" Then
                str = ";x:" & mailRegex.Matches(part)(1).Value & ");"
            End If

            ' Example: for ab followed by a 10-character token at index 2, this copies ab, appends
            ' str and moves pos to 12, so the next copy resumes right after the token.
            retour.Append(xml.Substring(pos, p - pos))
            retour.Append(str)
            pos = p + m.Length
        Next
        DicoRegex = Nothing
        retour.Append(xml.Substring(pos))
        retour.Append("</Paragraph>")
        Return retour.ToString
    End Function

    '    fonction de mise en page des hyperliens


    Private Sub AffAide(ByVal xaml As String)

        Dim rtb = txtAide

        ' Any exception while parsing or rewriting is caught and dropped, so the busy indicator
        ' below is still turned off.
        Try
            ' The preserve attribute is stripped from the input because TraiteStyle sets it once
            ' on the wrapping paragraph.
            rtb.Xaml = TraiteStyle(xaml.Replace("xml:space=""preserve""", String.Empty))
            rtb.Selection.Select(rtb.ContentStart, rtb.ContentStart)
            Dim ihm = CType(rtb.Blocks(0), Paragraph).Inlines
            ' Walking from the last inline backwards lets RemoveAt and Insert swap an item without
            ' shifting indices still to visit.
            For i = ihm.Count - 1 To 0 Step -1
                Dim inl As Inline = ihm(i)
                If TypeOf inl Is Hyperlink Then

                    Dim link = CType(inl, Hyperlink)

                    ' A link ending in .png becomes an inline image at natural size; its address
                    ' is formatted from the two characters at index 10 and everything from index
                    ' 13.
                    If link.NavigateUri.ToString.EndsWith(".png") Then
                        Dim img = link.NavigateUri.ToString
                        Dim container = New InlineUIContainer() With {.Child = New Image With _
                                {.Source = New BitmapImage(New Uri(String.Format(EncryptedResources.LoadString(-2087660528),
                                                img.Substring(10, 2), img.Substring(13)), UriKind.RelativeOrAbsolute)),
                                                .Stretch = Media.Stretch.None}}
                        ihm.RemoveAt(i)
                        ihm.Insert(i, container)
                    Else
                        With link
                            Dim com = .NavigateUri.ToString
                            ' In Like, # is one digit; such links run _rouge with the three
                            ' characters from index 6 (bwd;12345 gives 345), and their address is
                            ' cleared so a click does not navigate.
                            If com Like "bwd;#*" Then
                                .Command = _rouge
                                .CommandParameter = link.NavigateUri.ToString.Substring(6, 3)
                                .NavigateUri = Nothing
                            Else
                                ' Every other link opens in a new browser window.
                                .TargetName = "_blank"

                            End If
                        End With
                    End If
                End If

            Next
            rtb.UpdateLayout()
        Catch e As System.Exception
        End Try

        BusyIndicator1.IsBusy = False

    End Sub


    Private Sub btnHome_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnHome.Click
        ' The gid32 page is pushed like a followed link, so Previous can return from it.
        PushPage("gid32")
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnClose.Click
        ' On the lobby dispatcher, the window is removed from the lobby layout, the HelpPanel
        ' reference is cleared and the table help button is enabled again.
        Lobby.Current.Dispatcher.BeginInvoke(Sub()
                                                 With Lobby.Current
                                                     .LayoutRoot.Children.Remove(.HelpPanel)
                                                     .HelpPanel = Nothing
                                                     If Lobby.ActiveTable IsNot Nothing Then
                                                         CType(Lobby.ActiveTable.btnAide, Control).IsEnabled = True
                                                     End If
                                                 End With
                                             End Sub)
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnNext.Click
        ' History is left unchanged; IsNotLast must be True first, or indexing _history past its
        ' end throws.
        _historyIndex += 1
        LoadHelpPage(_history(_historyIndex), True)
    End Sub

    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnPrevious.Click
        ' IsNotFirst must be True first, or the index drops to -1 and indexing throws.
        _historyIndex -= 1
        LoadHelpPage(_history(_historyIndex), True)
    End Sub

    '   navigation vers une nouvelle page d'aide : 
    '       - lorsqu'on click sur un lien hypertexte, on traite l'historique des pages d'aides

    Public Sub PushPage(ByVal page As String)
        ' Forward entries are discarded before adding: history A,B,C at index 0 followed by
        ' PushPage(D) gives index 1, RemoveRange(1, 2) leaves A, and the list becomes A,D.
        With Me
            ._historyIndex += 1
            ._history.RemoveRange(._historyIndex, ._history.Count - ._historyIndex)
            ._history.Add(page)
            .LoadHelpPage(page, True)
        End With
    End Sub

    Public Sub RaisePropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
