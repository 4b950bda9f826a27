' Shared helpers for the domain tree forms. They cover several jobs: appending error lines to a
' text log, connecting to WMI, checking host names, filling domain nodes of a TreeView with their
' computers, loading and editing scan profiles through ScanProfile, reading saved user and share
' profiles, wildcard searching of a grid, and creating or probing SQL Server databases. Most
' database helpers test ADConnectionManager.BackEndDatabase before every open and again before
' every close, so each connection is released by the routine that matches the backend that opened
' it. Failures inside a helper are written through WriteToLogFile and usually come back to the
' caller as False, an empty collection or a default value rather than as an exception.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSAuditorCommon
Imports NTFSAuditorDomainScanner

Namespace DomainTreeForms
Public Module DomainScanFunctions


#Region "Constants Declaration"
    Private Const MDB_CREATION_FAIL_MSG As String = "Unable to create profile database."
    ''' <summary>
    ''' Passed as the version argument to every ScanProfile.Initialize call in this module.
    ''' </summary>
    Public Const PRODUCT_VERSION_NUMBER As String = "2.0"
    ''' <summary>
    ''' Text of the placeholder entry that LoadSavedProfiles always puts at index 0 of the profile
    ''' combo, so real profiles start at index 1.
    ''' </summary>
    Public Const NO_SCAN_PROFILE_APPLIED As String = "--Select a Profile--"
    ''' <summary>
    ''' Item value stored with the placeholder entry, distinct from the item data of 0 that
    ''' LoadSavedProfiles gives to real profiles.
    ''' </summary>
    Public Const INVALID_SCAN_PROFILE_IETM As Short = -1
    ''' <summary>
    ''' Written as the module part of the "module-function" column in every log line produced here.
    ''' </summary>
    Private Const MODULE_NAME As String = "mfunctions-DomainScanner"
#End Region

    Public isReportCancelled As Boolean

    ''' <summary>
    ''' Passes the window handle straight to User32.LockWindowUpdate and returns its result
    ''' unchanged.
    ''' </summary>
    Public Function LockWindowUpdate(ByVal hwndLock As Integer) As Integer
        ' user32 does not load here: stubs/ holds the call.
        Return User32.LockWindowUpdate(hwndLock)
    End Function

#Region "Variables Declaration"
    Private mstrErrorLogFileName As String = String.Empty
    Private mstrResourceName As String = String.Empty
    Private mintItemCount As Integer = 0
    Private mstrSelectedItem As String = String.Empty
    Private mintSelectedIndex As Integer = 0
    Private mintStatus As Integer = 0
