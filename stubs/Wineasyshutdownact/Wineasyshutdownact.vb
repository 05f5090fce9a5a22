' Stand-in for the activation program that the panel starts on its first run and when the trial is
' over: activates nothing and writes no licence. It reports that it was started and the state left
' in actst.P CELL, appended to the file that ACTIVATION_LOG names, else printed.
Imports System.IO

Module Wineasyshutdownact
    Sub Main()
        Dim state As String = File.ReadAllText("C:\ProgramData\MireDor\easys\loc\actst.P CELL")
        Dim report As String = "Wineasyshutdownact started, actst.P CELL: " & state
        Dim log As String = Environment.GetEnvironmentVariable("ACTIVATION_LOG")
        If String.IsNullOrEmpty(log) Then Console.WriteLine(report) Else File.AppendAllText(log, report & Environment.NewLine)
    End Sub
End Module
