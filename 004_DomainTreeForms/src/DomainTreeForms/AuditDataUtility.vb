#Region "Imports Directives"
Imports NTFSAuditorCommon.ADConnectionManager
Imports NTFSAuditorCommon.mGlob
Imports NTFSSecurityAuditorUtilityLib
Imports NTFSAuditorDomainScanner
#End Region

Namespace DomainTreeForms
''' <summary>
''' Reads and fills the audit database and resolves network names for the domain tree forms. In most
''' data methods the shared BackEndDatabase setting chooses between the Jet path built here
''' (OpenConnection, OpenRecordSet, CloseRecordset, CloseConnection) and the imported ...Ex helpers,
''' with differently named tables. GetDomainList and the two GetComputerList methods first count
''' existing rows with GetRecordCount. Only when none are found do they ask the scan or user profile
''' to enumerate, then pass the array to SaveDomainList or SaveComputerList, which append one row
''' per element. The profile objects must be assigned through the write-only properties before those
''' calls. Methods with an error handler log to ErrorLogFileName when it is set and turn the error
''' into a return value instead of raising, and the IP lookups share one lazily created PingUtil.
''' </summary>
Friend Class AuditDataUtility

    ''' <summary>
    ''' Module tag passed to WriteToLogFile together with the method name, so each logged error can
    ''' be traced to this class and routine.
    ''' </summary>
    Private Const MODULE_NAME As String = "Utility"
    'Holds the error log file name
    Private m_strErrorLogFileName As String
    Private m_strAppPath As String
    ''' <summary>
    ''' Scan profile that GetComputerList and GetDomainList call for enumeration; it stays Nothing
    ''' until ProfileObject is set, and those calls then fail.
    ''' </summary>
    Private m_objScanProfile As ScanProfile
    ''' <summary>
    ''' User profile used only by GetComputerListForUserProfile; it stays Nothing until
    ''' UserProfileObject is set.
    ''' </summary>
    Private m_objUserProfile As UserProfile

    ''' <summary>
    ''' Must be set before GetDomainList, which has no error handler, so a missing profile there
    ''' raises to the caller instead of returning False.
    ''' </summary>
    Public WriteOnly Property ProfileObject() As ScanProfile
        Set(Value As ScanProfile)
            m_objScanProfile = Value
        End Set
    End Property

    Public WriteOnly Property UserProfileObject() As UserProfile
        Set(Value As UserProfile)
            m_objUserProfile = Value
        End Set
    End Property

    ''' <summary>
    ''' When this is left empty, every error handler here skips logging, and only the return value
    ''' signals failure.
    ''' </summary>
    Public Property ErrorLogFileName() As String
        Get
            Return m_strErrorLogFileName
        End Get
        Set(Value As String)
            m_strErrorLogFileName = Value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return m_strAppPath
        End Get
        Set(Value As String)
            m_strAppPath = Value
        End Set
    End Property

    'This function returns a boolean denoting if a particular entry is an existing domain member
    Public Function IsDomainMember(ByVal strDatabaseName As String, ByVal strDomainName As String, _
                                   ByVal strHostName As String) As Boolean

        ' Any error, including one raised while building the query, ends in a False result rather
        ' than an exception.
        On Error GoTo ErrorRoutine
        Dim iRecCount As Short
        Dim strCriteria As String
        Dim blnReturn As Boolean
        Dim temp As String = String.Empty

        blnReturn = False
        ' Both names go through Quotes so the criteria can be appended directly to the WHERE
        ' clause that GetRecordCount builds.
        strCriteria = "[Domain Name]=" & Quotes(strDomainName) & " AND [Host Name]=" & Quotes(strHostName)
        ' The Jet database and the other backend keep the same servers table under different
        ' names.
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            temp = "[tblServers]"
        Else
            temp = "[SCPRCOMPtblServers]"
        End If
        iRecCount = GetRecordCount(temp, strDatabaseName, strCriteria)
        ' GetRecordCount returns -1 on failure, so this test treats a failed count as not a
        ' member: a count of 1 gives True, while 0 or -1 gives False.
        If iRecCount > 0 Then
            blnReturn = True
        End If
ExitRoutine:
        IsDomainMember = blnReturn
        Exit Function
ErrorRoutine:
        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "IsDomainMember", Nothing)
        End If
        blnReturn = False
        Resume ExitRoutine
    End Function 'IsDomainMember 

    'This function shall take the form of a TableName, connection string 
    'and criteria parameters and return the number of records that fall 
    'into this criteria 
    Public Function GetRecordCount(ByVal strTableName As String, _
                                   ByVal strDatabase As String, _
                                   Optional ByVal strCondition As String = "") As Integer

        ' Counts rows with SELECT count(*) on a connection that is opened and closed within this
        ' call. The result is 0 when the connection cannot be opened and -1 when any step raises.
        On Error GoTo ErrorRoutine
        Dim blnReturn As Boolean
        Dim iCount As Integer
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        blnReturn = False
        iCount = 0

        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' The Jet path uses this class's OpenConnection, the other backend uses the imported
            ' OpenDBConnectionEx, and the matching close routine is chosen the same way below.
            blnReturn = OpenConnection(objConnection, strDatabase)
        Else
            blnReturn = OpenDBConnectionEx(objConnection, strDatabase)
        End If

        If blnReturn Then
            ' Table name and condition are concatenated as given, so callers pass bracketed table
            ' names and a finished condition. An empty condition counts the whole table; for
            ' example, GetRecordCount("[tblDomains]", db) counts every domain row.
            objRecordset = objConnection.Execute("Select count(*) as Field1 from " & strTableName & _
                           IIf(Len(strCondition) > 0, " Where " & strCondition, ""))
            If Not objRecordset Is Nothing Then
                ' State is nonzero only when the command returned an open recordset, and the EOF
                ' check guards the read of the single aliased Field1 value.
                If objRecordset.State Then
                    If Not objRecordset.EOF Then
                        iCount = objRecordset("Field1").Value
                    End If
                    If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordset)
                    Else
                        CloseRecordsetEx(objRecordset)
                    End If
                End If
            End If
            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
' Reached on success and after ErrorRoutine, so these closes release objects left open when an
' error skipped the normal cleanup. On the Jet path, the earlier CloseRecordset and
' CloseConnection calls have already set the variables to Nothing.
ExitRoutine:
        GetRecordCount = iCount
        If Not objConnection Is Nothing Then
            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRecordset)
            Else
                CloseRecordsetEx(objRecordset)
            End If
        End If

        If Not objConnection Is Nothing Then
            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        Exit Function
ErrorRoutine:
        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetRecordCount", Nothing)
        End If
        ' A result of -1 lets callers such as GetComputerList tell a failed count apart from an
        ' empty table.
        iCount = -1
        Resume ExitRoutine
    End Function 'GetRecordCount 

    'This function will open a connection to a specified database.
    Public Function OpenConnection(ByRef objConnection As Object, _
                                   ByVal strDatabaseName As String) As Boolean

        ' Reuses a connection object supplied by the caller and creates one only when given
        ' Nothing. The ByRef argument hands the object back so the caller can later close it.
        On Error GoTo ErrorRoutine
        Dim blnReturn As Boolean
        'Initialize the return value to false assuming an error
        blnReturn = False

        If objConnection Is Nothing Then
            objConnection = CreateObject("ADODB.Connection")
        End If

        If Not objConnection Is Nothing Then

            With objConnection
                ' The provider must be set before Open. strDatabaseName is then passed to Open as
                ' its connection string, so any Open failure jumps to ErrorRoutine and the result
                ' stays False.
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .Open(strDatabaseName)
            End With

            ' Reached only when Open returned without raising.
            blnReturn = True
        Else
            'Could not create the Connection object
        End If

ExitRoutine:
        'Assign the return value
        OpenConnection = blnReturn
        Exit Function

ErrorRoutine:
        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "OpenConnection", Nothing)
        End If
        blnReturn = False
        Resume ExitRoutine
    End Function 'OpenConnection 


    'Summary: This is a utility procedure to open an ADO recordset returns 
    'true on success false on error
    Public Function OpenRecordSet(ByRef objRecordset As Object, _
                                  ByVal strQuery As String, _
                                  ByRef objConnection As Object, _
                                  Optional ByVal CursorType As ScanConstants.CursorTypeEnum = ScanConstants.CursorTypeEnum.adOpenDynamic, _
                                  Optional ByVal LockType As ScanConstants.LockTypeEnum = ScanConstants.LockTypeEnum.adLockPessimistic, _
                                  Optional ByVal CursorLocation As ScanConstants.CursorLocationEnum = ScanConstants.CursorLocationEnum.adUseServer) As Boolean

        ' The defaults give a dynamic, pessimistic, server-side cursor. SaveComputerList and
        ' SaveDomainList override them with forward-only, optimistic settings for appending rows.
        On Error GoTo ErrorRoutine
        Dim blnReturn As Boolean

        blnReturn = True

        If objRecordset Is Nothing Then
            objRecordset = CreateObject("ADODB.Recordset")
        End If

        If Not objRecordset Is Nothing Then
            ' Cursor, lock and location are assigned before Open because ADO fixes them once the
            ' recordset is open, and the connection passed in must already be open.
            With objRecordset
                .LockType = LockType
                .CursorType = CursorType
                .CursorLocation = CursorLocation
                .ActiveConnection = objConnection
                .Open(strQuery)
            End With
        Else
            'Could not create the Recordset object
        End If

ExitRoutine:
        OpenRecordSet = blnReturn
        Exit Function
ErrorRoutine:
        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "OpenRecordSet", Nothing)
        End If
        blnReturn = False
        Resume ExitRoutine
    End Function 'OpenRecordset 

    'This subroutine closes the specified database recordset.
    Public Sub CloseRecordset(ByRef objRecordset As Object, Optional ByRef blnSetNothing As Boolean = True)

        ' State 1 is ADO's open state, so a recordset that never opened is only released, not
        ' closed. Errors are logged and swallowed, so cleanup code can call this without checking
        ' first.
        On Error GoTo ErrorRoutine
        'Check to see if the Recordset object was created
        If Not objRecordset Is Nothing Then
            'Close the Recordset object if it is open
            If objRecordset.State = 1 Then
                objRecordset.Close()
                'Cancel any outstanding updates
                If Err.Number Then objRecordset.CancelUpdate()
            End If
        End If
        'Destroy the Recordset object
ExitRoutine:
        ' Because the argument is ByRef, the caller's variable is cleared unless blnSetNothing is
        ' passed as False, which lets a caller keep the object to reopen it.
        If blnSetNothing Then objRecordset = Nothing
        Exit Sub
ErrorRoutine:
        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CloseRecordset", Nothing)
        End If
        Resume ExitRoutine
    End Sub 'CloseRecordset 

    'This subroutine closes the specified database connection by accepting
    'a database connection object 
    Public Sub CloseConnection(ByRef objConnection As Object)
        ' Follows the CloseRecordset pattern: it closes only an open connection (State 1), clears
        ' the caller's ByRef variable on every path, and does not raise.
        On Error GoTo ErrorRoutine

        'Check to see if the Connection object was created
        If Not objConnection Is Nothing Then
            'Close the Connection object if it is open
            If objConnection.State = 1 Then
                objConnection.Close()
            End If
        End If
        'Destroy the Connection object
ExitRoutine:
        objConnection = Nothing
        Exit Sub
ErrorRoutine:
        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CloseConnection", Nothing)
        End If
        Resume ExitRoutine
    End Sub 'CloseConnection 

    'This subroutine deletes the specified records from the specified table. 
    Public Function DeleteRecords(ByVal strTableName As String, _
                                  ByVal strDatabaseName As String, _
                                  Optional ByVal strCondition As String = "") As Boolean

        ' Issues a single DELETE on its own connection, and an empty strCondition removes every
        ' row of strTableName. The result is True once Execute returns, whatever the number of
        ' rows affected.
        On Error GoTo ErrorRoutine
        Dim objConnection As Object = Nothing
        Dim blnReturn As Boolean
        blnReturn = False

        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If OpenConnection(objConnection, strDatabaseName) Then
                ' adExecuteNoRecords tells ADO the command returns no rows, so no recordset is
                ' built for it.
                objConnection.Execute("Delete from " & strTableName & _
                               IIf(Len(strCondition) > 0, " WHERE " & strCondition, ""), , adExecuteNoRecords)
                blnReturn = True
            End If
        Else
            If OpenDBConnectionEx(objConnection, strDatabaseName) Then
                objConnection.Execute("Delete from " & strTableName & _
                 IIf(Len(strCondition) > 0, " WHERE " & strCondition, ""), , adExecuteNoRecords)
                blnReturn = True
            End If
        End If

ExitRoutine:
        ' Runs after errors too, so a connection opened before a failed Execute is still closed.
        If Not objConnection Is Nothing Then
            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If

        DeleteRecords = blnReturn
        Exit Function
ErrorRoutine:
        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "DeleteRecords", Nothing)
        End If
        DeleteRecords = False
        Resume ExitRoutine
    End Function 'DeleteRecords 

    'Gets the list of computers for the specified domain. 
    'does not loop through as the datacollection does 
    'so it is safe to call with no criteria.
    Public Function GetComputerList(ByVal strDatabaseName As String, _
                                    ByVal strDomainName As String) As Boolean

        ' Fills the servers table for one domain only when it has no rows for that domain yet, so
        ' later calls do not enumerate again once rows exist. ProfileObject must be set first.
        On Error GoTo ErrorRoutine
        Dim blnReturn As Boolean
        Dim iRecCount As Integer
        Dim varComputerList As Object = Nothing
        Dim iCompCount As Object = Nothing
        Dim strCriteria As String
        Dim temp As String = String.Empty

        strCriteria = "[Domain Name]=" & Quotes(strDomainName)
        blnReturn = True

        ' Unlike the other methods, this one adds the prefix only for the SQL option, so any other
        ' backend value uses the plain table name.
        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            temp = "SCPRCOMP"
        End If

        ' With the SQL option the table name becomes [SCPRCOMPtblServers]; otherwise it is
        ' [tblServers].
        iRecCount = GetRecordCount("[" & temp & "tblServers]", strDatabaseName, strCriteria)

        If iRecCount = 0 Then

            ' EnumerateDomain returns the host array and its count through varComputerList and
            ' iCompCount; the final 0 is passed as given.
            blnReturn = m_objScanProfile.EnumerateDomain(strDomainName, varComputerList, iCompCount, 0)

            If blnReturn Then
                ' A zero count keeps the True result from enumeration, so an empty domain counts
                ' as success with nothing saved.
                If iCompCount > 0 Then

                    blnReturn = SaveComputerList(strDatabaseName, strDomainName, varComputerList)
                End If
            End If
        ElseIf iRecCount < 0 Then
            ' The -1 from a failed count becomes failure. A positive count means the domain is
            ' already stored, and the method returns True without enumerating.
            blnReturn = False
        End If
ExitRoutine:
        If Not IsNothing(varComputerList) Then
            varComputerList = Nothing
        End If

        GetComputerList = blnReturn
        Exit Function
ErrorRoutine:
        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetComputerList", Nothing)
        End If
        blnReturn = False
        Resume ExitRoutine
    End Function 'GetComputerList 

    'This function will save a list of computers (varComputerList array)to the tblServers table
    Public Function SaveComputerList(ByVal strDatbaseName As String, _
                                     ByVal strDomainName As String, _
                                     ByVal varComputerList As Object) As Boolean

        ' Appends one row per array element, all with the same domain name. It neither checks for
        ' nor removes existing rows, so GetComputerList and GetComputerListForUserProfile call it
        ' only after finding none.
        On Error GoTo ErrorRoutine
        Dim iComputerCount As Integer
        Dim iArrayPointer As Integer
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnReturn As Boolean
        Dim blnConnectionOpened As Boolean
        Dim blnRecordsetOpened As Boolean
        Dim varTempHostnames As Object = Nothing

        blnConnectionOpened = False
        'Initialize the blnRecordsetOpened to false so we do not attempt to 
        'close a recordset that was not opened 
        blnRecordsetOpened = False
        'Initialize the boolean return variable
        blnReturn = False

        If Not IsNothing(varComputerList) Then
            ' The wait cursor is restored in ExitRoutine, which both success and error paths
            ' reach; a Nothing list skips straight there and returns False.
            Cursor.Current = Cursors.WaitCursor

            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                blnConnectionOpened = OpenConnection(objConnection, strDatbaseName)
            Else
                blnConnectionOpened = OpenDBConnectionEx(objConnection, strDatbaseName)
            End If

            If blnConnectionOpened Then

                If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ' WHERE 1=2 matches no rows, which gives an empty recordset with the table's
                    ' columns that is used only for AddNew.
                    blnRecordsetOpened = OpenRecordSet(objRecordset, "SELECT * FROM [tblServers] WHERE 1=2", _
                        objConnection, ScanConstants.CursorTypeEnum.adOpenForwardOnly, ScanConstants.LockTypeEnum.adLockOptimistic, ScanConstants.CursorLocationEnum.adUseServer)
                Else
                    blnRecordsetOpened = OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [SCPRCOMPtblServers] WHERE 1=2")
                End If

                If blnRecordsetOpened Then

                    ' UBound gives the last index and the loop starts at 0, so a zero-based array
                    ' is expected; for three hosts UBound is 2 and rows 0, 1 and 2 are added.
                    iComputerCount = UBound(varComputerList)

                    For iArrayPointer = 0 To iComputerCount

                        objRecordset.AddNew()
                        objRecordset("Domain Name") = strDomainName
                        objRecordset("Host Name") = varComputerList(iArrayPointer)
                        objRecordset.Update()

                        ' Becomes True once at least one row is stored. A failure in a later
                        ' Update sends control to ErrorRoutine, which returns False, while rows
                        ' already written remain in the table.
                        blnReturn = True
                    Next 'iArrayPointer 
                End If
            End If
        End If

ExitRoutine:

        SaveComputerList = blnReturn

        If Not objRecordset Is Nothing Then
            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRecordset)
            Else
                CloseRecordsetEx(objRecordset)
            End If
        End If

        If Not objConnection Is Nothing Then
            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If

        If Not IsNothing(varTempHostnames) Then
            varTempHostnames = Nothing
        End If
        Cursor.Current = Cursors.Default
        Exit Function
ErrorRoutine:
        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "SaveComputerList", Nothing)
        End If
        blnReturn = False
        Resume ExitRoutine
    End Function 'SaveComputerList 

    'This function will get the list of domains and save them to the 
    'tblDomains table of the given database. 
    Public Function GetDomainList(ByVal strDatabaseName As String) As Boolean

        'This procedure does not loop through as the data collection does 
        'so it is safe to call with no criteria

        Dim blnReturn As Boolean
        ' This method has no On Error handler, so an exception from m_objScanProfile, including
        ' when ProfileObject was never set, propagates to the caller.
        Dim iRecCount As Integer
        Dim varDomainList As Object = Nothing
        Dim iDomainCount As Object = Nothing
        Dim temp As String = String.Empty

        blnReturn = True

        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            temp = "[tblDomains]"
        Else
            temp = "[SCPRCOMPtblDomains]"
        End If

        ' Without a condition the whole domains table is counted, so domains are fetched only
        ' while it is empty; a -1 count skips fetching and the method still returns True.
        iRecCount = GetRecordCount(temp, strDatabaseName)

        If iRecCount = 0 Then

            ' GetDomains returns the domain array and its count through varDomainList and
            ' iDomainCount.
            blnReturn = m_objScanProfile.GetDomains(varDomainList, iDomainCount)

            If blnReturn Then
                If iDomainCount > 0 Then

                    blnReturn = SaveDomainList(strDatabaseName, varDomainList)

                End If
            End If
        End If

        If Not IsNothing(varDomainList) Then
            varDomainList = Nothing
        End If

        Return blnReturn

    End Function

    'This function will save a list of domains (varDomainList array)to the tblDomains table
    Public Function SaveDomainList(ByVal strDatbaseName As String, _
                                   ByVal varDomainList As Object) As Boolean

        ' Mirrors SaveComputerList for the domains table and writes only the Domain Name column
        ' for each element.
        On Error GoTo ErrorRoutine
        Dim iDomainCount As Integer
        Dim iArrayPointer As Integer
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnReturn As Boolean
        Dim blnConnectionOpened As Boolean
        Dim blnRecordsetOpened As Boolean
        Dim varTempHostnames As Object = Nothing

        blnConnectionOpened = False
        'Initialize the blnRecordsetOpened to false so we do not attempt to 
        'close a recordset that was not opened 
        blnRecordsetOpened = False
        'Initialize the boolean return variable
        blnReturn = False

        If Not IsNothing(varDomainList) Then
            Cursor.Current = Cursors.WaitCursor


            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                blnConnectionOpened = OpenConnection(objConnection, strDatbaseName)
            Else
                blnConnectionOpened = OpenDBConnectionEx(objConnection, strDatbaseName)
            End If

            If blnConnectionOpened Then

                If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    blnRecordsetOpened = OpenRecordSet(objRecordset, "SELECT * FROM [tblDomains] WHERE 1=2", _
                    objConnection, ScanConstants.CursorTypeEnum.adOpenForwardOnly, ScanConstants.LockTypeEnum.adLockOptimistic, ScanConstants.CursorLocationEnum.adUseServer)
                Else
                    blnRecordsetOpened = OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [SCPRCOMPtblDomains] WHERE 1=2")
                End If

                If blnRecordsetOpened Then

                    ' Zero-based like SaveComputerList, so UBound 4 means five domain rows.
                    iDomainCount = UBound(varDomainList)

                    For iArrayPointer = 0 To iDomainCount

                        objRecordset.AddNew()
                        objRecordset("Domain Name") = varDomainList(iArrayPointer)
                        objRecordset.Update()

                        blnReturn = True

                    Next 'iArrayPointer 
                Else
                    'Could not open the recordset
                End If
            Else
                ' no connection
            End If
        End If

ExitRoutine:

        SaveDomainList = blnReturn

        If Not objRecordset Is Nothing Then
            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRecordset)
            Else
                CloseRecordsetEx(objRecordset)
            End If
        End If

        If Not objConnection Is Nothing Then
            If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If

        If Not IsNothing(varTempHostnames) Then
            varTempHostnames = Nothing
        End If

        ' Restored on every path through ExitRoutine, including when the list was Nothing and the
        ' wait cursor was never set.
        Cursor.Current = Cursors.Default

        Exit Function
ErrorRoutine:
        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "SaveDomainList", Nothing)
        End If
        blnReturn = False
        Resume ExitRoutine
    End Function 'SaveDomainList 

    'For a given IP address, this function would retrieve the corresponding hostname.
    Public Function LookupIPAddress(ByVal strIPaddress As String, _
                                    ByVal blnEstablishSession As Boolean, _
                                    ByRef strNetbiosDomainName As String, _
                                    ByRef strNETBIOSComputerName As String, _
                                    ByRef varErrorInfo As Object) As Boolean
        ' Delegates to the shared PingUtil, which returns the NetBIOS domain and computer names
        ' through the ByRef arguments; varErrorInfo is written only when an error is raised.
        On Error GoTo ErrorRoutine
        Dim blnReturn As Boolean
        Dim iErrNumber As Integer
        Dim strErrDescription As String

        blnReturn = False

        ' Created on first use and kept in m_objPingUtil, so later lookups and
        ' GetComputerDomainName reuse the same instance.
        If m_objPingUtil Is Nothing Then
            m_objPingUtil = New PingUtil
        End If

        If Not m_objPingUtil Is Nothing Then

            blnReturn = m_objPingUtil.LookupIPAddress(strIPaddress, blnEstablishSession, strNetbiosDomainName, strNETBIOSComputerName)
        Else
            'Could not create the Utility object
        End If
ExitRoutine:

        LookupIPAddress = blnReturn
        Exit Function
ErrorRoutine:
        iErrNumber = Err.Number
        strErrDescription = Err.Description

        ' On error, varErrorInfo becomes a two-element array holding the error number at index 0
        ' and the description at index 1, for the caller to report.
        ReDim varErrorInfo(1)
        varErrorInfo(0) = iErrNumber
        varErrorInfo(1) = Err.Description

        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, iErrNumber, strErrDescription, MODULE_NAME, "LookupIPAddress", Nothing)
        End If
        blnReturn = False
        Resume ExitRoutine
    End Function


    'This function checks to ensure that a string entered is in the form of an 
    'IP address. 
    Public Function IsValidIPAddress(ByVal strIPaddress As String) As Boolean
        Dim blnError As Boolean
        Dim varArray As String()
        Dim blnValid As Boolean
        blnValid = False

        ' Trim is used only for the emptiness test; the untrimmed text is split, so leading or
        ' trailing spaces count toward part lengths.
        If Not ISEmpty(Trim(strIPaddress)) Then
            varArray = Split(strIPaddress, ".")

            If Not IsNothing(varArray) Then
                If UBound(varArray) = 3 Then
                    'The address has four parts, the next level of check is 
                    'to see that the first three parts are at most 3 characters long 
                    If Len(varArray(0)) < 4 And Len(varArray(1)) < 4 And Len(varArray(2)) < 4 Then
                        If Not blnError Then
                            blnValid = True
                        End If
                    End If
                End If
                varArray = Nothing
            End If
        End If

        ' Only the part count and the lengths of the first three parts decide this result.
        Return blnValid

    End Function

    ''' <summary>
    ''' Shared by LookupIPAddress and GetComputerDomainName, and Nothing until the first of them
    ''' runs.
    ''' </summary>
    Private m_objPingUtil As PingUtil

    ''' <summary>
    ''' Called from New so the instance starts without a PingUtil, and creation waits until a lookup
    ''' needs one.
    ''' </summary>
    Private Sub InitializeClass()
        m_objPingUtil = Nothing
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeClass()
    End Sub

    ''' <summary>
    ''' Uses the same lazy PingUtil and error-array pattern as LookupIPAddress. It passes the
    ''' credentials and session flag through and returns the NetBIOS domain name by reference.
    ''' </summary>
    Public Function GetComputerDomainName(ByVal strComputerName As String, ByVal blnEstablishSession As Boolean, _
             ByVal strUserName As String, ByVal strPassword As String, ByRef strNetbiosDomainName As String, _
             ByRef varErrorInfo As Object) As Boolean
        On Error GoTo ErrorRoutine
        Dim blnReturn As Boolean
        Dim iErrNumber As Integer
        Dim strErrDescription As String

        blnReturn = False

        If m_objPingUtil Is Nothing Then
            m_objPingUtil = New PingUtil
        End If

        If Not m_objPingUtil Is Nothing Then
            blnReturn = m_objPingUtil.GetComputerDomainName(strComputerName, blnEstablishSession, strUserName, strPassword, strNetbiosDomainName)
        Else
            'Could not create the Utility object
        End If

ExitRoutine:

        GetComputerDomainName = blnReturn
        Exit Function
ErrorRoutine:
        iErrNumber = Err.Number
        strErrDescription = Err.Description

        ReDim varErrorInfo(1)
        varErrorInfo(0) = iErrNumber
        varErrorInfo(1) = Err.Description

        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, iErrNumber, strErrDescription, MODULE_NAME, "GetComputerDomainName", Nothing)
        End If
        blnReturn = False
        Resume ExitRoutine
    End Function

    'Gets the list of computers for the specified domain. 
    'does not loop through as the datacollection does 
    'so it is safe to call with no criteria.
    Public Function GetComputerListForUserProfile(ByVal strDatabaseName As String, _
                                          ByVal strDomainName As String) As Boolean

        ' Follows GetComputerList's check-then-enumerate flow but uses the user profile. Only a
        ' zero count triggers enumeration; any other count, including the -1 from a failed
        ' GetRecordCount, leaves the result True.
        On Error GoTo ErrorRoutine
        Dim blnReturn As Boolean
        Dim iRecCount As Integer
        Dim varComputerList As Object = Nothing
        Dim iCompCount As Object = Nothing
        Dim strCriteria As String
        Dim temp As String = String.Empty


        If BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            temp = "[tblServers]"
        Else
            temp = "[SCPRCOMPtblServers]"
        End If

        strCriteria = "[Domain Name]=" & Quotes(strDomainName)
        blnReturn = True
        iRecCount = GetRecordCount(temp, strDatabaseName, strCriteria)

        If iRecCount = 0 Then

            ' The argument order differs from the ScanProfile call: here iCompCount comes second
            ' and varComputerList third.
            blnReturn = m_objUserProfile.EnumerateDomain(strDomainName, iCompCount, varComputerList, 0)

            If blnReturn Then
                If iCompCount > 0 Then

                    blnReturn = SaveComputerList(strDatabaseName, strDomainName, varComputerList)
                End If
            End If
        End If
ExitRoutine:
        ' Releasing the local list reference here happens on both success and error paths.
        If Not IsNothing(varComputerList) Then
            varComputerList = Nothing
        End If

        GetComputerListForUserProfile = blnReturn
        Exit Function
ErrorRoutine:
        If Not ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetComputerList", Nothing)
        End If
        blnReturn = False
        Resume ExitRoutine
    End Function
End Class
End Namespace
