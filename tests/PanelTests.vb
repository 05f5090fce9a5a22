' The panel's buttons, tray icon and placement, through sidebar's own handlers as the form wires them.
Public Class PanelTests
    Inherits ProgramTest

    ''' <summary>
    ''' Writes the start count C and the stored screen height and width before sidebar is created,
    ''' so the panel starts with the given count on this screen.
    ''' </summary>
    Private Function OpenPanel(ByVal count As Integer) As sidebar
        Registry.SetValue(SystemHelp, "C", count)
        Registry.SetValue(SystemHelp, "H", ScreenSize.Height)
        Registry.SetValue(SystemHelp, "W", ScreenSize.Width)
        ' The pointer goes to the top-left corner, away from the panel at the right edge, so it
        ' cannot hold the panel shown.
        Cursor.Position = Point.Empty
        Dim panel As New sidebar()
        panel.Show()
        Return panel
    End Function

    Private Sub AssertParked(ByVal panel As sidebar)
        ' Parked leaves a 20-pixel strip at the right edge, 150 pixels above the bottom; a
        ' 1920x1080 screen gives (1900, 930).
        Assert.Equal(New Point(ScreenSize.Width - 20, ScreenSize.Height - 150), panel.Location)
        Assert.Equal(0.1, panel.Opacity, 2)
    End Sub

    Private Sub AssertShown(ByVal panel As sidebar)
        ' Shown, the panel sits 380 pixels from the right edge; a 1920x1080 screen gives (1540,
        ' 930).
        Assert.Equal(New Point(ScreenSize.Width - 380, ScreenSize.Height - 150), panel.Location)
        Assert.Equal(0.94, panel.Opacity, 2)
    End Sub

    <Fact>
    Public Sub PowerPicturesSendTheirCommands()
        Dim panel As sidebar = OpenPanel(7)

        ClickOn(panel, "ptbx_shudown")
        ClickOn(panel, "ptbxrestart")
        ClickOn(panel, "ptbxhibernet")

        ' The commands may be logged in any order. An ordinal sort puts "Shutdown /h" first,
        ' because capital S sorts before lowercase s, then "-r" before "-s".
        Assert.True(WaitFor(Function() ReadLog("shutdown.log").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length = 3))
        Dim lines As String() = ReadLog("shutdown.log").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({"Shutdown /h", "shutdown -r -t 00", "shutdown -s -t 00"}, lines.OrderBy(Function(line) line, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub LogOffSendsItsCommandAndEndsTheProgram()
        ' Runs LogOffChild from this test assembly in its own mono process, so when the program
        ' ends its process, the test runner survives.
        Dim child As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(LogOffChild).Assembly.Location & """") With {.UseShellExecute = False})

        Assert.True(child.WaitForExit(30000))
        ' An exit code of 0 shows the click ended the child; 3 would mean the click returned and
        ' Environment.Exit(3) ran.
        Assert.Equal(0, child.ExitCode)
        ' The log must hold exactly one command followed by a single LF.
        Assert.True(WaitFor(Function() ReadLog("shutdown.log") = "Shutdown /l" & vbLf))
    End Sub

    <Fact>
    Public Sub SettingsOpensOneWindow()
        Dim panel As sidebar = OpenPanel(7)

        ClickOn(panel, "ptbxsettings")
        ' The second click must not open a second visible Settings window.
        ClickOn(panel, "ptbxsettings")

        Assert.Equal(1, Application.OpenForms.OfType(Of Settings)().Count(Function(window) window.Visible))
    End Sub

    <Fact>
    Public Sub XHidesToTrayAndIconOrBalloonBringsPanelBack()
        Dim panel As sidebar = OpenPanel(7)

        ' Label5 is the X that hides the panel, leaving the tray icon and its balloon.
        ClickOn(panel, "Label5")
        Assert.False(panel.Visible)
        Assert.True(panel.Easyshutdown.Visible)
        Assert.Equal("I am still here", panel.Easyshutdown.BalloonTipText)
        ' A single left click on the tray icon at (0, 0).
        Raise(panel.Easyshutdown, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.True(panel.Visible)
        Assert.False(panel.Easyshutdown.Visible)

        ClickOn(panel, "Label5")
        Raise(panel.Easyshutdown, "OnBalloonTipClicked", EventArgs.Empty)
        Assert.True(panel.Visible)
        Assert.False(panel.Easyshutdown.Visible)
    End Sub

    <Fact>
    Public Sub PanelStartsParkedAfterSixStarts()
        ' With a count of 7, above six starts, the panel opens parked at once.
        AssertParked(OpenPanel(7))
    End Sub

    <Fact>
    Public Sub PanelStartsShownThenTimerParksIt()
        Dim panel As sidebar = OpenPanel(6)

        AssertShown(panel)
        ' The timer turning itself off marks that it has fired and parked the panel; this allows
        ' up to 5 seconds.
        Assert.True(WaitFor(Function() Not panel.trleav.Enabled, 5000))
        AssertParked(panel)
    End Sub

    <Fact>
    Public Sub PointerShowsPanelAndLeavingParksItUnlessSettingsIsOpen()
        Dim panel As sidebar = OpenPanel(7)

        ' A move to (10, 10) inside the panel brings it out; leaving parks it again.
        Raise(panel, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 10, 10, 0))
        AssertShown(panel)
        Raise(panel, "OnMouseLeave", EventArgs.Empty)
        AssertParked(panel)

        Raise(panel, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 10, 10, 0))
        ' With Settings open, leaving the panel must keep it shown.
        ClickOn(panel, "ptbxsettings")
        Raise(panel, "OnMouseLeave", EventArgs.Empty)
        AssertShown(panel)
    End Sub
End Class
