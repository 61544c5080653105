' Stand-in for the framework's System.Management (WMI), whose queries Mono does not implement:
' only "SELECT CommandLine FROM Win32_Process WHERE ProcessID=<pid>", answered from the command
' line Linux keeps in /proc/<pid>/cmdline, each argument in double quotes as Windows programs
' are started.
Namespace System.Management
    Public Class ManagementObjectSearcher
        Implements IDisposable
        Private ReadOnly query As String

        Public Sub New(queryString As String)
            query = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim found As New ManagementObjectCollection
            Dim m = Text.RegularExpressions.Regex.Match(query, "SELECT\s+CommandLine\s+FROM\s+Win32_Process\s+WHERE\s+ProcessID\s*=\s*(\d+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New NotSupportedException(query)
            Dim f As String = "/proc/" & m.Groups(1).Value & "/cmdline"
            If File.Exists(f) Then
                Dim args = File.ReadAllText(f).TrimEnd(ChrW(0)).Split(ChrW(0))
                found.Add(New ManagementObject("CommandLine", """" & String.Join(""" """, args) & """"))
            End If
            Return found
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementObject
        Private ReadOnly props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(name As String, value As Object)
            props(name) = value
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Return props(propertyName)
            End Get
        End Property
    End Class
End Namespace
