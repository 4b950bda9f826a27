' Stand-in for the Windows programs the shutdown step starts: MsiExec.exe (Windows Installer,
' removes the product) and control.exe (Control Panel's Add/Remove programs). Neither exists
' here, so Start only logs the command line that would run, to the console and to
' <temp>/UninstallWizard-WindowsInstaller.log.
Namespace My
Public Module WindowsInstaller
    Public ReadOnly LogPath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "UninstallWizard-WindowsInstaller.log")

    Public Sub Start(ByVal fileName As String, ByVal arguments As String)
        Dim line As String = Now.ToString("s") & " would run: " & fileName & " " & arguments
        Console.WriteLine(line)
        System.IO.File.AppendAllText(LogPath, line & Environment.NewLine)
    End Sub
End Module
End Namespace
