' Stand-in for Windows' process names: under Mono a .NET program runs as "mono-sgen", so
' Process.GetProcessesByName("NTFSSecurityAuditor") finds nothing. GetProcessesByName gives .NET's
' answer plus, on a machine with /proc, the processes whose command line runs <name>.exe.
Namespace My
Public Module RunningPrograms
    ''' <summary>The processes whose command line (its words, read from /proc) fits; none without /proc.</summary>
    Public Function ProcessesWhere(ByVal fits As Func(Of String(), Boolean)) As List(Of System.Diagnostics.Process)
        Dim found As New List(Of System.Diagnostics.Process)
        If Not System.IO.Directory.Exists("/proc") Then Return found
        For Each p As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses()
            Try
                If fits(System.IO.File.ReadAllText("/proc/" & p.Id & "/cmdline").Split(Chr(0))) Then found.Add(p)
            Catch ex As System.IO.IOException
            Catch ex As UnauthorizedAccessException
            End Try
        Next
        Return found
    End Function

    Public Function GetProcessesByName(ByVal processName As String) As System.Diagnostics.Process()
        Dim found As New List(Of System.Diagnostics.Process)(System.Diagnostics.Process.GetProcessesByName(processName))
        found.AddRange(ProcessesWhere(Function(args) args.Skip(1).Any(Function(a) String.Equals(System.IO.Path.GetFileName(a), processName & ".exe", StringComparison.OrdinalIgnoreCase))))
        Return found.ToArray()
    End Function
End Module
End Namespace
