' Stand-in for WMI's System.Management, which Mono does not implement: answers the two queries
' the program makes (Win32_processor, Win32_BaseBoard) from this machine's /proc and /sys.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text.RegularExpressions

Public Class ManagementObjectSearcher
    Private ReadOnly className As String

    Public Sub New(ByVal queryString As String)
        ' Only the class name after FROM is kept; a WHERE clause or property list in the query is
        ' ignored, while WMI applies both.
        className = Regex.Match(queryString, "from\s+(\w+)", RegexOptions.IgnoreCase).Groups(1).Value.ToLowerInvariant()
    End Sub

    Public Function [Get]() As ManagementObjectCollection
        Dim found As New ManagementObjectCollection()
        ' Any other class gives an empty collection here, while WMI throws a ManagementException
        ' for a class it does not know.
        Select Case className
            Case "win32_processor"
                found.Add(New ManagementObject("ProcessorID", ProcessorSignature()))
            Case "win32_baseboard"
                found.Add(New ManagementObject("SerialNumber", If(ReadFirst("/sys/class/dmi/id/board_serial"), ReadFirst("/etc/machine-id"))))
        End Select
        Return found
    End Function

    ' The CPUID signature (family, model, stepping) of the first processor, in hex as WMI gives it.
    Private Shared Function ProcessorSignature() As String
        Dim cpuinfo As String = File.ReadAllText("/proc/cpuinfo")
        Dim family As Integer = CpuField(cpuinfo, "cpu family")
        Dim model As Integer = CpuField(cpuinfo, "model")
        Dim stepping As Integer = CpuField(cpuinfo, "stepping")
        Dim signature As Integer = stepping Or ((model And &HF) << 4) Or (Math.Min(family, 15) << 8) Or ((model >> 4) << 16) Or (Math.Max(family - 15, 0) << 20)
        Return signature.ToString("X8")
    End Function

    Private Shared Function CpuField(ByVal cpuinfo As String, ByVal name As String) As Integer
        Dim m As Match = Regex.Match(cpuinfo, "^" & name & "\s*:\s*(\d+)", RegexOptions.Multiline)
        Return If(m.Success, Integer.Parse(m.Groups(1).Value), 0)
    End Function

    Private Shared Function ReadFirst(ByVal path As String) As String
        Try
            Dim text As String = File.ReadAllText(path).Trim()
            Return If(text = "", Nothing, text)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return Nothing
        End Try
    End Function
End Class

Public Class ManagementObjectCollection
    Inherits List(Of ManagementObject)
End Class

Public Class ManagementObject
    Private ReadOnly properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal name As String, ByVal value As Object)
        properties(name) = value
    End Sub

    Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
        Get
            Return properties(propertyName)
        End Get
    End Property
End Class