#End Region

    ''' <summary>
    ''' Only DBNull is replaced by the default; Nothing and every other value pass through
    ''' unchanged. For example, Nvl(DBNull.Value, "N/A") gives "N/A" and Nvl(0, "N/A") gives 0. The
    ''' result is typed Object, so the caller gets either the original value or the default string.
    ''' </summary>
    Public Function Nvl(ByVal varData As Object, ByVal strDefaultValue As String) As Object
        If IsDBNull(varData) Then
            Nvl = strDefaultValue
        Else
            Nvl = varData
        End If
    End Function

    '********************************************************************
    '* Description:
    '*      Writes error entry to logfile
    '*******************************************************************
    Public Sub WriteToLogFile(ByVal strLogFilePathName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strHostName As String)
        ' A Short file number; it stays 0 until FreeFile runs, and the cleanup block relies on
        ' that.
        Dim intFileHandle As Short
        ' Any failure while logging is swallowed by the handler, so calling this routine never
        ' raises an error into the caller's own error handling.
        On Error GoTo Err_Handler
        ' An empty string is not Nothing, so an empty path still reaches FileOpen; that call fails
        ' and the error is absorbed by the handler.
        If (Not IsNothing(strLogFilePathName)) Then
            intFileHandle = FreeFile()
            ' Append mode adds to the end of an existing file and creates the file if it is
            ' missing.
            FileOpen(intFileHandle, strLogFilePathName, OpenMode.Append)
            Dim intPadding As Short = 90 - Len(strModuleName & "-" & strFunctionName)
            ' Print writes without ending the line, so the date (two-digit month, two-digit day,
            ' four-digit year, dash separated) and the time that follows share one line.
            Print(intFileHandle, New Object(0) {Support.Format(Month(Now), "0#") & "-" & Support.Format(DateAndTime.Day(Now), "0#") & "-" & Support.Format(Year(Now), "####")})
            Print(intFileHandle, New Object(0) {" " & Support.Format(Hour(Now), "0#") & ":" & Support.Format(Minute(Now), "0#") & ":" & Support.Format(Second(Now), "0#")})
            ' PrintLine finishes the entry: three spaces, then module-function, then tab-separated
            ' host name, error number and message. A Nothing host name leaves an empty column
            ' between two tabs.
            PrintLine(intFileHandle, New Object(0) {Space(3) & strModuleName & "-" & strFunctionName & vbTab & strHostName & vbTab & lngErrorNumber & vbTab & strErrorMessage})
        End If
Exit_Init:
        ' The file is closed only if a file number was taken.
        If intFileHandle Then
            FileClose(intFileHandle)
        End If
        Exit Sub
Err_Handler:
        ' Resume clears the error state and continues at the cleanup label.
        Resume Exit_Init
    End Sub

    Public Function WMIOpenObjectEx(ByVal strHostName As String, ByVal strWMINameSpace As String, ByVal strUserName As String, ByVal strPassword As String, ByRef objBindedObjectReference As Object, ByRef varErrorInfo As Object) As Boolean
        ' Resume Next lets every COM call go through, and Err.Number is inspected after each step
        ' instead.
        On Error Resume Next
        Dim lngErrorDescription As Integer, objSWbemLocator As Object, strErrorDescription As String
        Dim blnWMILoadedSuccessfully As Boolean = True, blnSucess As Boolean = True
        ' Late-bound creation of the WMI scripting locator; if it fails, objSWbemLocator stays
        ' Nothing and the whole connection block is skipped.
        objSWbemLocator = CreateObject("WbemScripting.SWbemLocator")
        If Not objSWbemLocator Is Nothing Then
            ' Err is cleared right before ConnectServer, so the checks that follow see only errors
            ' from the connect call.
            Err.Clear()
            objBindedObjectReference = objSWbemLocator.ConnectServer(strHostName, strWMINameSpace, strUserName, strPassword)
            If Err.Number = &H80041064 Then 'Credentials not allowed for a local connection - connect without them
                Err.Clear()
                ' The retry omits the host argument and passes no credentials, so it connects to
                ' the local machine with the caller's own identity.
                objBindedObjectReference = objSWbemLocator.ConnectServer(, strWMINameSpace, Nothing, Nothing)
            End If
            ' An error from either connect attempt is returned as a two-element array, error
            ' number at 0 and description at 1. On success varErrorInfo is left as the caller
            ' passed it.
            If Not Err.Number = 0 Then
                lngErrorDescription = Err.Number
                strErrorDescription = Err.Description
                varErrorInfo = New Object(1) {}
                varErrorInfo(0) = lngErrorDescription
                varErrorInfo(1) = strErrorDescription
                blnSucess = False
            End If
            ' The impersonation level is set on whatever services object came back, before the
            ' caller uses it for queries.
            If Not objBindedObjectReference Is Nothing Then
                objBindedObjectReference.Security_.ImpersonationLevel = 3
            End If
        End If
        ' Only the connection-error path sets blnSucess to False.
        WMIOpenObjectEx = blnSucess
    End Function

    '********************************************************************
    '* Description:
    '*      This function replaces ' with ''
    '* Return:
    '*      quoted string
    '*******************************************************************
    Function Quotes(ByVal varData As Object) As String
        ' Turns any value into a single-quoted SQL literal by doubling embedded apostrophes; for
        ' example O'Neil becomes 'O''Neil'. The SELECT statements in this module that filter on
        ' [Domain Name] or [Profile Name] build their WHERE clauses this way.
        Quotes = "'" & Replace(varData, "'", "''") & "'"
    End Function

    '********************************************************************
    '* Description:
    '*      Verfies if the given machine name is a valid one
    '* Return:
    '*      Boolean
    '*******************************************************************
    Public Function IsValidHostName(ByVal strHostName As String) As Boolean
        ' A valid value has exactly one backslash, not in the first or last position, and no
        ' spaces. "CORP\PC01" passes; "\PC01", "CORP\", "CORP\A\B" and "CORP PC\X" all fail.
        Dim sngI As Short, sngTemp As Short

        IsValidHostName = False
        sngTemp = 0
        If IsNothing(Trim(strHostName)) Then Exit Function

        ' Any space anywhere, including in blank input such as "   ", rejects the name here.
        sngI = InStr(strHostName, " ")
        If sngI <> 0 Then Exit Function

        sngTemp = 0
        sngTemp = InStr(strHostName, "\")
        ' An empty string has no backslash, so InStr returns 0 and the name is rejected at this
        ' step.
        If sngTemp = 0 Then Exit Function

        ' A backslash at position 1 means an empty domain part, and one at the last position means
        ' an empty host part; both are rejected.
        If sngTemp = 1 Or sngTemp = Len(strHostName) Then Exit Function

        ' The search restarts just past the first backslash, so a second backslash anywhere later
        ' rejects the name.
        sngI = InStr(sngTemp + 1, strHostName, "\")
        If sngI <> 0 Then Exit Function

        IsValidHostName = True
    End Function

    '********************************************************************
    '* Description:
    '*      acquires the ByRef reference to the tree control
    '* Parameter:
    '*      Input:                      strNodeKey  - node key
    '*      Output                      ByRef to the Tree element
    '* Return:
    '*      NONE
    '*******************************************************************
    Public Sub GetTreeNode(ByVal strNodeKey As String, ByRef objSourceTree As TreeView, ByRef NodeReference As TreeNode)
        ' With Resume Next, any failure during the lookup simply leaves NodeReference as Nothing.
        On Error Resume Next
        NodeReference = Nothing
        ' Verify if someone has passed a parameter
        If objSourceTree Is Nothing Then Exit Sub
        ' The string indexer of TreeNodeCollection searches only the root-level nodes of the tree,
        ' by key. A key that is not found there also yields Nothing.
        If Not IsNothing(Trim(strNodeKey)) Then NodeReference = objSourceTree.Nodes(strNodeKey)
    End Sub

    '********************************************************************************
    '* Procedure:   IgnoreKeyboardInputForNodeSelection
    '* Type:        Function
    '*
    '* Description: Ignore keypress events for the treeview if pressed key doesn't match
    '*              with the enumerated values specified in the case lists specified
    '*
    '* Input:       KeyCode
    '*
    '* Return:      Boolean
    '*
    '* Created:     03/30/2010
    '********************************************************************************
    Public Function IgnoreKeyboardInputForNodeSelection(ByRef KeyCode As Short) As Boolean
        Dim blnProceed As Boolean
        ' Only Enter and Space are allowed through; the function returns True (ignore the key) for
        ' every other key code and False for these two.
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Enter ' Enter
                blnProceed = True

            Case System.Windows.Forms.Keys.Space ' Spaace Bar
                blnProceed = True

            Case Else
                blnProceed = False
        End Select
        If blnProceed = False Then
            IgnoreKeyboardInputForNodeSelection = True
        Else
            IgnoreKeyboardInputForNodeSelection = False
        End If
    End Function

    '********************************************************************
    '* Description:
    '*      Return boolean status of the string
    '********************************************************************
    Public Function ISEmpty(ByVal strName As String) As Boolean
        ' Trim of Nothing yields an empty string, so Nothing, "" and whitespace-only strings all
        ' count as empty.
        If Trim(strName) = "" Then
            ISEmpty = True
        Else
            ISEmpty = False
        End If
    End Function

    '********************************************************************
    '* Description:
    '*      Creates the mdb in the specified path; returns boolean status of the
    '*      operation
    ' *******************************************************************
    Public Function CreateMDB(ByRef strDatabasePath As String, ByVal ErrorLogFileName As String) As Boolean
        ' Any failure, such as a bad path or a problem with the provider, goes to the handler, so
        ' the result stays False.
        On Error GoTo err_Handler
        Dim bSucess As Boolean = False
        Dim adOXLObject As Object
        adOXLObject = CreateObject("ADOX.Catalog")
        ' ADOX Catalog.Create builds a new Jet 4.0 database file at the given path, using a
        ' provider connection string.
        adOXLObject.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDatabasePath)
        bSucess = True
Exit_Init:
        CreateMDB = bSucess
        ' The catalog reference is released on both the success and the error path, because the
        ' handler resumes at Exit_Init.
        adOXLObject = Nothing
        Exit Function
err_Handler:
        ' Logging happens only when a log file name was supplied; Nothing is passed as the host
        ' column.
        If Not ISEmpty(ErrorLogFileName) Then WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CreateMDB", Nothing)
        Resume Exit_Init
    End Function

    '********************************************************************
    '* Description:
    'fetches computers from the ds and populates their infromation
    '*Return Value: None
    '*********************************************************************
    Friend Sub LoadComputersToTree(ByVal strDatabaseName As String, ByRef domainNode As TreeNode, ByVal mobjUtil As AuditDataUtility, ByVal tvwEnterprise As TreeView, ByVal mstrErrorLogFileName As String, ByVal strResourceName As String)

        ' Every error jumps to the handler, which logs it and resumes at Exit_Init, so the cleanup
        ' and error styling run on all paths.
        On Error GoTo err_Handler

        Dim bSucess As Boolean = False, bRecordsetSucess As Boolean
        Dim varConnection As Object = Nothing, varRecordset As Object = Nothing
        Dim strDomainName As String, strHostName As String
        Dim blnComputerFund As Boolean = False
        Dim dictComputerList As Object = Nothing
        bSucess = False
        bRecordsetSucess = False
        blnComputerFund = False


        ' A domain node is populated only while its first child is the placeholder with image key
        ' "torch". Once the placeholder has been removed, later expansions skip the work and land
        ' in the Else branch, which marks the lookup as found so no error styling is applied. The
        ' node must have at least one child, because FirstNode is read here.
        If domainNode.FirstNode.ImageKey = "torch" Then 'skip if temp node was removed
            ' enumerate all the workstations and servers
            Cursor.Current = Cursors.WaitCursor
            ' The domain name is taken from the node's Name (its key), not from its display text.
            strDomainName = domainNode.Name
            ' fetch the computer list from the ds
            If mobjUtil.GetComputerList(strDatabaseName, strDomainName) Then
                ' With the MDB backend the connection goes through mobjUtil; any other backend
                ' uses the module-level OpenDBConnectionEx.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    bSucess = mobjUtil.OpenConnection(varConnection, strDatabaseName)
                Else
                    bSucess = OpenDBConnectionEx(varConnection, strDatabaseName)
                End If
                If bSucess Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        bRecordsetSucess = mobjUtil.OpenRecordSet(varRecordset, "SELECT * FROM [tblServers] WHERE [Domain Name]=" & Quotes(strDomainName), varConnection, ScanConstants.CursorTypeEnum.adOpenForwardOnly, ScanConstants.LockTypeEnum.adLockReadOnly, ScanConstants.CursorLocationEnum.adUseServer)
                    Else
                        ' For the non-MDB backend the table name is prefixed with strResourceName;
                        ' for example, a resource "ABC" reads [ABCtblServers].
                        bRecordsetSucess = OpenRecordsetEx(varConnection, varRecordset, "SELECT * FROM [" & strResourceName & "tblServers] WHERE [Domain Name]=" & Quotes(strDomainName))
                    End If
                    If bRecordsetSucess Then
                        ' The placeholder is removed only when at least one row exists. With zero
                        ' rows it stays, so the error styling below can reuse it as the message
                        ' node.
                        If Not varRecordset.EOF Then
                            blnComputerFund = True
                            'fetch computers in that domain from the def
                            domainNode.FirstNode.Remove()
                        End If
                        Do While Not varRecordset.EOF
                            strHostName = varRecordset("Host Name").Value
                            ' Each computer is added with the lowercase key "domain\host",
                            ' uppercase host text, and the domain node's own image. For example,
                            ' domain "Corp" and host "pc01" give key "corp\pc01" and text "PC01".
                            domainNode.Nodes.Add(LCase(strDomainName & "\" & strHostName), UCase(strHostName), domainNode.ImageKey, domainNode.ImageKey)
                            varRecordset.MoveNext()
                        Loop
                    End If
                End If
            End If
        Else
            blnComputerFund = True
        End If
Exit_Init:
        ' Reached with blnComputerFund False when no rows came back or when any step failed. The
        ' domain node and its placeholder child are then restyled with error images and a "not
        ' found" message.
        If Not blnComputerFund Then
            domainNode.ImageKey = "domainerror"
            domainNode.SelectedImageKey = "domainerror"
            domainNode.FirstNode.Text = ("No Workstations\Servers found")
            domainNode.FirstNode.ImageKey = "computererror"
            domainNode.FirstNode.SelectedImageKey = "computererror"
        End If
        ' The same backend test as the open step chooses the matching close routine for the
        ' recordset, and again below for the connection.
        If Not varRecordset Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mobjUtil.CloseRecordset(varRecordset, True)
            Else
                CloseRecordsetEx(varRecordset)
            End If
        End If
        If Not varConnection Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mobjUtil.CloseConnection(varConnection)
            Else
                CloseDBConnectionEx(varConnection)
            End If
        End If
        If Not IsNothing(dictComputerList) Then
            dictComputerList = Nothing
        End If
        ' The wait cursor set above is always reset here, because both the normal path and the
        ' error path pass through Exit_Init.
        Cursor.Current = Cursors.Default
        Exit Sub
err_Handler:
        If Not ISEmpty(mstrErrorLogFileName) Then WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadComputersToTree", Nothing)
        Resume Exit_Init
    End Sub

    '********************************************************************
    '* Description:
    ' Gets (SELECT intProfileID,strProfileName FROM [tblScanProfiles])
    '* values and fill the array varProfiles(x) based on number of
    '* records in the table.  Sets varProfiles array's record count
    '* and returns Function True.  Returns false on error or no
    '* records, and varProfiles array does not have values.
    '*******************************************************************
    Public Function GetSavedProfiles(ByRef varProfiles As Object, ByVal mstrErrorLogFileName As String, ByVal strAppdatapath As String) As Boolean
        ' bErrorOccured actually carries the success value returned by
        ' ScanProfile.GetSavedProfiles; it stays False when Initialize fails or an error occurs.
        Dim bErrorOccured As Boolean
        On Error GoTo err_Init

        Dim objScanProfile As New ScanProfile()

        ' Initialize must succeed before the ScanProfile object is queried; it receives the
        ' app-data path, the log file name and the product version.
        If objScanProfile.Initialize(strAppdatapath, mstrErrorLogFileName, PRODUCT_VERSION_NUMBER) Then
            bErrorOccured = objScanProfile.GetSavedProfiles(varProfiles)
        End If
Exit_Init:
        GetSavedProfiles = bErrorOccured
        Exit Function
err_Init:
        ' The error is logged even when the log file name is blank; WriteToLogFile absorbs its own
        ' failure in that case.
        WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedProfiles", String.Empty)
        bErrorOccured = False
        Resume Exit_Init

    End Function

    '********************************************************************
    '* Description:
    '* Initailizes the saved profile names in the combo box
    '*********************************************************************
    Public Sub LoadSavedProfiles(ByRef objComboBox As ComboBox, ByVal mstrErrorLogFileName As String, ByVal strappdatapath As String)
        On Error GoTo err_Handler
        Dim iIndex As Short, lngRetValue As Integer
        Dim varProfiles As Object = Nothing
        Cursor.Current = Cursors.WaitCursor
        ' The combo is rebuilt from scratch each time, always starting with the placeholder item
        ' at index 0.
        objComboBox.Items.Clear()
        objComboBox.Items.Add(New ListBoxItem(NO_SCAN_PROFILE_APPLIED, INVALID_SCAN_PROFILE_IETM))
        If GetSavedProfiles(varProfiles, mstrErrorLogFileName, strappdatapath) Then
            ' Assumes GetSavedProfiles returned an array in varProfiles whenever it reported True;
            ' each entry is added in array order.
            For iIndex = 0 To UBound(varProfiles)
                lngRetValue = objComboBox.Items.Add(varProfiles(iIndex))
                ' Items.Add returns the new item's index, and that index is used to give every
                ' real profile item data of 0.
                SetItemData(objComboBox, lngRetValue, 0)
            Next
        End If
Exit_Init:
        ' After every reload, including one that failed partway, the selection is reset to index
        ' 0, which is the placeholder.
        If objComboBox.Items.Count > 0 Then objComboBox.SelectedIndex = 0
        If Not IsNothing(varProfiles) Then varProfiles = Nothing
        Cursor.Current = Cursors.Default
        Exit Sub
err_Handler:
        WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadSavedProfiles", String.Empty)
        Resume Exit_Init
    End Sub

    '********************************************************************
    '* Description:
    '* Create instance of ScanProfile class, and sets the Appdatapath
    '* property, invokes the dialog.  If it returns true and profile
    '* is created newly, display it in the CbxScanProfiles
    '*******************************************************************
    Public Function InvokeScanProfileDialog(ByRef objProfilesCombo As ComboBox, ByVal strCurrentlyAppliedProfileName As String, ByVal creationDisposition As ScanProfile.ScanProfileCreationDispositionEnum, ByRef strNewlyAppliedProfileName As String, ByVal Appdatapath As String, ByVal ErrorLogPath As String, Optional ByVal spFlags As Integer = 1) As Boolean
        Dim eDialogResult As ScanProfile.ScanProfileDialogResultEnum
        On Error GoTo err_Init

        Dim bSuccess As Boolean, varProfileInfo As Object = Nothing
        bSuccess = False
        ' The output name is cleared first, so it stays Nothing unless the dialog ends with Apply.
        strNewlyAppliedProfileName = Nothing

        ' Invoke the dialog depending on the flag
        If creationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
            eDialogResult = ShowScanProfileDialog(creationDisposition, Nothing, varProfileInfo, ErrorLogPath, Appdatapath, spFlags)
        ElseIf creationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting Then
            eDialogResult = ShowScanProfileDialog(creationDisposition, strCurrentlyAppliedProfileName, varProfileInfo, ErrorLogPath, Appdatapath, spFlags)
        End If
        If eDialogResult = ScanProfile.ScanProfileDialogResultEnum.spDialogResultApply Then
            ' The profile name is read late-bound from the object the dialog filled in through
            ' varProfileInfo.
            strNewlyAppliedProfileName = varProfileInfo.ProfileName
            bSuccess = True
        End If

        'refresh the combo box with the newly created scan profile name
        If Not objProfilesCombo Is Nothing Then
            ' Reloading the combo always resets its selection to the placeholder, so the
            ' appropriate profile is reselected afterwards.
            LoadSavedProfiles(objProfilesCombo, ErrorLogPath, Appdatapath)
            If bSuccess Then
                objProfilesCombo.Text = varProfileInfo.ProfileName
            Else
                ' When the dialog was not applied and a profile was already in use, its name is
                ' looked up in the refreshed list. If that profile is no longer listed, the
                ' selection falls back to the placeholder and the function still returns True,
                ' with strNewlyAppliedProfileName left as Nothing. If it is still listed, its name
                ' is restored.
                If Not ISEmpty(Trim(strCurrentlyAppliedProfileName)) Then
                    If Not IsItemPresentInList(objProfilesCombo, strCurrentlyAppliedProfileName) Then
                        objProfilesCombo.SelectedIndex = 0
                        bSuccess = True
                    Else
                        objProfilesCombo.Text = strCurrentlyAppliedProfileName
                    End If
                End If
            End If
        End If
Exit_Init:
        varProfileInfo = Nothing
        ' The result is set at Exit_Init, so an error caught by the handler returns whatever
        ' bSuccess held when the failure happened.
        InvokeScanProfileDialog = bSuccess
        Exit Function
err_Init:
        WriteToLogFile(ErrorLogPath, Err.Number, Err.Description, MODULE_NAME, "InvokeScanProfileDialog", String.Empty)
        Resume Exit_Init
    End Function

    '********************************************************************
    '* Description:
    '* Create instance of ScanProfile class, sets its flags and
    '* invokes the dialog; returns the result of the dialog
    '*******************************************************************
    Public Function ShowScanProfileDialog(ByVal creationDisposition As ScanProfile.ScanProfileCreationDispositionEnum, ByVal strProfileName As String, ByRef varProfileInfo As Object, ByVal ErrorLogPath As String, ByVal AppDataPath As String, Optional ByVal spFlags As Object = 1) As ScanProfile.ScanProfileDialogResultEnum
        On Error GoTo err_Init

        ' Starts as Cancel, so a failed Initialize or any caught error reports Cancel to the
        ' caller.
        Dim eDialogResult As ScanProfile.ScanProfileDialogResultEnum = ScanProfile.ScanProfileDialogResultEnum.spDialogResultCancel
        Dim objScanProfile As New ScanProfile

        If objScanProfile.Initialize(AppDataPath, ErrorLogPath, PRODUCT_VERSION_NUMBER) Then
            ' Flags must be set before InvokeDialog so the dialog sees them; spFlags is late-bound
            ' Object and defaults to 1.
            objScanProfile.Flags = spFlags
            eDialogResult = objScanProfile.InvokeDialog(creationDisposition, strProfileName, varProfileInfo)
        End If

Exit_Init:
        ShowScanProfileDialog = eDialogResult
        Exit Function
err_Init:
        WriteToLogFile(ErrorLogPath, Err.Number, Err.Description, MODULE_NAME, "ShowScanProfileDialog", String.Empty)
        Resume Exit_Init
    End Function

    ''' <summary>
    ''' Compares each item's ToString with strItem, ignoring case. SourceControl is late-bound, so
    ''' any object with an Items collection works.
    ''' </summary>
    Public Function IsItemPresentInList(ByRef SourceControl As Object, ByVal strItem As String, Optional ByRef varIndex As Object = Nothing) As Boolean
        Dim blnRetVal As Boolean = True
        Dim sngCurr As Short
        Dim i As Integer = 0
        ' When no item matches, the For loop finishes with sngCurr equal to Items.Count, one past
        ' the last index; the check below relies on this. For example, with 3 items and no match
        ' sngCurr ends at 3; with a match at index 1 it stays at 1.
        For sngCurr = i To SourceControl.Items.Count() - 1
            If UCase(SourceControl.Items(sngCurr).ToString()) = UCase(strItem) Then
                ' The index is written back only when the caller passed a non-Nothing varIndex;
                ' with the optional default of Nothing, no index is returned.
                If Not IsNothing(varIndex) Then varIndex = sngCurr
                Exit For
            End If
        Next
        ' An empty list runs no iterations, so sngCurr stays 0, which is greater than -1, and the
        ' result is False.
        If sngCurr > SourceControl.Items.Count() - 1 Then blnRetVal = False
        IsItemPresentInList = blnRetVal
    End Function

    '********************************************************************
    '* ShowBaloonTooltip - A Function to set up the ToolTip Dialog
    '********************************************************************
    Public Sub ShowBaloonTooltip(ByVal ToolTip1 As ToolTip, ByVal TipString As String, ByVal Parent As System.Windows.Forms.IWin32Window, Optional ByVal TipCaption As String = "", Optional ByRef Tipicon As System.Windows.Forms.ToolTipIcon = ToolTipIcon.None)
        ' Shows a balloon tooltip anchored to the Parent window for 10000 ms (10 seconds).
        With ToolTip1
            .ToolTipTitle = TipCaption
            .ToolTipIcon = Tipicon
            ' ShowAlways False means the tip appears only while the owning form is active.
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = System.Drawing.Color.AliceBlue
            .Show(TipString, Parent, 10000)
        End With
    End Sub

    '********************************************************************
    '* Description:
    '* Function to open OLE DB connection
    '*******************************************************************
    Public Function OpenOLEDBConnection(ByRef dbConnection As OleDb.OleDbConnection, ByVal DataSource As String) As Boolean
        Dim bSuccess As Boolean = False
        Try
            ' The Jet 4.0 provider is used. If the constructor succeeds but Open throws, the
            ' caller's dbConnection holds an unopened connection and the function returns False.
            dbConnection = New OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            bSuccess = True
        Catch exp As Exception
            bSuccess = False
        End Try
        OpenOLEDBConnection = bSuccess
    End Function

    '********************************************************************
    '* Description: Function to close OLE DB connection
    '*
    '*******************************************************************
    Public Sub CloseOLEDBConnection(ByRef dbConnection As OleDb.OleDbConnection)
        Try
            ' If the connection is open it is closed, disposed and set to Nothing. The second
            ' block then handles a connection that exists but was not open. A Nothing argument
            ' throws here, and the exception is swallowed.
            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
            If (Not dbConnection Is Nothing) Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    '******************************************************************
    ' Function Name     : GetUserSavedProfileListFromDB
    ' Description       : Get a list of saved user profile names from database
    ' Returns           : True, if list of profiles were fetched successfully, False otherwise
    '********************************************************************
    Public Function GetUserSavedProfileListFromDB(ByVal strDatabaseName As String, ByRef varListOfProfiles As List(Of String), ByVal mstrErrorLogFileName As String) As Boolean
        Dim varConnection As Object = Nothing, varRecordset As Object = Nothing
        Dim nCount As Integer, bStatus As Boolean = False, bRecordsetStatus As Boolean = False
        Dim bSucess As Boolean = False
        Try
            nCount = 0
            ' A Nothing list makes Clear throw inside the Try block, so the error is logged and
            ' the function returns False.
            varListOfProfiles.Clear()
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' For the MDB backend, ADODB connection and recordset objects are created first
                ' and then handed to the shared OpenConnection and OpenRecordSet helpers.
                varConnection = CreateObject("ADODB.Connection")
                varRecordset = CreateObject("ADODB.Recordset")
                bStatus = OpenConnection(varConnection, strDatabaseName)
            Else
                bStatus = OpenDBConnectionEx(varConnection, strDatabaseName)
            End If
            If bStatus Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The MDB backend reads [tblUserSavedProfiles]. The other backend reads a
                    ' table with the fixed prefix SCPRUSER rather than a resource name passed in
                    ' by the caller.
                    bRecordsetStatus = OpenRecordSet(varRecordset, "SELECT distinct [Profile Name] FROM [tblUserSavedProfiles] ORDER BY [Profile Name]", varConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
                Else
                    bRecordsetStatus = OpenRecordsetExWithLocation(varConnection, varRecordset, "SELECT distinct [Profile Name] FROM [SCPRUSERtblUserSavedProfiles] ORDER BY [Profile Name]", mGlob.CursorLocationEnum.adUseClient)
                End If
                If bRecordsetStatus Then
                    ' An empty result jumps to Exit_Init. The Finally block still runs on the way
                    ' out and closes the recordset and connection, and because bSucess is still
                    ' False, an empty table returns False.
                    If varRecordset.Eof Then GoTo Exit_Init
                    Do While Not varRecordset.EOF
                        ' The Contains check keeps the list free of duplicates even if the query
                        ' returned repeated names; the names stay in the query's ORDER BY order.
                        If Not varListOfProfiles.Contains(varRecordset("Profile Name").Value()) Then
                            varListOfProfiles.Add(varRecordset("Profile Name").Value())
                        End If
                        varRecordset.MoveNext()
                    Loop

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(varRecordset, True)
                    Else
                        CloseRecordsetEx(varRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(varConnection)
                Else
                    CloseDBConnectionEx(varConnection)
                End If
            End If
            ' With at least one row read, the result mirrors whether the recordset opened.
            bSucess = bRecordsetStatus
        Catch exp As Exception
            If Not ISEmpty(mstrErrorLogFileName) Then WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedProfileListFromDB", Nothing)
            bSucess = False
        Finally
            ' The result is assigned inside Finally so it is set on the exception path too, before
            ' the cleanup runs.
            GetUserSavedProfileListFromDB = bSucess
            'Release the thread level objects
            If Not varRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(varRecordset, True)
                Else
                    CloseRecordsetEx(varRecordset)
                End If
            End If
            If Not varConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(varConnection)
                Else
                    CloseDBConnectionEx(varConnection)
                End If
            End If
        End Try
Exit_Init:
        GetUserSavedProfileListFromDB = bSucess

        Exit Function


    End Function

    '****************************************************************************************************
    '* Procedure :      GetShareSavedProfileListFromDB
    '* Description :    Gets the saved share profile names from the DB
    '* Date created:    03/12/2007
    '****************************************************************************************************
    Public Function GetShareSavedProfileListFromDB(ByVal strDatabaseName As String, ByRef varListOfProfiles As List(Of String), ByVal mstrErrorLogFileName As String) As Boolean
        ' Follows the same open, read, dedupe and cleanup flow as GetUserSavedProfileListFromDB,
        ' but reads share profile names. The MDB branch passes uninitialised variables to
        ' OpenConnection without creating ADODB objects first.
        Dim varConnection As Object = Nothing, varRecordset As Object = Nothing
        Dim nCount As Integer, bStatus As Boolean = False, bRecordsetStatus As Boolean = False
        Dim bSucess As Boolean = False
        Try
            nCount = 0
            varListOfProfiles.Clear()
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                bStatus = OpenConnection(varConnection, strDatabaseName)
            Else
                bStatus = OpenDBConnectionEx(varConnection, strDatabaseName)
            End If
            If bStatus Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The MDB backend reads [tblShareSavedProfileDetails]; the other backend reads
                    ' the same table with the fixed prefix SCPRSHARE.
                    bRecordsetStatus = OpenRecordSet(varRecordset, "SELECT distinct [Profile Name] FROM [tblShareSavedProfileDetails] ORDER BY [Profile Name]", varConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
                Else
                    bRecordsetStatus = OpenRecordsetExWithLocation(varConnection, varRecordset, "SELECT distinct [Profile Name] FROM [SCPRSHAREtblShareSavedProfileDetails] ORDER BY [Profile Name]", mGlob.CursorLocationEnum.adUseClient)
                End If
                If bRecordsetStatus Then
                    ' As in the user-profile version, an empty result jumps to Exit_Init with
                    ' bSucess still False, and Finally closes the resources.
                    If varRecordset.Eof Then GoTo Exit_Init
                    Do While Not varRecordset.EOF
                        If Not varListOfProfiles.Contains(varRecordset("Profile Name").Value()) Then
                            varListOfProfiles.Add(varRecordset("Profile Name").Value())
                        End If
                        varRecordset.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(varRecordset, True)
                    Else
                        CloseRecordsetEx(varRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(varConnection)
                Else
                    CloseDBConnectionEx(varConnection)
                End If
            End If
            bSucess = bRecordsetStatus
        Catch exp As Exception
            If Not ISEmpty(mstrErrorLogFileName) Then WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedShareProfileListFromDB", Nothing)
            bSucess = False
        Finally
            GetShareSavedProfileListFromDB = bSucess
            'Release the thread level objects
            If Not varRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(varRecordset, True)
                Else
                    CloseRecordsetEx(varRecordset)
                End If
            End If
            If Not varConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(varConnection)
                Else
                    CloseDBConnectionEx(varConnection)
                End If
            End If
        End Try
Exit_Init:
        GetShareSavedProfileListFromDB = bSucess
        Exit Function
    End Function

    Public Function GetUserProfileSavedAccounts(ByVal strprofilename As String, ByVal strDatabaseName As String, ByRef varListOfProfiles As Dictionary(Of String, List(Of String)), ByVal mstrErrorLogFileName As String) As Boolean
        Dim varConnection As Object = Nothing, varRecordset As Object = Nothing
        Dim nCount As Integer, bStatus As Boolean = False, bRecordsetStatus As Boolean = False
        nCount = 0
        ' The dictionary is cleared before the Try block, so a Nothing argument raises straight to
        ' the caller instead of being logged.
        varListOfProfiles.Clear()
        GetUserProfileSavedAccounts = False
        bRecordsetStatus = False
        Dim lstAccount As List(Of String)
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                bStatus = OpenConnection(varConnection, strDatabaseName)
            Else
                bStatus = OpenDBConnectionEx(varConnection, strDatabaseName)
            End If
            If bStatus Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    bRecordsetStatus = OpenRecordSet(varRecordset, "SELECT distinct [Account Name],[Account Type],[Host Name] FROM [tblUserSavedProfileDetails] where [Profile Name]=" & Quotes(strprofilename), varConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
                Else
                    bRecordsetStatus = OpenRecordsetExWithLocation(varConnection, varRecordset, "SELECT distinct [Account Name],[Account Type],[Host Name] FROM [SCPRUSERtblUserSavedProfileDetails] where [Profile Name]=" & Quotes(strprofilename), mGlob.CursorLocationEnum.adUseClient)
                End If
                If bRecordsetStatus Then
                    Do While Not varRecordset.EOF
                        ' Entries are keyed by account name, and only the first row for each
                        ' account is kept. Its value list holds the account type at index 0 and
                        ' the host name at index 1. For example, rows (alice, User, HOST1) and
                        ' (alice, User, HOST2) keep only HOST1.
                        If Not varListOfProfiles.ContainsKey(varRecordset("Account Name").Value) Then
                            lstAccount = New List(Of String)
                            lstAccount.Add(varRecordset("Account Type").Value)
                            lstAccount.Add(varRecordset("Host Name").Value)
                            varListOfProfiles.Add(varRecordset("Account Name").Value, lstAccount)
                            lstAccount = Nothing
                        End If
                        varRecordset.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(varRecordset, True)
                    Else
                        CloseRecordsetEx(varRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(varConnection)
                Else
                    CloseDBConnectionEx(varConnection)
                End If
            End If
            ' True only when at least one account was read; a failed open and an empty result both
            ' return False.
            If varListOfProfiles.Keys.Count > 0 Then
                GetUserProfileSavedAccounts = True
            Else
                GetUserProfileSavedAccounts = False
            End If
        Catch exp As Exception
            If Not ISEmpty(mstrErrorLogFileName) Then WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedProfileListFromDB", Nothing)
        Finally
            If Not varRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(varRecordset, True)
                Else
                    CloseRecordsetEx(varRecordset)
                End If
            End If
            If Not varConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(varConnection)
                Else
                    CloseDBConnectionEx(varConnection)
                End If
            End If
        End Try
    End Function

    Public Sub GetComputerListView(ByVal strProfileName As String, ByRef lstComputerList As Dictionary(Of String, String), ByVal AppDatapath As String, ByVal ErrorLogPath As String)

        ' New Object() values are only initial contents; the ByRef calls below replace them with
        ' the lists read from the profile.
        Dim varDomainList As New Object()
        Dim colComputerList As New Object()
        Dim strColDomainName As Object
        Dim strColComputerName As String
        Dim varComputerList As Object
        Dim varEntriesRead As Object

        Try
            lstComputerList.Clear()
            ' colComputerList is passed in the varEntriesRead position; the domain list comes back
            ' in varDomainList.
            If GetDomainListForScanProfile(strProfileName, varDomainList, colComputerList, AppDatapath, ErrorLogPath) Then
                If Not varDomainList Is Nothing Then
                    For Each strColDomainName In varDomainList
                        varComputerList = New Object()
                        varEntriesRead = New Object()
                        ' The computer list for each domain is used whenever it is not Nothing,
                        ' whatever the call returned.
                        GetComputerListForScanProfile(strProfileName, strColDomainName, varComputerList, varEntriesRead, AppDatapath, ErrorLogPath)
                        If Not varComputerList Is Nothing Then
                            For Each strColComputerName In varComputerList
                                If Not lstComputerList.ContainsKey(strColDomainName & "\" & strColComputerName) Then
                                    ' Results are merged into one dictionary keyed
                                    ' "domain\computer" with the bare computer name as the value.
                                    ' For example, domain CORP with PC1 and PC2 gives keys
                                    ' "CORP\PC1" and "CORP\PC2". A key that is already present is
                                    ' skipped.
                                    lstComputerList.Add(strColDomainName & "\" & strColComputerName, strColComputerName)
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Catch exp As Exception
            WriteToLogFile(ErrorLogPath, Err.Number, Err.Description, MODULE_NAME, "GetComputerListView", String.Empty)
        End Try
    End Sub

    Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object, ByVal AppDatapath As String, ByVal ErrorLogPath As String) As Boolean
        On Error GoTo err_Init

        ' bErrorOccured carries the success value of GetProfileDomainList; it stays False when
        ' Initialize fails or an error is caught.
        Dim bErrorOccured As Boolean = False

        Dim objScanProfile As New ScanProfile()

        If objScanProfile.Initialize(AppDatapath, ErrorLogPath, PRODUCT_VERSION_NUMBER) Then
            ' The domain list and entry count are written through the ByRef arguments by
            ' ScanProfile.
            bErrorOccured = objScanProfile.GetProfileDomainList(strProfileName, varDomainList, varEntriesRead)
        End If
Exit_Init:
        objScanProfile = Nothing
        GetDomainListForScanProfile = bErrorOccured
        Exit Function
err_Init:
        WriteToLogFile(ErrorLogPath, Err.Number, Err.Description, MODULE_NAME, "GetDomainListForScanProfile", String.Empty)
        Resume Exit_Init

    End Function

    Public Function GetComputerListForScanProfile(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object, ByVal AppDatapath As String, ByVal ErrorLogPath As String) As Boolean
        On Error GoTo err_Init

        ' As in GetDomainListForScanProfile, this flag holds the success result, False on a failed
        ' Initialize or a caught error.
        Dim bErrorOccured As Boolean = False

        Dim objScanProfile As New ScanProfile()

        If objScanProfile.Initialize(AppDatapath, ErrorLogPath, PRODUCT_VERSION_NUMBER) Then
            ' Fills varComputerList and varEntriesRead for the single domain given in
            ' strDomainName.
            bErrorOccured = objScanProfile.GetProfileComputerList(strProfileName, strDomainName, varComputerList, varEntriesRead)
        End If
Exit_Init:
        objScanProfile = Nothing
        GetComputerListForScanProfile = bErrorOccured
        Exit Function
err_Init:
        WriteToLogFile(ErrorLogPath, Err.Number, Err.Description, MODULE_NAME, "GetComputerListForScanProfile", String.Empty)
        Resume Exit_Init

    End Function

    '********************************************************************
    '* Description:    Function to fetch the selected scan profile's information
    '********************************************************************
    Public Function GetSavedUserProfilesDetails(ByVal strProfileName As String, ByVal strDatabaseName As String, ByRef objEditUserProfInfo As UserProfileInfo, ByVal mstrErrorLogFileName As String) As Boolean
        ' Unlike the list readers above, this routine uses On Error GoTo, so a failure anywhere
        ' resumes at Exit_Init and returns False.
        On Error GoTo Err_Init

        Dim varConnection As Object = Nothing, varRecordset As Object = Nothing
        Dim nCount As Integer, bStatus As Boolean = False, bRecordsetStatus As Boolean = False
        Dim bSucess As Boolean = False
        nCount = 0
        bStatus = False
        bRecordsetStatus = False
        bSucess = False
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            bStatus = OpenConnection(varConnection, strDatabaseName)
        Else
            bStatus = OpenDBConnectionEx(varConnection, strDatabaseName)
        End If
        If bStatus Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                bRecordsetStatus = OpenRecordSet(varRecordset, "SELECT * FROM [tblUserSavedProfiles] where [Profile Name]=" & Quotes(strProfileName), varConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            Else
                bRecordsetStatus = OpenRecordsetExWithLocation(varConnection, varRecordset, "SELECT * FROM [SCPRUSERtblUserSavedProfiles] where [Profile Name]=" & Quotes(strProfileName), mGlob.CursorLocationEnum.adUseClient)
            End If
            If bRecordsetStatus Then
                ' Every row overwrites the same flag, mode and scan-profile properties, so the
                ' values from the last row read are the ones kept. objEditUserProfInfo and its
                ' SelectedServers dictionary must already exist; otherwise the handler runs and
                ' the result is False.
                Do While Not varRecordset.EOF
                    objEditUserProfInfo.IsGlobalGroup = varRecordset("Is GlobalGroup").value
                    objEditUserProfInfo.IsLocalGroup = varRecordset("Is LocalGroup").value
                    objEditUserProfInfo.IsUserAccount = varRecordset("Is UserAccount").value
                    ' A Profile Type of 0 maps to Server, and any other value maps to ScanProfile.
                    objEditUserProfInfo.ScanProfileMode = IIf(varRecordset("Profile Type").value = 0, UserProfileInfo.ProfileType.Server, UserProfileInfo.ProfileType.ScanProfile)
                    ' ToString turns a DBNull column into an empty string instead of failing.
                    objEditUserProfInfo.SelectedScanProfileName = varRecordset("Scan Profile Name").value.ToString()
                    ' SelectedServers holds one host per domain, and the first row for each domain
                    ' wins. For example, rows (CORP, H1), (CORP, H2) and (LAB, H3) give {CORP: H1,
                    ' LAB: H3}.
                    If Not objEditUserProfInfo.SelectedServers.ContainsKey(varRecordset("Domain Name").value) Then
                        objEditUserProfInfo.SelectedServers.Add(varRecordset("Domain Name").value, varRecordset("Host Name").value)
                    End If
                    varRecordset.MoveNext()
                Loop
                ' Set once the recordset has been opened and walked, so a profile with zero rows
                ' still returns True.
                bSucess = True
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(varRecordset, True)
                Else
                    CloseRecordsetEx(varRecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(varConnection)
            Else
                CloseDBConnectionEx(varConnection)
            End If
        End If
Exit_Init:
        ' The success path also passes through here; resources are released a second time only if
        ' the variables are still non-Nothing.
        GetSavedUserProfilesDetails = bSucess
        If Not varRecordset Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(varRecordset, True)
            Else
                CloseRecordsetEx(varRecordset)
            End If
        End If
        If Not varConnection Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(varConnection)
            Else
                CloseDBConnectionEx(varConnection)
            End If
        End If
        Exit Function
Err_Init:
        If Not ISEmpty(mstrErrorLogFileName) Then WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedProfileListFromDB", Nothing)
        bSucess = False
        Resume Exit_Init
    End Function

    Public Function GetSavedShareProfilesDetails(ByVal strProfileName As String, ByVal strDatabaseName As String, ByRef objEditUserProfInfo As ShareProfileInfo, ByVal mstrErrorLogFileName As String) As Boolean
        On Error GoTo Err_Init

        Dim varConnection As Object = Nothing, varRecordset As Object = Nothing
        Dim nCount As Integer, bStatus As Boolean = False, bRecordsetStatus As Boolean = False
        Dim bSucess As Boolean = False
        nCount = 0
        bStatus = False
        bRecordsetStatus = False
        bSucess = False
        ' Opens the connection with the routine that matches the backend, as the other profile
        ' readers do.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            bStatus = OpenConnection(varConnection, strDatabaseName)
        Else
            bStatus = OpenDBConnectionEx(varConnection, strDatabaseName)
        End If
        If bStatus Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                bRecordsetStatus = OpenRecordSet(varRecordset, "SELECT * FROM [tblShareSavedProfileDetails] where [Profile Name]=" & Quotes(strProfileName), varConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            Else
                bRecordsetStatus = OpenRecordsetExWithLocation(varConnection, varRecordset, "SELECT * FROM [SCPRSHAREtblShareSavedProfileDetails] where [Profile Name]=" & Quotes(strProfileName), mGlob.CursorLocationEnum.adUseClient)
            End If
            If bRecordsetStatus Then
                Do While Not varRecordset.EOF
                    varRecordset.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(varRecordset, True)
                Else
                    CloseRecordsetEx(varRecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(varConnection)
            Else
                CloseDBConnectionEx(varConnection)
            End If
        End If
Exit_Init:
        GetSavedShareProfilesDetails = bSucess
        ' Cleanup that the error handler also reaches, with the same backend-matched close
        ' routines.
        If Not varRecordset Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(varRecordset, True)
            Else
                CloseRecordsetEx(varRecordset)
            End If
        End If
        If Not varConnection Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(varConnection)
            Else
                CloseDBConnectionEx(varConnection)
            End If
        End If
        Exit Function
Err_Init:
        If Not ISEmpty(mstrErrorLogFileName) Then WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedShareProfileListFromDB", Nothing)
        bSucess = False
        Resume Exit_Init
    End Function

    '********************************************************************
    '* Description:
    '* Searches the pattern over the grid; highlights the cells with
    '*      matching pattern and scrolls to the first matching row
    '*********************************************************************
    Public Sub SearchGrid(ByRef objSourceGrid As DataGridView, ByVal strStringToFind As String)
        ' Resume Next means a failing cell access is skipped and the scan carries on with the next
        ' cell.
        On Error Resume Next
        Dim iColCurr As Integer, iRowCurr As Integer, varCellText As String
        Dim iMatchCount As Integer, iFirstMatchRow As Integer
        Dim bMatchFound As Boolean
        iMatchCount = 0
        ' bMatchFound is set True and the loops never change it, so every cell of every row is
        ' examined.
        iFirstMatchRow = 0 : bMatchFound = True
        iRowCurr = 0
        iMatchCount = 0 : iFirstMatchRow = -1

        ' Start the Loop
        Do While (iRowCurr < objSourceGrid.RowCount) And bMatchFound
            ' Identify the match in the visible columns
            iColCurr = 0
            Do While (iColCurr < objSourceGrid.ColumnCount) And bMatchFound
                ' Only the cell text is lowercased; the search pattern is compared exactly as
                ' given.
                varCellText = LCase(Convert.ToString(objSourceGrid.Rows(iRowCurr).Cells(iColCurr).Value))

                If LikeOperator(varCellText, strStringToFind) Then
                    ' Matching cells are painted yellow. Highlights from an earlier search are not
                    ' cleared by this routine.
                    objSourceGrid.Rows(iRowCurr).Cells(iColCurr).Style.BackColor = Color.Yellow
                    iMatchCount = iMatchCount + 1
                    If iFirstMatchRow = -1 Then iFirstMatchRow = iRowCurr
                End If
                iColCurr = iColCurr + 1
            Loop
            iRowCurr = iRowCurr + 1
        Loop
        If Not iFirstMatchRow = -1 Then
            ' Scrolls the grid so the row of the first match becomes the first displayed row,
            ' using that row's first column.
            objSourceGrid.FirstDisplayedCell = objSourceGrid.Rows(iFirstMatchRow).Cells(0)
        End If
    End Sub

    ''' <summary>
    ''' Matches text against a pattern in which "*" stands for any run of characters. Literal pieces
    ''' must appear in order and without overlapping. The first piece must start the text and the
    ''' last piece must end it, unless a "*" sits at that end. So "abc*" means starts with, "*abc"
    ''' means ends with, and "*abc*" means contains.
    ''' </summary>
    Private Function LikeOperator(ByVal strToBeSearched As String, ByVal strToSearchFor As String) As Boolean
        ' Checking For Presence Of SearchString In Each Rowstring of GridView

        Dim iCount As Short, iCount1 As Short
        Dim strQueryArray As Object
        Dim iIndex As Short, arrstrLikeOperator As Object
        Dim bFound As Boolean
        Dim iStart As Integer = 1

        ' Wraps each wildcard with "+" so that Split yields the literal pieces and the "*" markers
        ' as separate elements. For example, "ab*cd" becomes "ab+*+cd", which splits into ["ab",
        ' "*", "cd"].
        strToSearchFor = Replace(strToSearchFor, "*", "+*+")

        ' Removes the leading or trailing "+" left when the pattern begins or ends with "*", so
        ' Split produces no empty first or last piece.
        If Left(strToSearchFor, 1) = "+" Then strToSearchFor = Mid(strToSearchFor, 2)
        If Right(strToSearchFor, 1) = "+" Then strToSearchFor = Left(strToSearchFor, Len(strToSearchFor) - 1)

        'Array Decleration
        strQueryArray = Split(strToSearchFor, "+")
        ' arrstrLikeOperator runs parallel to the pieces: "*" marks a wildcard slot, and a number
        ' holds where a literal piece was found.
        ReDim arrstrLikeOperator(UBound(strQueryArray))

        For iIndex = 0 To UBound(strQueryArray)
            arrstrLikeOperator(iIndex) = "*"
        Next
        ' Searching for '*' encountered in the Searchtext and determining the position and assigning it to its corresponding array element (i.e 'Like' Operartor Array)
        For iIndex = 0 To UBound(strQueryArray)
            If strQueryArray(iIndex) <> "*" And Not IsNothing(strQueryArray(iIndex)) Then
                ' InStr is 1-based and returns 0 when the piece is absent. Later checks reject 0
                ' and -1, so any missing piece fails the match.
                ' Each piece is searched from the end of the previous literal piece onward.
                arrstrLikeOperator(iIndex) = InStr(iStart, strToBeSearched, strQueryArray(iIndex))
                If iIndex = 0 Then
                    ' The first piece must be at the very start of the text. If it is not, its
                    ' position is forced to -1, which fails the match.
                    If Left(strToBeSearched, Len(strQueryArray(iIndex))) <> strQueryArray(iIndex) Then
                        arrstrLikeOperator(iIndex) = -1
                    End If
                End If
                ' The next search starts just past this piece, which enforces left-to-right order.
                ' For example, for "a*b" on "axb", "a" is found at 1, the search for "b" starts at
                ' 2, and "b" is found at 3.
                If arrstrLikeOperator(iIndex) > 0 Then iStart = arrstrLikeOperator(iIndex) + Len(strQueryArray(iIndex))
                If arrstrLikeOperator(iIndex) <> 0 Then
                    ' For the last piece, the text must also end with it. For "a*b" on "axc" this
                    ' anchor check forces the position to -1.
                    If iIndex = UBound(strQueryArray) Then
                        If Not arrstrLikeOperator(UBound(arrstrLikeOperator)).ToString() = "*" Then
                            If Right(strToBeSearched, Len(strQueryArray(iIndex))) <> strQueryArray(iIndex) Then arrstrLikeOperator(iIndex) = -1
                        End If
                    End If
                End If
            End If
        Next

        bFound = True

        ' Two literal pieces recorded at the same position make the match fail; positions that are
        ' still "*" never compare equal to a number.
        For iCount = 0 To UBound(arrstrLikeOperator)
            For iCount1 = 0 To UBound(arrstrLikeOperator) Step 1
                If Not CStr(arrstrLikeOperator(iCount1)) = "*" Then
                    If Not iCount1 = iCount Then
                        If CStr(arrstrLikeOperator(iCount)) = CStr(arrstrLikeOperator(iCount1)) Then
                            bFound = False
                            Exit For
                        End If
                    End If
                End If
            Next
        Next

        If bFound Then
            ' Every literal slot must hold a positive position. In the "axb" example the positions
            ' are [1, "*", 3], so the result is True.
            For iCount = 0 To UBound(arrstrLikeOperator) Step 1
                If Not CStr(arrstrLikeOperator(iCount)) = "*" Then
                    If arrstrLikeOperator(iCount) <= 0 Then
                        bFound = False
                        Exit For
                    End If
                End If
            Next
        End If
        LikeOperator = bFound
    End Function


    '********************************************************************
    '* Description:
    '* Determines if the sql server with the given source name is existing
    '*********************************************************************
    Public Function CheckSQLExistence(ByVal SQLDBName As String, ByVal ErrorLogFileName As String) As Boolean
        Dim bExistStatus As Boolean = False
        Dim objConnection As SqlClient.SqlConnection
        Dim strConnectionString As String = String.Empty
        Dim varDBNameCount As Object = Nothing
        Dim command As SqlClient.SqlCommand
        objConnection = New SqlClient.SqlConnection
        Dim strSqlDBName As String
        strSqlDBName = String.Empty
        Dim varCount As Integer = 0
        Dim strConnectionInfo As String = String.Empty
        Dim blnStatus As Boolean
        blnStatus = False
        Try
            ' Only the SQL Server backend is checked; with any other backend the result is False.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' A parameterized count against sys.databases in master, so the database name is
                ' passed as a parameter rather than joined into the SQL text.
                strConnectionString = "Select count(*) from sys.databases where name= @DatabaseName"
                If OpenSQLConnection(objConnection, "Master", ErrorLogFileName) Then
                    varDBNameCount = New SqlClient.SqlCommand(strConnectionString, objConnection)
                    varDBNameCount.Parameters.AddWithValue("@DatabaseName", SQLDBName)
                    ' ExecuteScalar returns the row count; any value above 0 means the database
                    ' exists.
                    varCount = varDBNameCount.ExecuteScalar()
                    If varCount > 0 Then
                        bExistStatus = True
                    Else
                        bExistStatus = False
                    End If
                End If
            End If
        Catch exp As Exception
            ' Exceptions are swallowed after closing, so an unreachable server simply reports
            ' False.
            CloseSQLConnection(objConnection)
        Finally
            CloseSQLConnection(objConnection)
        End Try
        CheckSQLExistence = bExistStatus
    End Function

    '********************************************************************
    '* Description:
    '* Creates the sql server database with the given name
    '*********************************************************************
    Public Function CreateSQLDatabase(ByVal SQLDBName As String, ByVal ErrorLogFileName As String) As Boolean
        Dim objCommand As SqlClient.SqlCommand
        Dim objConnection As SqlClient.SqlConnection
        Dim strConnectionString As String = String.Empty
        Dim varDBNameCount As Object = Nothing
        objConnection = New SqlClient.SqlConnection
        Dim strSqlDatabaseName As String
        Dim strConnectionInfo As String
        Dim bStatus As Boolean

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The connection is opened with an empty catalog name, not a named database.
                bStatus = OpenSQLConnection(objConnection, "", ErrorLogFileName)
                If bStatus Then
                    ' The name is wrapped in brackets with any "]" doubled; for example "a]b"
                    ' becomes [a]]b].
                    strSqlDatabaseName = "Create database [" & Replace(SQLDBName, "]", "]]") & "]"
                    objCommand = New SqlClient.SqlCommand(strSqlDatabaseName, objConnection)
                    Call objCommand.ExecuteNonQuery()
                    ' True is set only after CREATE DATABASE returns; on any other path the
                    ' function keeps its default of False.
                    CreateSQLDatabase = True
                End If
                CloseSQLConnection(objConnection)
            End If
        Catch exp As Exception
            If Not ISEmpty(ErrorLogFileName) Then WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CreateSQLDatabase", "")
        Finally
            ' Finally calls close again. CloseSQLConnection acts only on an open connection, so
            ' the second call after a normal close does nothing.
            CloseSQLConnection(objConnection)
        End Try


    End Function

    '********************************************************************
    '* Description:
    '* Closes the connection object
    '*********************************************************************
    Public Function CloseSQLConnection(ByRef objConnectionObject As SqlClient.SqlConnection, Optional ByVal SetNothing As Boolean = False, Optional ByVal ErrorLogFileName As String = Nothing) As Boolean
        CloseSQLConnection = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If Not (objConnectionObject Is Nothing) Then
                    ' The function returns True only when it actually closed an open connection.
                    ' Otherwise it does nothing unless the backend is SQL Server (BackEndDatabase
                    ' = SQL).
                    If objConnectionObject.State = ConnectionState.Open Then
                        objConnectionObject.Close()
                        CloseSQLConnection = True
                    End If
                End If
            End If
        Catch exp As Exception
            If Not ISEmpty(ErrorLogFileName) Then WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CloseSQLConnection", "")
            CloseSQLConnection = False
        Finally
            ' With SetNothing, the caller's reference is cleared whether or not the close
            ' succeeded or the backend is SQL.
            If SetNothing Then objConnectionObject = Nothing
        End Try
    End Function

    '********************************************************************
    '* Description:
    '* Opens a new connection object to the database
    '* Parameter:
    '* Input: source name
    '* Returns: boolean - success or failure
    '*********************************************************************
    Public Function OpenSQLConnection(ByRef objConnectionObject As SqlClient.SqlConnection, Optional ByVal strDatabaseName As String = "Master", Optional ByVal ErrorLogFileName As String = Nothing) As Boolean
        OpenSQLConnection = False
        Dim strConnectionString As String = String.Empty

        Try
            ' The connection string is built from the server name and credentials held by
            ' ADConnectionManager: SQL authentication sends the user ID and password, and Windows
            ' authentication uses Integrated Security=SSPI. Any other mode leaves the string
            ' empty, the open then fails, and the function returns False.
            If ADConnectionManager.CurrentAuthMode = AuthenticationMode.SQLAuthentication Then
                strConnectionString = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
            ElseIf ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication Then
                strConnectionString = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";Integrated Security=SSPI"
            End If
            ' A new connection object always replaces whatever the caller passed in.
            objConnectionObject = New SqlClient.SqlConnection(strConnectionString)
            objConnectionObject.Open()
            OpenSQLConnection = True
        Catch exp As Exception
            If Not ISEmpty(ErrorLogFileName) Then WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "OpenSQLConnection", "")
            OpenSQLConnection = False
        Finally
        End Try
    End Function


    Function ResourceTableExistsSQL(ByVal Lobj_Cn As Object, ByRef strResourceName As String, ByVal ErrorLogFile As String) As Boolean
        Dim lrst_ResourceCheck As Object = Nothing, lstr_SQL As String
        Try
            ResourceTableExistsSQL = False
            lrst_ResourceCheck = CreateObject("ADODB.Recordset")
            'Check for table existence
            lstr_SQL = "Select count(*) as FldCount from sys.objects where name like " & Quotes(strResourceName & "%")
            ' Execute on the late-bound connection returns a new recordset, which replaces the one
            ' created just above.
            lrst_ResourceCheck = Lobj_Cn.Execute(lstr_SQL)

            ' The count is read only when the recordset reports an open state; otherwise, or on an
            ' exception, the result stays False.
            If lrst_ResourceCheck.state Then
                If lrst_ResourceCheck("FldCount").Value = 0 Then
                    ResourceTableExistsSQL = False
                ElseIf lrst_ResourceCheck("FldCount").Value > 0 Then
                    ResourceTableExistsSQL = True
                End If
            End If
        Catch exp As Exception
            WriteToLogFile(ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "ResourceTableExistsSQL", "")
        End Try
        ResourceTableExistsSQL = ResourceTableExistsSQL
    End Function

    '********************************************************************
    '* Description:
    '* Checks if the given SQL database exists and holds the given
    '* resource table
    '* Returns: BOOLEAN
    '* Date: 10/04/2007
    '*********************************************************************
    Public Function CheckProfileTableExistence(ByVal SQLDBName As String, ByVal ErrorLogFileName As String, ByVal strResourceToCheck As String) As Boolean
        Dim bExistStatus As Boolean = False
        Dim objConnection As SqlClient.SqlConnection
        Dim strConnectionString As String = String.Empty
        Dim varDBNameCount As Object = Nothing
        Dim command As SqlClient.SqlCommand
        objConnection = New SqlClient.SqlConnection
        Dim strSqlDBName As String
        strSqlDBName = String.Empty
        Dim varCount As Integer = 0
        Dim strConnectionInfo As String = String.Empty
        Dim blnStatus As Boolean
        Dim objScanProfileDBConnection As Object = Nothing

        blnStatus = False
        Try
            ' Checks in two stages: first that the database exists, using master, and then that an
            ' object with the resource prefix exists inside it.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strConnectionString = "Select count(*) from sys.databases where name= @DatabaseName"
                If OpenSQLConnection(objConnection, "Master", ErrorLogFileName) Then
                    varDBNameCount = New SqlClient.SqlCommand(strConnectionString, objConnection)
                    varDBNameCount.Parameters.AddWithValue("@DatabaseName", SQLDBName)
                    varCount = varDBNameCount.ExecuteScalar()
                    If varCount > 0 Then
                        bExistStatus = True
                    Else
                        bExistStatus = False
                    End If
                End If
                If bExistStatus Then

                    ' check if the specific resource table is present in DB or not.

                    If OpenDBConnectionEx(objScanProfileDBConnection, SQLDBName) Then bExistStatus = ResourceTableExistsSQL(objScanProfileDBConnection, strResourceToCheck, ErrorLogFileName)
                    ' CloseDBConnectionEx is called whether or not OpenDBConnectionEx succeeded.
                    CloseDBConnectionEx(objScanProfileDBConnection)
                End If
            End If
        Catch exp As Exception
            CloseSQLConnection(objConnection)
        Finally
            CloseSQLConnection(objConnection)
        End Try
        CheckProfileTableExistence = bExistStatus
    End Function


    '********************************************************************
    '* Description:
    '* Fetches the computers in  the given domain from the directory and inserts
    '* the treenodes into Enterprise tree
    '* Parameter:
    '* Input: domainNode         -     node under which computer nodes to be appended
    '*********************************************************************
    Sub LoadComputersToTreeForAD(ByRef domainNode As TreeNode, ByVal tvwEnterprise As TreeView, ByVal mstrErrorLogFileName As String, ByVal strResourceName As String)
        On Error GoTo err_Handler

        Dim blnComputerFound As Boolean = False
        Dim dictComputerList As New Dictionary(Of String, String)
        ' Uses the same placeholder rule as LoadComputersToTree: the work runs only while the
        ' first child has image key "torch", and a node already populated counts as found.
        If domainNode.FirstNode.ImageKey = "torch" Then 'skip if temp node was removed
            ' enumerate all the computers for the specified domain
            Cursor.Current = Cursors.WaitCursor
            ' fetch the computer list from the ds
            Dim strDomainName As String = domainNode.Name
            ' The computer names come back as the keys of dictComputerList, filled from the
            ' directory for this domain.
            ADConnectionManager.EnumerateADComputersForDomain(strDomainName, dictComputerList)

            If dictComputerList.Count > 0 Then
                blnComputerFound = True
                'fetch computers in that domain from the def
                domainNode.FirstNode.Remove()
            End If
            For Each strComputerName As String In dictComputerList.Keys
                ' Nodes use the same key and text format as the database version: lowercase
                ' "domain\computer" as the key, uppercase computer name as the text.
                domainNode.Nodes.Add(LCase(strDomainName & "\" & strComputerName), UCase(strComputerName), domainNode.ImageKey, domainNode.ImageKey)
            Next

        Else
            blnComputerFound = True
        End If
Exit_Init:
        ' No computers or any error leaves blnComputerFound False, and the domain node gets the
        ' error images and message.
        If Not blnComputerFound Then
            domainNode.ImageKey = "domainerror"
            domainNode.SelectedImageKey = "domainerror"
            domainNode.FirstNode.Text = ("No Workstations\Servers found")
            domainNode.FirstNode.ImageKey = "computererror"
            domainNode.FirstNode.SelectedImageKey = "computererror"
        End If

        Cursor.Current = Cursors.Default
        Exit Sub
err_Handler:
        If Not ISEmpty(mstrErrorLogFileName) Then WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadComputersToTreeForAD", Nothing)
        Resume Exit_Init
    End Sub

    ''' <summary>
    ''' Returns one ShareDomainWrapper per row with its domain name and share path. The list is
    ''' never Nothing; on any failure the caller gets what was collected so far, possibly an empty
    ''' list.
    ''' </summary>
    Public Function GetShareProfileSavedShares(ByVal strprofilename As String, ByVal strDatabaseName As String) As List(Of ShareDomainWrapper)
        Dim varConnection As Object = Nothing, varRecordset As Object = Nothing
        Dim nCount As Integer, bStatus As Boolean = False, bRecordsetStatus As Boolean = False
        nCount = 0
        bStatus = False
        bRecordsetStatus = False
        Dim lstAccount As List(Of ShareDomainWrapper)
        lstAccount = New List(Of ShareDomainWrapper)
        Dim objdomainshare As ShareDomainWrapper
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                bStatus = OpenConnection(varConnection, strDatabaseName)
            Else
                bStatus = OpenDBConnectionEx(varConnection, strDatabaseName)
            End If
            If bStatus Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    bRecordsetStatus = OpenRecordSet(varRecordset, "SELECT distinct [Profile Name],[Share Path],[Domain Name] FROM [tblShareSavedProfileDetails] where [Profile Name]=" & Quotes(strprofilename), varConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
                Else
                    bRecordsetStatus = OpenRecordsetExWithLocation(varConnection, varRecordset, "SELECT distinct [Profile Name],[Share Path],[Domain Name] FROM [SCPRSHAREtblShareSavedProfileDetails] where [Profile Name]=" & Quotes(strprofilename), mGlob.CursorLocationEnum.adUseClient)
                End If
                If bRecordsetStatus Then
                    Do While Not varRecordset.EOF
                        objdomainshare = New ShareDomainWrapper
                        ' ToString turns a DBNull column into an empty string.
                        objdomainshare.DomainName = varRecordset("Domain Name").Value.ToString()
                        objdomainshare.SharePath = varRecordset("Share Path").Value.ToString()
                        varRecordset.MoveNext()
                        lstAccount.Add(objdomainshare)
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(varRecordset, True)
                    Else
                        CloseRecordsetEx(varRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(varConnection)
                Else
                    CloseDBConnectionEx(varConnection)
                End If
            End If
        Catch exp As Exception
            ' Errors go to WriteToLog, which takes no log file name, unlike the file-based logging
            ' elsewhere in this module.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetShareProfileSavedShares")
        Finally
            If Not varRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(varRecordset, True)
                Else
                    CloseRecordsetEx(varRecordset)
                End If
            End If
            If Not varConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(varConnection)
                Else
                    CloseDBConnectionEx(varConnection)
                End If
            End If
        End Try
        Return lstAccount
    End Function

    ''' <summary>
    ''' Returns only the distinct share paths of the profile; the domain column is read by the query
    ''' but dropped. For example, rows (P, \\srv\a, CORP) and (P, \\srv\a, LAB) give a single entry.
    ''' </summary>
    Public Function GetProfileSavedShares(ByVal strprofilename As String, ByVal strDatabaseName As String) As List(Of String)
        Dim varConnection As Object = Nothing, varRecordset As Object = Nothing
        Dim nCount As Integer, bStatus As Boolean = False, bRecordsetStatus As Boolean = False
        nCount = 0
        bStatus = False
        bRecordsetStatus = False
        Dim lstAccount As List(Of String)
        lstAccount = New List(Of String)

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                bStatus = OpenConnection(varConnection, strDatabaseName)
            Else
                bStatus = OpenDBConnectionEx(varConnection, strDatabaseName)
            End If
            If bStatus Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    bRecordsetStatus = OpenRecordSet(varRecordset, "SELECT distinct [Profile Name],[Share Path],[Domain Name] FROM [tblShareSavedProfileDetails] where [Profile Name]=" & Quotes(strprofilename), varConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
                Else
                    bRecordsetStatus = OpenRecordsetExWithLocation(varConnection, varRecordset, "SELECT distinct [Profile Name],[Share Path],[Domain Name] FROM [SCPRSHAREtblShareSavedProfileDetails] where [Profile Name]=" & Quotes(strprofilename), mGlob.CursorLocationEnum.adUseClient)
                End If
                If bRecordsetStatus Then
                    Do While Not varRecordset.EOF
                        ' The Contains check removes duplicate paths that the DISTINCT over three
                        ' columns still lets through.
                        If Not lstAccount.Contains(varRecordset("Share Path").Value.ToString()) Then
                            lstAccount.Add(varRecordset("Share Path").Value.ToString())
                        End If
                        varRecordset.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(varRecordset, True)
                    Else
                        CloseRecordsetEx(varRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(varConnection)
                Else
                    CloseDBConnectionEx(varConnection)
                End If
            End If
        Catch exp As Exception
            ' On failure the error is logged and whatever was collected so far, possibly nothing,
            ' is returned as the list.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetProfileSavedShares")
        Finally
            If Not varRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(varRecordset, True)
                Else
                    CloseRecordsetEx(varRecordset)
                End If
            End If
            If Not varConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(varConnection)
                Else
                    CloseDBConnectionEx(varConnection)
                End If
            End If
        End Try
        Return lstAccount
    End Function

End Module
End Namespace
