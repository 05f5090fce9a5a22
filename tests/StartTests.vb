' STPAGE's start: the screen size and start count, and the licence and trial decision.
Public Class StartTests
    Inherits ProgramTest

    <Fact>
    Public Sub StartRecordsScreenAndCountAndOpensPanelWithinTrial()
        ' With the key removed, the page itself must write H, W and C.
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\MireDor\System Help", False)
        SetTrialStart(3)

        Dim page As STPAGE = StartPage()

        Assert.Equal(ScreenSize.Height, Registry.GetValue(SystemHelp, "H", Nothing))
        Assert.Equal(ScreenSize.Width, Registry.GetValue(SystemHelp, "W", Nothing))
        Assert.True(CInt(Registry.GetValue(SystemHelp, "C", 0)) >= 1)
        Assert.NotNull(ShownPanel())
        ' Within the trial no activation program is started, so its log stays empty.
        Assert.Equal("", ReadLog("activation.log"))
    End Sub

    <Fact>
    Public Sub FirstRunStartsActivationAndOpensPanel()
        SetTrialStart(Nothing)

        StartPage()

        Assert.Equal("new", ReadState("actst.P CELL"))
        Assert.True(WaitFor(Function() ReadLog("activation.log").Contains("actst.P CELL: new")))
        Assert.NotNull(ShownPanel())
    End Sub

    <Theory>
    <InlineData(11)>
    <InlineData(-5)>
    Public Sub TrialOverStartsActivationAndCloses(ByVal daysBack As Integer)
        ' Both a start 11 days back and one 5 days ahead count as the trial being over.
        SetTrialStart(daysBack)

        Dim page As STPAGE = StartPage()

        Assert.Equal("t", ReadState("actst.P CELL"))
        Assert.True(WaitFor(Function() ReadLog("activation.log").Contains("actst.P CELL: t")))
        Assert.True(page.IsDisposed)
        Assert.Null(ShownPanel())
    End Sub

    ' The system id comes from the System.Management stand-in; an empty one would match an absent code.
    <Theory>
    <InlineData(Nothing)>
    <InlineData("QUJDRA==")>
    Public Sub AbsentOrWrongLicenceCodeIsRefused(ByVal code As String)
        ' CreateSubKey opens the key or creates it, and DeleteValue with False does not throw when
        ' licode is already absent.
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\MireDor\easys")
        If code Is Nothing Then key.DeleteValue("licode", False) Else key.SetValue("licode", code)
        SetTrialStart(3)

        Dim page As STPAGE = StartPage()

        Assert.NotEqual("", page.sysuid.Text)
        Assert.NotEqual("sysuid", page.sysuid.Text)
        Assert.Equal("gft", ReadState("rty.P CELL"))
        Assert.NotEqual("ok", page.ok.Text)
    End Sub
End Class
