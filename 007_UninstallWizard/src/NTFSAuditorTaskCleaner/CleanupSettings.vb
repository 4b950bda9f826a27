' Holds four on/off cleanup and uninstall choices, all False when constructed.
Namespace NTFSAuditorTaskCleaner
Public Class CleanupSettings
    Public CleanupScheduleTasks As Boolean
    Public CleanupStoredProfiles As Boolean
    Public CleanupWorkerFiles As Boolean
    Public UninstallProduct As Boolean

    Public Sub New()
        CleanupScheduleTasks = False
        CleanupStoredProfiles = False
        CleanupWorkerFiles = False
        UninstallProduct = False

    End Sub
End Class

End Namespace
