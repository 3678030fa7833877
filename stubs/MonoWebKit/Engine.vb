' Stands in for the browser of the engine (mono-webkit) that Mono's WebBrowser uses, seen by Mono
' as IWebBrowser and INavigation (through Proxy): it loads file: and http: pages (http
' through WebClient, so through the http_proxy setting, following redirects) into a Document and
' raises the load events with the final address. Nothing is drawn and no script is run.
Public Class Engine
    Private Page As Document

    Public Event LoadStarted As LoadStartedEventHandler
    Public Event LoadCommited As LoadCommitedEventHandler
    Public Event LoadFinished As LoadFinishedEventHandler

    Public Function Load(handle As IntPtr, width As Integer, height As Integer) As Boolean
        ' Mono's proxies are gone once the program ends: a WebBrowser not disposed by then must not
        ' call Shutdown from its finalizer.
        Dim host = Windows.Forms.Control.FromHandle(handle)
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() GC.SuppressFinalize(host)
        Return True
    End Function

    Public Sub Resize(width As Integer, height As Integer)
    End Sub

    Public Sub Activate()
    End Sub

    Public Sub FocusIn(focus As FocusOption)
    End Sub

    Public Sub FocusOut()
    End Sub

    Public Sub Shutdown()
    End Sub

    Public ReadOnly Property Navigation As Engine
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Document As Document
        Get
            Return Page
        End Get
    End Property

    ' Mono's WebBrowser reloads when it is shown or hidden, to repaint, and forgets its document until
    ' the load finishes: the page stays as it is and its load finishes again.
    Public Sub Reload(options As ReloadOption)
        If Page IsNot Nothing Then RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(Page.Url))
    End Sub

    Public Sub Go(url As String)
        Dim started As New LoadStartedEventArgs(url, "")
        RaiseEvent LoadStarted(Me, started)
        If started.Cancel Then Return
        Dim address = url, html = ""
        If url.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then
            html = File.ReadAllText(Uri.UnescapeDataString("/" & url.Substring(5).TrimStart("/"c).Split("?"c, "#"c)(0)))
        Else
            Using client As New Client
                Try
                    html = client.DownloadString(url)
                Catch ex As WebException
                End Try
                If client.Final IsNot Nothing Then address = client.Final.AbsoluteUri
            End Using
        End If
        Dim loaded As New Document(address, html)
        Page = loaded
        RaiseEvent LoadCommited(Me, New LoadCommitedEventArgs(address))
        If Page Is loaded Then RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(address))
    End Sub

    ' WebClient that keeps the address it ended at after redirects.
    Private Class Client
        Inherits WebClient
        Public Final As Uri

        Sub New()
            Encoding = Text.Encoding.UTF8
        End Sub

        Protected Overrides Function GetWebResponse(request As WebRequest) As WebResponse
            Dim response = MyBase.GetWebResponse(request)
            Final = response.ResponseUri
            Return response
        End Function
    End Class
End Class
