' Stand-in for the maker's Pelvera.Win32 library (not served by any registry), written from its
' callers in 002: Computer.Name is this machine's name.
Namespace Pelvera.Win32.WindowsManagement

    Public NotInheritable Class Computer

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Name() As String
            Get
                Return Environment.MachineName
            End Get
        End Property
    End Class

End Namespace

' Stand-in for the maker's Pelvera.Office.Common.DataStorage (007's CleanupView): the two back
' ends, with the values of ADConnectionManager.BackEndDatabase (0 = local files, 1 = SQL Server).
Namespace Pelvera.Office.Common

    Public Enum DataStorage
        MSAccess = 0
        MSSQLServer = 1
    End Enum

End Namespace
