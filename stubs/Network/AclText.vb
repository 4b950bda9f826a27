' Shared helpers of the network collectors: status and error rows, the error log, and
' the text a report shows for an access control entry read from the network file's SDDL.
Imports System.IO
Imports System.Security.AccessControl
Imports WindowsNetwork

Friend Module CollectorCommon

    ''' <summary>Appends a line to the caller's error log (ErrorLogFileName).</summary>
    Friend Sub LogError(ByVal logFile As String, ByVal number As Integer, ByVal message As String, ByVal source As String)
        If String.IsNullOrEmpty(logFile) Then Return
        Try
            File.AppendAllText(logFile.Replace("\"c, Path.DirectorySeparatorChar), Now & vbTab & number & vbTab & message & vbTab & source & Environment.NewLine)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>The status row that tells the caller a collection for a source is done ("D").</summary>
    Friend Sub WriteStatus(ByVal sink As RowSink, ByVal src As String, ByVal reportName As String)
        sink.Add("tblStatus", "Src", src, "ReportName", reportName, "ReportStatus", "D", "ReportDate", CStr(Now))
    End Sub

    Friend Sub WriteError(ByVal sink As RowSink, ByVal src As String, ByVal reportName As String, ByVal number As Integer, ByVal item As String, ByVal message As String)
        sink.Add("tblError", "Src", src, "ReportName", reportName, "ErrorNumber", number, "ErrorItemName", item, "ErrorMessage", message)
    End Sub

    ''' <summary>Values of a list argument (array, collection or one string), empty entries left out.</summary>
    Friend Function Items(ByVal list As Object) As List(Of String)
        Dim result As New List(Of String)
        If list Is Nothing OrElse TypeOf list Is DBNull Then Return result
        If TypeOf list Is String Then
            If CStr(list).Trim() <> "" Then result.Add(CStr(list).Trim())
            Return result
        End If
        For Each o As Object In CType(list, IEnumerable)
            If o IsNot Nothing AndAlso Not TypeOf o Is DBNull AndAlso CStr(o).Trim() <> "" Then result.Add(CStr(o).Trim())
        Next
        Return result
    End Function

    ''' <summary>"Full Control", "Modify", "Read & Execute", "Read", "Write" or "Special Permissions" for an access mask.</summary>
    Friend Function RightsText(ByVal mask As Integer) As String
        Dim r As FileSystemRights = CType(mask, FileSystemRights)
        If (mask And &H10000000) <> 0 OrElse (r And FileSystemRights.FullControl) = FileSystemRights.FullControl Then Return "Full Control"
        If (r And FileSystemRights.Modify) = FileSystemRights.Modify Then Return "Modify"
        If (r And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute OrElse (mask And &H20000000) <> 0 Then Return "Read & Execute"
        If (r And FileSystemRights.Read) = FileSystemRights.Read OrElse (mask And &H80000000) <> 0 Then Return "Read"
        If (r And FileSystemRights.Write) = FileSystemRights.Write OrElse (mask And &H40000000) <> 0 Then Return "Write"
        Return "Special Permissions"
    End Function

    ''' <summary>The "Apply To" text of Windows' security dialog for an ACE's inheritance flags.</summary>
    Friend Function ApplyToText(ByVal flags As AceFlags, ByVal isFolder As Boolean) As String
        If Not isFolder Then Return "This object only"
        Dim ci As Boolean = (flags And AceFlags.ContainerInherit) <> 0
        Dim oi As Boolean = (flags And AceFlags.ObjectInherit) <> 0
        Dim io As Boolean = (flags And AceFlags.InheritOnly) <> 0
        If ci AndAlso oi Then Return If(io, "Subfolders and files only", "This folder, subfolders and files")
        If ci Then Return If(io, "Subfolders only", "This folder and subfolders")
        If oi Then Return If(io, "Files only", "This folder and files")
        Return "This folder only"
    End Function

    ''' <summary>One row per ACE of a descriptor: account, rights text, inherited, apply to, deny, SID.</summary>
    Friend Function AceRows(ByVal sddl As String, ByVal isFolder As Boolean) As List(Of String())
        Dim rows As New List(Of String())
        If sddl = "" Then Return rows
        Dim sd As New RawSecurityDescriptor(sddl)
        If sd.DiscretionaryAcl Is Nothing Then Return rows
        For Each ace As GenericAce In sd.DiscretionaryAcl
            Dim qa As QualifiedAce = TryCast(ace, QualifiedAce)
            If qa Is Nothing Then Continue For
            Dim sid As String = qa.SecurityIdentifier.Value
            Dim rights As String = RightsText(qa.AccessMask)
            If qa.AceQualifier = AceQualifier.AccessDenied Then rights = "Deny " & rights
            rows.Add(New String() {NetworkHost.SidDisplayName(sid), rights, If(qa.IsInherited, "Yes", "No"), ApplyToText(qa.AceFlags, isFolder), If(qa.AceQualifier = AceQualifier.AccessDenied, "Deny", "Allow"), sid})
        Next
        Return rows
    End Function

    ''' <summary>Owner of a descriptor as "AUTHORITY\name".</summary>
    Friend Function OwnerOf(ByVal sddl As String) As String
        If sddl = "" Then Return ""
        Dim sd As New RawSecurityDescriptor(sddl)
        If sd.Owner Is Nothing Then Return ""
        Return NetworkHost.SidDisplayName(sd.Owner.Value)
    End Function

End Module
