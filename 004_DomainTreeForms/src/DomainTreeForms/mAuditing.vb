' The last auditing error message of 002's NTFSAuditorCommon namespace; the share picker
' clears it before reading a scan profile's lists.
Namespace NTFSAuditorCommon
Public Module mAuditing
    Public gstrErrorMessage As String = String.Empty
End Module
End Namespace
