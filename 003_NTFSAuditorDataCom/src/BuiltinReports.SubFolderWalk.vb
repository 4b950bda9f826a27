' Builds folder and file permission reports for a root path, down to a chosen depth.
' FindSubFolderPermissions and FindSubFilePermissions first look up a domain controller through a
' late-bound COM object and gather credentials. They then report the root, and either hand off to
' a depth-0 processor or walk the tree level by level. The walk goes through TraverseSubFolders or
' TraverseSubFolderFiles, with CopyItems appending each new level to the accumulated list. The two
' entry points share the fields strPath, username, password, bConnected and bDlgCancel, and
' SetReportsRichTextInfo reports progress to either rich text boxes or plain text boxes. Most
' failures are written to the log with WriteToLog instead of being rethrown, so callers continue
' with whatever partial lists were built.
Imports ReportsCommon
Imports ReportsCommon.ConnectionConstants
Imports NTFSAuditorCommon
Imports System.IO
Imports System
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Threading
Imports Microsoft.Win32.Registry
Imports Microsoft.Win32.RegistryKey
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Math
Imports System.Delegate
Imports System.DirectoryServices
Partial Public Class BuiltinReports
    Private username As String
    Private password As String
    ''' <summary>
    ''' Root path of the report currently running; both Find methods set it first and compare each
    ''' enumerated item against it so the root is not reported twice.
    ''' </summary>
    Private strPath As String
    Private ConManager As NTFSAuditorCommon.ConnectionManager
    Private rtReportCurrentFolderName As System.Windows.Forms.RichTextBox
    Private rtReportSubFolderName As System.Windows.Forms.RichTextBox
    Private tbReportCurrentFolderName As System.Windows.Forms.TextBox
    Private tbReportSubFolderName As System.Windows.Forms.TextBox
    ''' <summary>
    ''' In non-interactive runs this holds the HasRights result rather than a dialog outcome.
    ''' </summary>
    Private bDlgCancel As Boolean
    ''' <summary>
    ''' SetReportsRichTextInfo updates the plain text boxes when this is "N" and the rich text boxes
    ''' for any other value; it is separate from the IsInteractive check used by the Find methods.
    ''' </summary>
    Private interactiveMode As String
    Private reportParameters() As Object
    Private bConnected As Boolean

    ''' <summary>
    ''' Breadth-first walk that returns the root followed by each level's subfolders, in level
    ''' order. Example with scanDepth 2, where root R holds A and B and A holds A1: level 1 gives
    ''' [A,B] and the result [R,A,B], level 2 gives [A1] and the result [R,A,B,A1]. If scanDepth is
    ''' 0 or less the result is [R]. If an exception occurs, retListFolders is not assigned, so the
    ''' caller keeps its previous list.
    ''' </summary>
    Private Sub TraverseSubFolders(ByVal strFolderPath As String, ByVal scanDepth As Long, ByRef retListFolders As List(Of String))
        Dim currentListFolders As New List(Of String)
        Dim lastListFolders As New List(Of String)
        Dim workingListFolders As List(Of String)

        Try
            currentListFolders.Add(strFolderPath)
            ' On the first pass lastListFolders is the same list as currentListFolders; this is
            ' harmless because new items are appended only after the inner loop finishes
            ' enumerating.
            lastListFolders = currentListFolders

            For i As Integer = 0 To scanDepth - 1
                workingListFolders = New List(Of String)
                For Each strCurrentFolder As String In lastListFolders
                    subCollectFolders(strCurrentFolder, workingListFolders)
                Next

                CopyItems(workingListFolders, currentListFolders)
                ' Only the level just found is expanded next, so no folder is enumerated twice.
                lastListFolders = workingListFolders
            Next
            retListFolders = currentListFolders

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseSubFolders")
        End Try
    End Sub

    ''' <summary>
    ''' Unbounded version of the level walk: it keeps expanding the newest level until a pass finds
    ''' no subfolders, so listFolders ends with the root followed by every descendant folder in
    ''' breadth-first order.
    ''' </summary>
    Private Sub CollectSubItems(ByVal strFolderPath As String, ByRef listFolders As List(Of String), _
                                        ByRef strCurrentPath As String, ByRef cancel As Boolean)
        Dim retDirectories As New List(Of String)
        Dim toRetList As New List(Of String)
        Dim EnumFolder As String

        Try
            listFolders.Add(strFolderPath)
            retDirectories.Add(strFolderPath)

            Do
                ' Cleared each pass so toRetList holds only the current level's results, which the
                ' Loop While test relies on to stop.
                toRetList.Clear()

                For Each EnumFolder In retDirectories
                    CollectFolders(EnumFolder, toRetList, strCurrentPath, cancel)
                Next
                'copy first list to return list of folders
                CopyItems(toRetList, listFolders)

                ' retDirectories is replaced only after the For Each over it has finished, since
                ' changing a list while enumerating it would throw.
                retDirectories.Clear()
                'put in the retDirectories list the previous paths found oneach eumeration
                CopyItems(toRetList, retDirectories)
            Loop While toRetList.Count <> 0

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CollectSubItems")
        End Try
    End Sub

    ''' <summary>
    ''' Appends the immediate subdirectories of one path to listFolders; an empty path adds nothing.
    ''' </summary>
    Private Sub CollectFolders(ByVal strFolderPath As String, ByRef listFolders As List(Of String), _
                               ByRef strCurrentPath As String, ByRef cancel As Boolean)
        Dim strFolder As String

        ' With On Error, a failure partway through leaves any folders already added in the list
        ' and only logs the error.
        On Error GoTo ShowError

        If strFolderPath <> "" Then
            For Each strFolder In NetworkHost.GetDirectories(strFolderPath)
                listFolders.Add(strFolder)
            Next
        End If

        ' Stops successful runs from falling through into the logging handler.
        Exit Sub

