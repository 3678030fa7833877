''' <summary>
''' Does the Silverlight host's part for EvdaLio through the stand-in: the page's address gives the
''' query string, the plug-in creates App and raises its Startup. Prints what the start did, or the
''' hidden string where it stopped.
''' </summary>
Module HostExample
    Sub Main(ByVal args As String())
        Dim query As String = If(args.Length > 0, args(0), "o=1&g=150")
        HtmlPage.Document.DocumentUri = New Uri("http://127.0.0.1/EvdaLio.html?" & query)
        Console.WriteLine("Query string: " & query)
        Dim application As App = Nothing
        Try
            application = New App()
            application.RaiseStartup(New StartupEventArgs())
            Console.WriteLine("Started.")
        Catch ex As Exception
            Dim where As String = If(TypeOf ex Is TypeInitializationException, " in the type initializer of " & CType(ex, TypeInitializationException).TypeName, "")
            Dim inner As Exception = ex
            Do While inner.InnerException IsNot Nothing
                inner = inner.InnerException
            Loop
            Console.WriteLine("The start stopped" & where & ": " & inner.Message)
        End Try
        Console.WriteLine("HasQueryOverrides = " & App.HasQueryOverrides)
        Console.WriteLine("ShowHints = " & App.ShowHints)
        Console.WriteLine("ScaleFactor = " & App.ScaleFactor)
        Console.WriteLine("Difficulty = " & App.Difficulty)
        Console.WriteLine("RootVisual = " & If(application Is Nothing OrElse application.RootVisual Is Nothing, "(none)", application.RootVisual.GetType().FullName))
    End Sub
End Module
