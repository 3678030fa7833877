' The jobs' shared state (App's options, the page, Placement's board) is process-wide, so the tests
' run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job from its start, as the host or the program reaches it: what runs, and the hidden
''' string where it stops.
''' </summary>
Public Class JobTests

    ''' <summary>The exception at the bottom: the hidden string's NotSupportedException.</summary>
    Friend Shared Function StopOf(ByVal a As Action) As Exception
        Dim ex As Exception = Record.Exception(a)
        Assert.NotNull(ex)
        Do While ex.InnerException IsNot Nothing
            ex = ex.InnerException
        Loop
        Return ex
    End Function

    ''' <summary>
    ''' The host sets the page's address, creates App and raises Startup; the start stops on the
    ''' settings' first key, before any root visual is set.
    ''' </summary>
    <Fact>
    Public Sub StartStopsOnTheSettingsKey()
        HtmlPage.Document.DocumentUri = New Uri("http://127.0.0.1/EvdaLio.html?o=1&g=150")
        Dim application As New App()
        Dim ex As Exception = StopOf(Sub() application.RaiseStartup(New StartupEventArgs()))
        Assert.IsType(Of NotSupportedException)(ex)
        Assert.Contains("-2087662150", ex.Message)
        Assert.Null(application.RootVisual)
    End Sub

    ''' <summary>
    ''' An error the application leaves unhandled is marked handled and thrown in the page's
    ''' script, its double quotes made single and its line breaks made &lt;br/&gt;.
    ''' </summary>
    <Fact>
    Public Sub UnhandledErrorGoesToThePage()
        Dim script As String = Nothing
        HtmlPage.ScriptHost = Function(code, args)
                                  script = code
                                  Return Nothing
                              End Function
        Try
            Dim application As New App()
            Dim e = application.RaiseUnhandledException(New Exception("word ""x""" & vbCrLf & "next"))
            Assert.True(e.Handled)
            Assert.Equal("throw new Error(""Unhandled Error in Silverlight Application word 'x'<br/>next"");", script)
        Finally
            HtmlPage.ScriptHost = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Where the other jobs stop, from the entry the program uses: the hidden string's id.
    ''' </summary>
    <Theory>
    <InlineData("Table", -2087662150)>
    <InlineData("Placement.ToString", -2087662295)>
    <InlineData("Chevalet", -2087662150)>
    <InlineData("Tchat", -2087659035)>
    <InlineData("Joueur", -2087661448)>
    <InlineData("Aide", -2087659035)>
    <InlineData("Options", -2087662150)>
    <InlineData("OptionsTable", -2087662150)>
    <InlineData("OptionsUI", -2087662150)>
    <InlineData("AppSettings", -2087662150)>
    <InlineData("AlphabetTable", -2087659035)>
    <InlineData("Lobby", -2087662150)>
    <InlineData("CanFormWithBlanks", -2087659035)>
    <InlineData("BuildCombinationTable", -2087662150)>
    Public Sub JobStopsOnItsHiddenString(ByVal entry As String, ByVal id As Integer)
        Dim start As Action
        Select Case entry
            Case "Table" : start = Sub() GC.KeepAlive(New Table())
            Case "Placement.ToString" : start = Sub() Call New Placement("chat", 6, 3, True).ToString()
            Case "Chevalet" : start = Sub() GC.KeepAlive(New Chevalet())
            Case "Tchat" : start = Sub() GC.KeepAlive(New Tchat())
            Case "Joueur" : start = Sub() GC.KeepAlive(New Joueur())
            Case "Aide" : start = Sub() GC.KeepAlive(New Aide("gid32"))
            Case "Options" : start = Sub() GC.KeepAlive(New Options(True))
            Case "OptionsTable" : start = Sub() GC.KeepAlive(New OptionsTable())
            Case "OptionsUI" : start = Sub() GC.KeepAlive(New OptionsUI())
            Case "AppSettings" : start = Sub() AppSettings.GetOrAddSetting("key", 1)
            Case "AlphabetTable" : start = Sub() GC.KeepAlive(New AlphabetTable("fr"))
            Case "Lobby" : start = Sub() GC.KeepAlive(New Lobby())
            Case "CanFormWithBlanks"
                AnagramSolver.BaseLetters = "act"
                start = Sub() AnagramSolver.CanFormWithBlanks("cat", 0)
            Case Else : start = Sub() Placement.BuildCombinationTable()
        End Select
        Dim ex As Exception = StopOf(start)
        Assert.IsType(Of NotSupportedException)(ex)
        Assert.Contains(CStr(id), ex.Message)
    End Sub

    ''' <summary>
    ''' The chat's smiley patterns, shared by every chat, are set up before any chat exists.
    ''' </summary>
    <Fact>
    Public Sub SmileyPatternsAreSetUp()
        Tchat.InitializePatterns()
    End Sub

    ''' <summary>
    ''' A player's word list: each word carries the hand cursor (it can be clicked for its
    ''' definition), a separator carries none.
    ''' </summary>
    <Fact>
    Public Sub WordListMarksWordsClickable()
        Dim list As New WordList()
        list.AddWord("chat")
        list.AddSeparator()
        Assert.Equal(System.Windows.Input.Cursors.Hand, list(0).Curs)
        Assert.Equal("chat", list(0).ToString())
        Assert.Null(list(1).Curs)
    End Sub

    ''' <summary>
    ''' The robot's move, as WordGrid.RunSearch joins it: the rack's word is fitted in the
    ''' centre row, placed, its rack letters taken, scored, and given the edge bonus; placements sort
    ''' highest score first.
    ''' </summary>
    <Fact>
    Public Sub RobotMoveIsFittedPlacedAndScored()
        RuleTests.NewBoard()
        AnagramSolver.BaseLetters = "achtxyz"
        Placement.RackText = "chatxyz"
        Placement.BingoBonus = 50
        Dim fits = AnagramSolver.FindWordPlacements(New String(" "c, 13), "chat")
        Assert.Equal(10, fits.Count)
        Dim moves As New List(Of Placement)
        For Each fit As String In {fits(0), fits(3)}
            Dim p As New Placement("chat", 6, fit.Length - fit.TrimStart().Length, True)
            p.LettreDuRackDuMot()
            p.ComputeBaseScore()
            p.TryClaimBingo()
            moves.Add(p)
        Next
        moves.Sort()
        Assert.Equal({54, 4}, moves.Select(Function(p) p.Score))
        Assert.Equal("xyz", moves(0).RemainingRack)
        Assert.Equal(4, moves(0).TilesUsed)
        Assert.True(moves(0).IsBingo)
    End Sub

End Class
