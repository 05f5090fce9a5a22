Imports System.Data.SqlClient
Imports System.Reflection

' Shared by every test: refuses to run unless stubs/ is first on PATH, works in a fresh folder that
' holds the installer's C:\ProgramData\MireDor\easys\loc, and runs the SQL Server stand-in there.
Public Class ProgramFixture
    Implements IDisposable

    Private ReadOnly server As Process

    Public Sub New()
        Dim first As String = Environment.GetEnvironmentVariable("PATH").Split(":"c)(0).TrimEnd("/"c)
        If Path.GetFileName(first) <> "stubs" OrElse Not File.Exists(Path.Combine(first, "shutdown")) Then
            Throw New InvalidOperationException("The tests run only with stubs/ first on PATH.")
        End If
        Directory.CreateDirectory(Path.Combine(Folder, "C:/ProgramData/MireDor/easys/loc"))
        Directory.SetCurrentDirectory(Folder)
        Environment.SetEnvironmentVariable("SHUTDOWN_LOG", Path.Combine(Folder, "shutdown.log"))
        Environment.SetEnvironmentVariable("ACTIVATION_LOG", Path.Combine(Folder, "activation.log"))
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"
        server = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}SqlServer.exe"" ""{0}activation.sql"" activation.db", bin)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        server.StandardOutput.ReadLine()
    End Sub

    Public Shared ReadOnly Property Folder As String = Path.Combine(Path.GetTempPath(), "WinEasyShutDownPro.Tests." & Process.GetCurrentProcess().Id)

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(Folder, True)
    End Sub
End Class

<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of ProgramFixture)
End Class

' Each test starts with no form open and empty logs, and closes what it opened.
<Collection("Program")>
Public MustInherit Class ProgramTest
    Implements IDisposable

    Protected Const SystemHelp As String = "HKEY_CURRENT_USER\SOFTWARE\MireDor\System Help"
    Protected Const Easys As String = "HKEY_LOCAL_MACHINE\Software\MireDor\easys"
    Protected ReadOnly ScreenSize As Rectangle = Screen.PrimaryScreen.Bounds

    Protected Sub New()
        For Each log As String In {"shutdown.log", "activation.log"}
            File.WriteAllText(Path.Combine(ProgramFixture.Folder, log), "")
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Dispose()
        Next
    End Sub

    Protected Shared Function ReadLog(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(ProgramFixture.Folder, name))
    End Function

    Protected Shared Function ReadState(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(ProgramFixture.Folder, "C:/ProgramData/MireDor/easys/loc", name)).TrimStart(ChrW(&HFEFF))
    End Function

    ' The trial's start, as rege stores it, so many days back from today; Nothing removes it.
    Protected Shared Sub SetTrialStart(ByVal daysBack As Integer?)
        If daysBack.HasValue Then
            Registry.SetValue(Easys, "lic", CStr(Date.Today.AddDays(-daysBack.Value)))
        Else
            Registry.LocalMachine.CreateSubKey("Software\MireDor\easys").DeleteValue("lic", False)
        End If
    End Sub

    ' Runs the windows' messages until the condition holds or the time is up.
    Protected Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 10000) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While Not condition()
            If watch.ElapsedMilliseconds > milliseconds Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return True
    End Function

    ' Loads STPAGE as the program does, by showing it. Where Load disposes the page, Mono's Show then
    ' raises ObjectDisposedException, as it does at the program's start.
    Protected Shared Function StartPage() As STPAGE
        Dim page As New STPAGE()
        Try
            page.Show()
        Catch ex As ObjectDisposedException When page.IsDisposed
        End Try
        Application.DoEvents()
        Return page
    End Function

    Protected Shared Function ShownPanel() As sidebar
        Return Application.OpenForms.OfType(Of sidebar)().FirstOrDefault(Function(panel) panel.Visible)
    End Function

    ' Raises an event through the method that the control itself raises it with (OnClick, ...).
    Public Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal args As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(target, {args})
    End Sub

    Public Shared Sub ClickOn(ByVal panel As Form, ByVal control As String)
        Raise(panel.Controls(control), "OnClick", EventArgs.Empty)
    End Sub

    ' Runs a statement on the activation database through the SQL Server stand-in, with the values
    ' as its parameters @p0, @p1, ...
    Protected Shared Function Sql(ByVal statement As String, ByVal ParamArray values As String()) As Object
        Using conn As New SqlConnection("Data Source=127.0.0.1,1533;User ID=test;Password=test"), command As New SqlCommand(statement, conn)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            conn.Open()
            Return command.ExecuteScalar()
        End Using
    End Function
End Class

' Run by the Log off test as a child process: End must end this process, never the test runner.
Module LogOffChild
    Sub Main()
        Dim panel As New sidebar()
        panel.Show()
        ProgramTest.ClickOn(panel, "ptbxlogoff")
        Environment.Exit(3)
    End Sub
End Module
