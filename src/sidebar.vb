' Provides a small always-on-top panel near the bottom-right of the primary screen that runs
' Windows shutdown, restart, log-off and hibernate commands and opens a settings window. The panel
' has two states: parked, 20 pixels in from the right edge at 0.1 opacity, and shown, 380 pixels
' in at 0.94 opacity. Mouse events and the trleav timer move it between these states. Values under
' the current user's SOFTWARE\MireDor\System Help registry key hold "C", read at load, and the
' screen size "W" and "H", written by regsettingsfordiamention and read by mousemove_bar_display.
' Most handlers use On Error Resume Next, so a failing step is skipped and the next one runs.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Public Class sidebar
    ''' <summary>
    ''' The primary-screen size is captured once when the form is created, and every position is
    ''' computed from it, so a later resolution change is not reflected.
    ''' </summary>
    Private wds As Integer = Screen.PrimaryScreen.Bounds.Width
    Private hd As Integer = Screen.PrimaryScreen.Bounds.Height

    Dim st As New Settings()

    <DllImport("user32.dll", EntryPoint:="ExitWindowsEx")> _
    Public Shared Function ExitWindowsEx(ByVal operationFlag As Integer, ByVal operationReason As Integer) As Integer
    End Function

    Private Sub sidebar_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        On Error Resume Next

        Me.ShowInTaskbar = False
        Me.TopMost = True

        ' Both keys are opened writable and created if missing, so the read of "C" below always
        ' has a key to read from.
        Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\MireDor", True)
        If reg Is Nothing Then
            reg = Registry.CurrentUser.CreateSubKey("SOFTWARE\MireDor", CType(-1, RegistryKeyPermissionCheck))
        End If
        Dim reg_app As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\MireDor\System Help", True)
        If reg_app Is Nothing Then
            reg_app = Registry.CurrentUser.CreateSubKey("SOFTWARE\MireDor\System Help")
        End If
        Dim count As String = CStr(reg_app.GetValue("C"))
        reg_app.Close()
        reg.Close()
        Dim startCount As Integer = Convert.ToInt32(count)

        ' A "C" value above 6 starts the panel parked. A missing or unreadable value leaves
        ' startCount at 0, so the panel opens fully shown with trleav armed.
        If startCount > 6 Then
            ' Example: on a 1920x1080 screen, the parked panel sits at Left 1900 and Top 930, and
            ' the shown panel at Left 1540.
            Me.Left = wds - 20
            Me.Top = hd - 150
            Me.Opacity = 0.1

        Else
            Me.Opacity = 0.94
            Me.Left = wds - 380
            Me.Top = hd - 150
            ' trleav disables itself on its first Tick, so it parks the panel at most once after
            ' start-up, and only if the cursor is not over it.
            Me.trleav.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' "H" and "W" are written only when "H" is absent, so the first call records the screen size
    ''' and later calls keep the stored values. Only that first call makes the panel fully
    ''' transparent.
    ''' </summary>
    Public Sub regsettingsfordiamention()

        On Error Resume Next


        Dim W As Integer = Me.Width
        Dim H As Integer = Me.Height

        Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\MireDor", True)
        If reg Is Nothing Then
            reg = Registry.CurrentUser.CreateSubKey("SOFTWARE\MireDor", CType(-1, RegistryKeyPermissionCheck))
        End If
        Dim reg_app As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\MireDor\System Help", True)
        If reg_app Is Nothing Then
            reg_app = Registry.CurrentUser.CreateSubKey("SOFTWARE\MireDor\System Help")
        End If

        If reg_app.GetValue("H", Nothing) Is Nothing Then
            reg_app.SetValue("H", hd)
            reg_app.SetValue("W", wds)
            Me.Opacity = 0

        End If
        reg_app.Close()
        reg.Close()

    End Sub


#Region " Privates Methods"
    ''' <summary>
    ''' Each power button first calls mouseleav to park the panel, then launches the Windows
    ''' shutdown command; "-t 00" means no delay.
    ''' </summary>
    Private Sub ptbx_shudown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ptbx_shudown.Click
        mouseleav()
        Call Shell("shutdown -s -t 00", AppWinStyle.MinimizedFocus)
    End Sub

    Private Sub ptbxrestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ptbxrestart.Click

        mouseleav()


        Call Shell("shutdown -r -t 00", AppWinStyle.MinimizedFocus)
    End Sub

    Private Sub ptbxlogoff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ptbxlogoff.Click
        On Error Resume Next

        mouseleav()

        ' End terminates this application right after log-off is launched.
        Call Shell("Shutdown /l", AppWinStyle.MinimizedFocus)
        End

    End Sub

    Private Sub ptbxhibernet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ptbxhibernet.Click
        mouseleav()
        On Error Resume Next
        Call Shell("Shutdown /h", AppWinStyle.MinimizedFocus)

    End Sub

    Private Sub ptbxsettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ptbxsettings.Click

        On Error Resume Next

        ' Only one Settings window may exist; if one is already open, the click does nothing.
        If Application.OpenForms.OfType(Of Settings)().Any() Then

            Return

        End If

        Dim st As Settings = New Settings()
        st.Show()

    End Sub


    Private Sub sidebar_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseMove

        mousemove_bar_display()

    End Sub

    Public Sub mousemove_bar_display()

        On Error Resume Next

        ' If the key is missing, reg_app is Nothing and the reads fail. Both sizes then stay 0,
        ' the rectangle is empty, and the Else branch parks the panel.
        Dim reg_app As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\MireDor\System Help", True)
        Dim storedWidth As Integer = Convert.ToInt32(reg_app.GetValue("W"))
        Dim storedHeight As Integer = Convert.ToInt32(reg_app.GetValue("H"))

        reg_app.Close()

        ' The rectangle starts at the screen origin. With the full primary-screen size stored, any
        ' cursor position on that screen counts as inside and shows the panel.
        Dim rec As New Rectangle(0, 0, storedWidth, storedHeight)
        If rec.Contains(Cursor.Position) Then
            Me.TopMost = True
            Me.Opacity = 0.94
            Me.Left = wds - 380
            Me.Top = hd - 150

        Else
            mouseleav()

        End If

    End Sub

    ''' <summary>
    ''' Parks the panel only when the cursor is outside the form's current bounds, so calling it
    ''' while hovering leaves the panel shown.
    ''' </summary>
    Public Sub mouseleav()

        On Error Resume Next

        Dim boundes As Rectangle = Me.Bounds
        If Not boundes.Contains(MousePosition) Then
            Me.Left = wds - 20
            Me.Top = hd - 150
            Me.Opacity = 0.1


        End If

    End Sub

    Private Sub sidebar_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.MouseLeave


        On Error Resume Next
        Dim page As STPAGE
        If Application.OpenForms.OfType(Of STPAGE)().Any() Then

            page = New STPAGE()
            page.Dispose()

        End If

        ' While a Settings window is open, leaving the panel does not park it.
        If Application.OpenForms.OfType(Of Settings)().Any() Then

            Return

        End If
        Dim boundes As Rectangle = Me.Bounds
        If Not boundes.Contains(MousePosition) Then
            Me.Left = wds - 20
            Me.Top = hd - 150
            Me.Opacity = 0.1


        End If
    End Sub

    Private Sub sidebar_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.MouseEnter

        ' Entering makes the panel invisible until a MouseMove calls mousemove_bar_display, which
        ' restores 0.94 opacity.
        Me.Opacity = 0

    End Sub

    Private Sub trleav_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trleav.Tick

        mouseleav()
        trleav.Enabled = False

    End Sub

    Private Sub Easyshutdown_BalloonTipClicked(ByVal sender As Object, ByVal e As EventArgs) Handles Easyshutdown.BalloonTipClicked
        On Error Resume Next

        ' Clicking the tray icon or its balloon hides the icon and brings the panel back; Label5
        ' does the reverse.
        Easyshutdown.Visible = False
        Me.Visible = True

    End Sub

    Private Sub Easyshutdown_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Easyshutdown.MouseClick
        On Error Resume Next

        Easyshutdown.Visible = False
        Me.Visible = True

    End Sub

    Private Sub Easyshutdown_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Easyshutdown.MouseDoubleClick

    End Sub

    Private Sub Label5_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label5.Click
        On Error Resume Next
        ' Hides the panel into the tray icon and shows a balloon so the user can still find the
        ' application.
        Me.Visible = False
        Easyshutdown.Visible = True

        Easyshutdown.BalloonTipText = "I am still here"
        Easyshutdown.BalloonTipTitle = "Easy Shutdown Pro"
        Easyshutdown.ShowBalloonTip(0)
    End Sub

    Private Sub sidebar_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus


    End Sub

#End Region

End Class
