' The rules the jobs rest on: version comparison, the volume's sign for mute, the definition's cut and
' bound, a room address that isn't the room's, a word too short to check.
<Collection("App")>
Public Class RuleTests
    Private ReadOnly App As AppFixture

    Public Sub New(app As AppFixture)
        Me.App = app
    End Sub

    <Theory>
    <InlineData("1.0.1", "1.0.0.0", True)>
    <InlineData("1.1.0", "1.0.99", True)>
    <InlineData("2.0.0", "1.99.99", True)>
    <InlineData("1.0.0", "1.0.0.0", False)>
    <InlineData("0.9.9", "1.0.0", False)>
    Public Sub Version_IsNewerByMajorThenMinorThenBuild(offered As String, own As String, newer As Boolean)
        ' VersionToNum is private, so it is called through reflection on the live form; 1.1.0
        ' beats 1.0.99, so minor outranks build, and 1.0.0 is not newer than 1.0.0.0.
        Dim num = Function(v As String) CInt(GetType(frmMain).GetMethod("VersionToNum", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(App.Frm, {v}))
        Assert.Equal(newer, num(offered) > num(own))
    End Sub

    <Fact>
    Public Sub Mute_SendsTheVolumeNegated_OrMinus101AtVolumeZero()
        App.Do(Sub(f) f.SetSoundFromClient(-40))
        App.Do(Sub(f) f.LoadSalle("salon1"))
        ' A volume of -40 means muted at 40, and the room address carries the -40.
        Assert.Contains("&vol=-40&", App.Url)
        App.Do(Sub(f) f.SetSoundFromClient(-101))
        Assert.Equal(0, Settings.Volume)
        App.Do(Sub(f) f.LoadSalle("salon1"))
        ' Muted at volume 0 the address carries -101, since a negated 0 could not signal the mute.
        Assert.Contains("&vol=-101&", App.Url)
        App.Do(Sub(f) f.GoHome())
        ' The home page gets the plain volume, 0, at the end of its address.
        Assert.EndsWith("&vol=0", App.Url)
        App.Do(Sub(f) f.SetSoundFromClient(100))
    End Sub

    <Fact>
    Public Sub Definition_IsCutBeforeTheComment_800CharactersOrMoreGiveMinusOne()
        App.Do(Sub(f) f.RoomEntered("fr"))
        ' The reply's parts are split on the ¤ separator.
        Dim sent = App.Sent(Sub(f) f.GetDef("limite"), True).Split("¤"c)
        Assert.Equal({"GetDef", "limite"}, sent.Take(2))
        ' The definition is kept at 799 characters, under the 800 bound, and ends before the
        ' comment.
        Assert.Equal(799, sent(2).Length)
        Assert.EndsWith("un droit.", sent(2))
        ' This definition reaches the bound, so -1 is sent in its place.
        Assert.Equal("GetDef¤borne¤-1", App.Sent(Sub(f) f.GetDef("borne"), True))
    End Sub

    <Fact>
    Public Sub RoomAddressNotTheRooms_ShowsTheRoomErrorAndGoesHome()
        App.Boxes.Clear()
        App.Do(Sub(f) f.LoadSalle("nosuchroom"))
        Assert.Equal({Settings.ErreurSalle(0)}, App.Boxes)
        ' After the error the window is back on the French home page.
        Assert.Matches("^file://.*/Cynevex-fr\.html\?oo=1&autostart=False&", App.Url)
        ' the home page shown after the error asks for no player count
        Assert.Null(App.Sent(Sub(f) f.ShowBrowser()))
    End Sub

    <Fact>
    Public Sub WordCheck_OneLetterSendsNothing()
        App.Do(Sub(f) f.RoomEntered("fr"))
        ' A single letter sends nothing, while two letters are sent lowercased.
        Assert.Null(App.Sent(Sub(f) Enter(f, "a")))
        Assert.Equal("CheckWord¤ab", App.Sent(Sub(f) Enter(f, "Ab")))
    End Sub
End Class
