<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' What the tests run the program with: the GameServer stand-in (started with mono on a free 127.0.0.1
' port, reached through http_proxy), the browser engine stand-in (MONO_BROWSER_ENGINE=webkit), settings
' in a folder of the tests' own. Main runs the program in a process of its own, answering Yes to its
' message boxes and printing their texts (for the update, which ends the program).
Public Module Harness
    Public ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly Servers As New List(Of Process)
    Private ReadOnly Folders As New List(Of String)
    Private ReadOnly Started As New Lazy(Of Integer)(
        Function()
            AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf Ended
            AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf Ended
            ' The program's folder (Application.StartupPath, from the command line) is the tests' own, as if mono ran Cynevex.exe here.
            mono_runtime_set_main_args(1, {IO.Path.Combine(Dir, "Cynevex.exe")})
            ' All hosts go through the one proxy: more than its 2 connections, as the program's requests would have with one per host.
            Net.ServicePointManager.DefaultConnectionLimit = 20
            Dim port = StartServer()
            Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & port)
            Environment.SetEnvironmentVariable("MONO_BROWSER_ENGINE", "webkit")
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", NewFolder())
            ' The settings are saved at the end of the program (My.Application) of the thread that reads them first.
            OnUI(Sub() GC.KeepAlive(Settings)).Wait()
            Return port
        End Function)

    <Runtime.InteropServices.DllImport("__Internal")>
    Private Function mono_runtime_set_main_args(argc As Integer, argv As String()) As Integer
    End Function

    ' Mono's WindowsFormsSynchronizationContext posts to the first thread that shows windows (web replies come
    ' back there): every program of the tests runs on that one thread, one after another.
    Private ReadOnly Work As New Concurrent.BlockingCollection(Of Threading.Tasks.Task)
    Private ReadOnly UIThread As New Lazy(Of Threading.Thread)(
        Function()
            Dim t As New Threading.Thread(
                Sub()
                    For Each w In Work.GetConsumingEnumerable()
                        w.RunSynchronously()
                    Next
                End Sub) With {.IsBackground = True}
            t.SetApartmentState(Threading.ApartmentState.STA)
            t.Start()
            Return t
        End Function)

    Public Function OnUI(a As Action) As Threading.Tasks.Task
        Dim t = UIThread.Value
        Dim w As New Threading.Tasks.Task(a)
        Work.Add(w)
        Return w
    End Function

    ' The servers stop, the settings' folders go.
    Private Sub Ended(sender As Object, e As EventArgs)
        Servers.ForEach(Sub(p) If Not p.HasExited Then p.Kill())
        Folders.Where(AddressOf IO.Directory.Exists).ToList().ForEach(Sub(f) IO.Directory.Delete(f, True))
    End Sub

    ' A new folder for the settings, removed when the tests end.
    Public Function NewFolder() As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "Cynevex.Tests-" & Guid.NewGuid().ToString())
        Folders.Add(folder)
        Return folder
    End Function

    ' Starts the server once for all tests (before any web request, which fixes the proxy).
    Public Sub Init()
        Dim port = Started.Value
    End Sub

    ' Starts a GameServer with settings Key=Value and gives its port.
    Public Function StartServer(ParamArray settings As String()) As Integer
        Dim p = Process.Start(New ProcessStartInfo("mono", String.Join(" ", {"""" & IO.Path.Combine(Dir, "GameServer.exe") & """", "0"}.Concat(settings))) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Servers.Add(p)
        Dim l = p.StandardOutput.ReadLine() : If l Is Nothing Then Throw New Exception(p.StandardError.ReadToEnd())
        Dim port = CInt(l.Split(":"c).Last)
        Threading.Tasks.Task.Run(Sub() p.StandardOutput.ReadToEnd())
        Return port
    End Function

    ' Answers the message boxes open in this thread's windows; gives their texts.
    Public Function AnswerBoxes(answer As DialogResult) As List(Of String)
        Dim texts As New List(Of String)
        For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            texts.Add(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
            box.DialogResult = answer
        Next
        Return texts
    End Function

    Sub Main(args As String())
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub() AnswerBoxes(DialogResult.Yes).ForEach(AddressOf Console.WriteLine)
        timer.Start()
        Global.Cynevex.My.MyProject.Application.Run(args)
    End Sub

    Friend ReadOnly Property Settings As Global.Cynevex.My.MySettings
        Get
            Return Global.Cynevex.My.MySettings.Default
        End Get
    End Property

    ' A key pressed in the window f.
    Public Function Key(f As Form, k As Keys) As Message
        Return Message.Create(f.Handle, &H100, New IntPtr(k), IntPtr.Zero)
    End Function

    ' The texts of the tray icon's balloons shown (call on the window's thread).
    Public Function Balloons() As IEnumerable(Of String)
        Return Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "BalloonWindow").Select(Function(f) f.Text).ToList()
    End Function

    ' The user moves the slider t to value.
    Public Sub Scroll(t As TrackBar, value As Integer)
        t.Value = value
        Raise(t, "OnScroll", EventArgs.Empty)
    End Sub

    ' The user types word in the word check box and presses Enter.
    Public Sub Enter(f As frmMain, word As String)
        f.txtCheck.Text = word
        Raise(f.txtCheck, "OnKeyDown", New KeyEventArgs(Keys.Enter))
    End Sub

    ' Calls a protected member (an event's On... method) as the control itself would.
    Public Sub Raise(target As Object, method As String, ParamArray args As Object())
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, args.Select(Function(a) a.GetType()).ToArray(), Nothing).Invoke(target, args)
    End Sub
End Module

' The program as it starts, on a thread of its own, shown once for all tests of the collection.
Public Class AppFixture
    Implements IDisposable

    Public Frm As frmMain
    Public Answer As DialogResult = DialogResult.OK
    Public ReadOnly Boxes As New List(Of String)
    Private ReadOnly UI As Threading.Tasks.Task

    Public Sub New()
        Harness.Init()
        Dim shown As New Threading.ManualResetEventSlim
        UI = OnUI(
            Sub()
                Dim timer As New Timer With {.Interval = 50}
                AddHandler timer.Tick,
                    Sub()
                        If Frm Is Nothing Then Frm = Application.OpenForms.OfType(Of frmMain).FirstOrDefault
                        If Frm IsNot Nothing AndAlso Frm.IsHandleCreated Then shown.Set()
                        If Frm IsNot Nothing AndAlso Frm.IsDisposed Then timer.Stop()
                        Boxes.AddRange(AnswerBoxes(Answer))
                    End Sub
                timer.Start()
                Settings.StartRoom = "home"
                Settings.Language = "fr"
                Global.Cynevex.My.MyProject.Application.Run({})
            End Sub)
        Assert.True(shown.Wait(30000), "the window did not show")
    End Sub

    ' Runs f on the window's thread.
    Public Function [Do](Of T)(f As Func(Of frmMain, T)) As T
        Return Frm.Invoke(f, Frm)
    End Function

    Public Sub [Do](a As Action(Of frmMain))
        Frm.Invoke(a, Frm)
    End Sub

    ' The command that a runs sends to the page (silverlightControlHost's title, with OOExec invoked), Nothing if none.
    Public Function Sent(a As Action(Of frmMain), Optional wait As Boolean = False) As String
        Dim scripts = Mono.WebKit.Document.Scripts
        SyncLock scripts
            scripts.Clear()
        End SyncLock
        [Do](a)
        If wait Then Until(Function() scripts.Count > 0)
        Return [Do](Function(f) If(scripts.Any(Function(s) s.Contains("OOExec")), f.Browser.Document.GetElementById("silverlightControlHost").GetAttribute("title"), Nothing))
    End Function

    ' Waits up to 10 s for done (checked on the window's thread).
    Public Sub Until(done As Func(Of Boolean))
        For i = 1 To 200
            If [Do](Function(f) done()) Then Return
            Threading.Thread.Sleep(50)
        Next
    End Sub

    ' The page's address.
    Public ReadOnly Property Url As String
        Get
            Return [Do](Function(f) f.Browser.Url.AbsoluteUri)
        End Get
    End Property

    ' Clicks the caption button as the user does.
    Public Sub Click(spec As ComponentFactory.Krypton.Toolkit.ButtonSpecAny)
        [Do](Sub(f) CType(spec.GetType().GetField("Button", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(spec), Button).PerformClick())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Do](Sub(f) f.Close())
        UI.Wait(30000)
    End Sub
End Class

<CollectionDefinition("App")>
Public Class AppCollection
    Implements ICollectionFixture(Of AppFixture)
End Class