ShowError:
        WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CollectFolders")
    End Sub

    ''' <summary>
    ''' Appends source to destination in order. destination is a reference type, so the caller's
    ''' list changes even though it is passed ByVal; on failure, items copied so far stay.
    ''' </summary>
    Private Sub CopyItems(ByVal source As List(Of String), ByVal destination As List(Of String))
        Try
            For i As Integer = 0 To source.Count - 1
                destination.Add(source(i))
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "Copyitems")
        End Try
    End Sub

    ''' <summary>
    ''' File-level report: resolves the domain controller, obtains credentials, reports the root,
    ''' then reports every folder and file found down to scanDepth levels, or hands the root to
    ''' ProcessDirectoryWithFile when scanDepth is 0.
    ''' </summary>
    Private Sub FindSubFilePermissions(ByVal domain As String, _
                                            ByVal strFolderPath As String, _
                                            ByVal reportOption As Boolean, _
                                            ByVal scanDepth As Long, _
                                            ByVal reportKind As Boolean, _
                                            ByVal serverName As String)
        Dim bSucceeded As Boolean
        Dim listTargetFolder As New List(Of String)
        Dim bfoundDC As Boolean = False
        Dim wmiObject As Object = Nothing
        Dim conInfoObject As Object = Nothing
        Dim loginStatus As Object
        Dim objError As Object = Nothing
        Dim strServerPath As String = String.Empty
        Dim conStatus As ConMGRConnectionStatus
        Dim folderObject As Object
        Dim conObject As Object
        Dim strFile As String

        Try

            strPath = strFolderPath
            SetReportsRichTextInfo("", "", "Finding domain Controller.Please wait")
            If Not String.IsNullOrEmpty(serverName) Then

                folderObject = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")
                folderObject.WndHandle = 0
                folderObject.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log")
                folderObject.DBFileName = CurrentPath("Reports")

                Dim splitdomainName() As String = serverName.Split("\")
                If splitdomainName.Length > 0 Then
                End If
                AssignedDomainName = serverName
                username = String.Empty
                password = String.Empty


                ' Late-bound COM call expected to fill AssignedDomainController.
                folderObject.GetDCName(serverName, domain, AssignedDomainController)

                folderObject = Nothing
                ' Removes every double-backslash pair and surrounding spaces, so "\\dc" becomes
                ' "dc".
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim
            End If
            ' Unlike the folder report, this check also runs when serverName is empty, so the
            ' warning is logged whenever no controller was assigned.
            If AssignedDomainController = "" Then
                WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "FindSubFilePermissions")
            End If


            conStatus = ConMGRConnectionStatus.ConMGRConnectionStatusNotConnected
            ' Set before connecting so ConnectToComputer treats the controller as already located.
            bfoundDC = True
            ' Interactive runs first try stored domain credentials. Only when the user lacks
            ' rights and no credentials were found do they fall back to the connection manager and
            ' a WMI connection to root\cimv2, skipped when the login was cancelled.
            If Me.IsInteractive = "Y" Then
                If Not String.IsNullOrEmpty(AssignedDomainName) Then
                    ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, username, password)
                End If

                If HasRights() = False And String.IsNullOrEmpty(username) = True And String.IsNullOrEmpty(password) = True Then
                    loginStatus = Me.ConManager.GetConnectionStatus(AssignedDomainName)
                    conObject = Nothing
                    If Me.ConManager.GetConnectionObject(AssignedDomainName, conObject) = True Then
                        Me.username = conObject.GetInfo(ConMGRProperty.ConMGRPropertyUserName)
                        Me.password = conObject.GetInfo(ConMGRProperty.ConMGRPropertyPassword)
                        conObject = Nothing
                    End If
                    If Not loginStatus = ConMGRProperty.ConMGRPropertyLoginCanceled Then
                        Me.bConnected = ConnectToComputer(Me.ConManager, Me.AssignedDomainName, Me.AssignedDomainController, _
                                                          "root\cimv2", _
                                                          Me.username, Me.password, wmiObject, bfoundDC, _
                                                          Me.MainWindowHandle, conStatus, bSucceeded, objError)

                        ' After a successful connection the credentials are read again, because
                        ' the connection step may have gathered new ones.
                        If bSucceeded Then
                            If Me.ConManager.GetConnectionObject(AssignedDomainName, conInfoObject) = True Then
                                Me.username = conInfoObject.GetInfo(ConMGRProperty.ConMGRPropertyUserName)
                                Me.password = conInfoObject.GetInfo(ConMGRProperty.ConMGRPropertyPassword)
                                conInfoObject = Nothing
                            End If
                        End If
                    End If
                Else
                    ' Current rights or credentials already found are treated as enough, so no
                    ' connection attempt is made.
                    Me.bConnected = True
                End If
            Else
                bDlgCancel = HasRights()
            End If

            ' The root is reported first; the later loop skips it.
            SetReportsRichTextInfo(strPath, strPath)
            GetFileObjectEffectivePermission(domain, strPath, reportKind)


            If scanDepth = 0 Then
                ProcessDirectoryWithFile(strPath, domain, reportKind, reportOption)
            Else
                ' The list starts with strFolderPath itself, hence the equality check below.
                TraverseSubFolderFiles(strFolderPath, scanDepth, listTargetFolder)
                For Each strFile In listTargetFolder
                    SetReportsRichTextInfo(strPath, Path.GetFileName(strFile))
                    If Not String.Equals(strPath, strFile) Then
                        GetFileObjectEffectivePermission(domain, strFile, reportKind)
                    End If
                Next
            End If

            Exit Sub

        Catch ex As Exception
            ' Error number 5 is logged with a fixed access-denied message instead of the runtime
            ' description.
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "FindSubFilePermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FindSubFilePermissions")
            End If

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Adds one folder's immediate subdirectories, then its files; an exception keeps whatever was
    ''' added before it.
    ''' </summary>
    Private Sub CollectLevelFolderPathwithfile(ByVal strFolderPath As String, ByRef listFolders As List(Of String))
        Dim strFolder As String
        Dim strFile As String

        Try
            For Each strFolder In NetworkHost.GetDirectories(strFolderPath)
                listFolders.Add(strFolder)
            Next
            For Each strFile In NetworkHost.GetFiles(strFolderPath)
                listFolders.Add(strFile)
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CollectLevelFolderPathwithfile")

        End Try

    End Sub

    ''' <summary>
    ''' Same level-by-level walk as TraverseSubFolders, but each level also includes files. Entries
    ''' that are files are not expanded. Example with depth 1 and root R holding folder A and file
    ''' f: the result is [R,A,f]; depth 2 adds A's contents.
    ''' </summary>
    Private Sub TraverseSubFolderFiles(ByVal strFolderPath As String, ByVal scanDepth As Long, ByRef retListFolders As List(Of String))
        Dim currentListFolders As New List(Of String)
        Dim workingListFolders As New List(Of String)

        Try

            currentListFolders.Add(strFolderPath)

            ' The first level enumerates the result list itself; appending happens only after that
            ' loop ends.
            workingListFolders = currentListFolders

            For i As Integer = 0 To scanDepth - 1
                Dim strCurrentFolder As String
                Dim levellist As New List(Of String)
                For Each strCurrentFolder In workingListFolders
                    ' Files collected at the previous level cannot be listed, so only non-file
                    ' entries are expanded.
                    If Not NetworkHost.FileExists(strCurrentFolder) Then
                        CollectLevelFolderPathwithfile(strCurrentFolder, levellist)
                    End If
                Next
                CopyItems(levellist, currentListFolders)
                workingListFolders = levellist
            Next
            retListFolders = currentListFolders
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseSubFolderFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Folder-level counterpart of FindSubFilePermissions with the same credential flow. It reports
    ''' folders only, and hands the root to ProcessDirectory when scanDepth is 0.
    ''' </summary>
    Private Sub FindSubFolderPermissions(ByVal domain As String, _
                                                ByVal strFolderPath As String, _
                                                ByVal reportOption As Boolean, _
                                                ByVal scanDepth As Long, _
                                                ByVal reportKind As Boolean, _
                                                ByVal serverName As String)
        Dim bSucceeded As Boolean
        Dim bfoundDC As Boolean = False
        Dim bStopprocessing As Boolean = False
        Dim strServerPath As String = String.Empty
        Dim conStatus As ConMGRConnectionStatus
        Dim conInfoObject As Object = Nothing
        Dim wmiObject As Object = Nothing
        Dim listFolders As New List(Of String)
        Dim loginStatus As Object
        Dim objError As Object = Nothing
        Dim folderObject As Object
        Dim conObject As Object
        Dim strFolder As String

        Try

            strPath = strFolderPath

            SetReportsRichTextInfo("", "", "Finding domain controller.Please wait")
            If Not String.IsNullOrEmpty(serverName) Then
                folderObject = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")
                folderObject.WndHandle = 0
                folderObject.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log")
                folderObject.DBFileName = CurrentPath("Reports")

                ' For serverName "xa\b" the first segment "xa" loses its first character, giving
                ' "a". A leading backslash makes that segment empty, so strServerPath stays empty.
                Dim splitdomainName() As String = serverName.Split("\")

                If splitdomainName.Length > 0 Then
                    If Not String.IsNullOrEmpty(splitdomainName(0)) Then
                        strServerPath = splitdomainName(0).Remove(0, 1)
                    End If
                End If
                AssignedDomainName = serverName
                username = String.Empty
                password = String.Empty

                folderObject.GetDCName(serverName, domain, AssignedDomainController)

                folderObject = Nothing
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim
                ' Here the missing-controller warning is logged only when a serverName was
                ' supplied.
                If AssignedDomainController = "" Then
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "FindSubFolderPermissions")
                End If
            End If
            conStatus = ConMGRConnectionStatus.ConMGRConnectionStatusNotConnected

            bfoundDC = True

            If Me.IsInteractive = "Y" Then
                If Not String.IsNullOrEmpty(AssignedDomainName) Then
                    ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, username, password)
                End If

                If HasRights() = False And String.IsNullOrEmpty(username) = True And String.IsNullOrEmpty(password) = True Then
                    loginStatus = Me.ConManager.GetConnectionStatus(AssignedDomainName)
                    conObject = Nothing
                    If Me.ConManager.GetConnectionObject(AssignedDomainName, conObject) = True Then
                        Me.username = conObject.GetInfo(ConMGRProperty.ConMGRPropertyUserName)
                        Me.password = conObject.GetInfo(ConMGRProperty.ConMGRPropertyPassword)
                        conObject = Nothing
                    End If
                    If Not loginStatus = ConMGRProperty.ConMGRPropertyLoginCanceled Then
                        Me.bConnected = ConnectToComputer(Me.ConManager, Me.AssignedDomainName, Me.AssignedDomainController, "root\cimv2", Me.username, Me.password, wmiObject, bfoundDC, Me.MainWindowHandle, conStatus, bSucceeded, objError)

                        If bSucceeded Then
                            If ConManager.GetConnectionObject(AssignedDomainName, conInfoObject) = True Then
                                Me.username = conInfoObject.GetInfo(ConMGRProperty.ConMGRPropertyUserName)
                                Me.password = conInfoObject.GetInfo(ConMGRProperty.ConMGRPropertyPassword)
                                conInfoObject = Nothing
                            End If
                        End If
                    End If
                Else
                    Me.bConnected = True
                End If
            Else
                bDlgCancel = Me.HasRights
            End If
            SetReportsRichTextInfo(strPath, strPath)

            GetFolderObjectEffectivePermission(domain, strPath, reportKind)

            If scanDepth = 0 Then
                ProcessDirectory(reportOption, strPath, domain, reportKind)
            Else
                ' listFolders begins with the root, so the comparison below avoids reporting it
                ' twice.
                TraverseSubFolders(strFolderPath, scanDepth, listFolders)
                For Each strFolder In listFolders
                    ' Only the last path segment is shown as the current item; the root stays in
                    ' the folder line.
                    SetReportsRichTextInfo(strPath, Path.GetFileName(strFolder))
                    If Not String.Equals(strFolder, strPath) Then
                        GetFolderObjectEffectivePermission(domain, strFolder, reportKind)
                    End If
                Next
            End If
            Exit Sub

        Catch ex As Exception
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "FindSubFolderPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FindSubFolderPermissions")
            End If

        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Shows progress in whichever pair of boxes interactiveMode selects, and only when both boxes
    ''' in that pair exist. A non-empty CustomDescription replaces only the current-folder line and
    ''' leaves the item line unchanged.
    ''' </summary>
    Private Function SetReportsRichTextInfo(ByVal strPath As String, ByVal currentitem As String, Optional ByVal CustomDescription As String = "") As Boolean


        If Me.interactiveMode <> "N" Then
            If rtReportCurrentFolderName IsNot Nothing Then
                If rtReportSubFolderName IsNot Nothing Then
                    If CustomDescription <> "" Then
                        rtReportCurrentFolderName.Text = CustomDescription

                    Else

                        ' The box is cleared before the new text is written.
                        rtReportCurrentFolderName.Text = ""
                        rtReportCurrentFolderName.Text = "Current folder: " & strPath
                        rtReportSubFolderName.Text = ""
                        rtReportSubFolderName.Text = "Currently processing: " & currentitem
                    End If
                End If
            End If
        Else
            If tbReportCurrentFolderName IsNot Nothing Then
                If tbReportSubFolderName IsNot Nothing Then
                    If CustomDescription <> "" Then
                        tbReportCurrentFolderName.Text = CustomDescription

                    Else

                        tbReportCurrentFolderName.Text = ""
                        tbReportCurrentFolderName.Text = "Current folder: " & strPath
                        tbReportSubFolderName.Text = ""
                        tbReportSubFolderName.Text = "Currently processing: " & currentitem
                    End If

                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Passes the description to objProcessingDlg.
    ''' </summary>
    Private Function SetReportDescription(ByVal desc As String, ByVal currentfolder As String) As Boolean
        objProcessingDlg.SetReportDescription(desc)
    End Function
    ''' <summary>
    ''' Returns True only when subFolder differs from parFolder (ignoring case) and every access
    ''' rule on it, explicit or inherited, is inherited. Equal paths, an empty rule list, any
    ''' explicit rule or an error all give False. Example: rules [inherited, inherited] give True,
    ''' while [inherited, explicit] gives False.
    ''' </summary>
    Private Function CheckISEqualAcl(ByVal parFolder As String, ByVal subFolder As String) As Boolean
        Dim resultAcl As System.Security.AccessControl.AuthorizationRuleCollection
        Dim subdirSecurity As System.Security.AccessControl.DirectorySecurity = Nothing
        resultAcl = Nothing
        Dim bACLSet As Boolean = False
        Try

            If Not String.Equals(parFolder, subFolder, StringComparison.InvariantCultureIgnoreCase) Then
                subdirSecurity = NetworkHost.GetDirectorySecurity(subFolder)

                ' Rules are keyed by SecurityIdentifier, so no account-name lookup is needed.
                resultAcl = subdirSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
                For Each objAcl As System.Security.AccessControl.FileSystemAccessRule In resultAcl
                    If objAcl.IsInherited = True Then
                        bACLSet = True
                    Else
                        bACLSet = False
                        ' Exit Function still runs the Finally block, and the result is the
                        ' function's own unassigned return value, which is False.
                        Exit Function
                    End If
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckISEqualACl")


        Finally
            subdirSecurity = Nothing
            resultAcl = Nothing
        End Try
        Return bACLSet
    End Function
End Class
