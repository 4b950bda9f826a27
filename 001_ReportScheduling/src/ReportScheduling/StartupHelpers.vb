' Runs program startup. It checks that the needed COM components and OCX files can be reached, and
' exercises the Jet/ADO stack by building and then deleting a throwaway database. It prepares the
' working folders and databases for either an Access or a SQL Server back end, and loads and saves
' connection and settings profiles kept as XML. The shared state is the module-level
' GObj_DataHandler together with the ADConnectionManager settings. InitializeForAppChanges reads
' SQLServerDetails.xml through FindDatabase and sets the back end and authentication mode before
' any CheckSQLDBTables or CheckDb call, because those branches test
' ADConnectionManager.BackEndDatabase. Most routines continue past errors with On Error Resume
' Next, or catch them and log through WriteToLog.
Option Strict Off
Option Explicit On
Imports NTFSAuditorCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Module StartupHelpers
	
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'   For error handling/debugging purposes !
	Private Const MODULE_NAME As String = "NTFSAuditor-mMain"
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	
	' Add whatever other API calls and constants that you'll require globally.
	Public Const FILE_ATTRIBUTE_ARCHIVE As Short = &H20s
	Public Const FILE_ATTRIBUTE_HIDDEN As Short = &H2s
	Public Const FILE_ATTRIBUTE_READONLY As Short = &H1s
	Public Const FILE_ATTRIBUTE_SYSTEM As Short = &H4s
	
    ''' <summary>
    ''' Built when the module loads, so InitLog can call GetOs on it before either initializer runs;
    ''' Initialize and InitializeForAppChanges each replace it with a fresh instance.
    ''' </summary>
    Public GObj_DataHandler As New NTFSAuditorManager.DataHandler

    ''' <summary>
    ''' ANSI ("A") entry points, so strings are marshalled as ANSI; callers pass a preallocated
    ''' buffer and its length, and a return value of 0 signals failure.
    ''' </summary>
    Public Declare Function GetFileAttributes Lib "kernel32" Alias "GetFileAttributesA" (ByVal lpFileName As String) As Integer
	Private Declare Function GetSystemWindowsDirectory Lib "kernel32" Alias "GetSystemWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
	Public Declare Function GetEnvironmentVariable Lib "kernel32"  Alias "GetEnvironmentVariableA"(ByVal lpName As String, ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
	Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
	
	Public Const SW_SHOWNORMAL As Short = 1
	Private Const MAX_SUGGESTIONS As Short = 10 ' The max primary key frm free file suggestions.
	
	' Used in LoadComputers...
	Public giCheckEval As Short
	Public gblnSortColumn2 As Boolean
	Public iEnumerationMode As Integer = 0

Public Const GB_EnableCompareTool As Boolean = False


    ''' <summary>
    ''' Shows the About dialog modally and only then reads gVssEvalType, so a state change made
    ''' while the dialog was open decides the result: True unless the evaluation has expired.
    ''' </summary>
    Public Function AskForRegister() As Boolean
        AboutForm.ShowDialog()
        ' Clearing the default form instance makes the next reference to AboutForm build a new
        ' form rather than reuse the closed one.
        AboutForm = Nothing
        AskForRegister = Not (gVssEvalType = VSSEvalType.VSSEvalTypeExpired)
    End Function

	''' <summary>
	''' Same checks as CheckRequiredDlls, but with a different last-but-one ProgID and different DLL
	''' names in the messages for the three .NET components.
	''' </summary>
	Public Function CheckRequiredDlls_tmp() As Boolean
		On Error Resume Next
		Dim Obj As Object
		Dim sErrMsg As String
		
		Dim sComponents() As Object = New Object() {"ADODB.Connection", "ADOX.Catalog", "ADODB.Recordset", "NTFSSecurityAuditorRPT.ARKStandardReports", "NTFSSecurityAuditorSupport.ARKInfo", "NTFSSecAudScheduleMgr.JobScheduler", "VssARK70Lic.Vss_ARK70Evaluation", "NTFSSecurityAuditorUtility.PingUtil"}
		
		CheckRequiredDlls_tmp = True
		sErrMsg = "Date: " & Now & vbCrLf & "The following dll(s)/ocx(s) not found/not registered properly" & vbCrLf & vbCrLf
		
		For Idx As Short = 0 To UBound(sComponents)
			' Under Resume Next, Err keeps its last value, so it is cleared each pass; otherwise
			' one failed CreateObject would mark every later component as missing.
			Err.Clear()
			
			Obj = CreateObject(sComponents(Idx))
			If Err.Number Then
				CheckRequiredDlls_tmp = False
				If sComponents(Idx) <> "VSSUserCtrl.VSSProgBar" Then
					' Keeps the ProgID up to and including its dot and appends "dll". For example,
					' a failure on "ADOX.Catalog" adds "ADOX.dll - " followed by the hex error
					' code and its description.
					sErrMsg = sErrMsg & Left(sComponents(Idx), InStr(sComponents(Idx), ".")) & "dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
				Else
					sErrMsg = sErrMsg & Left(sComponents(Idx), InStr(sComponents(Idx), ".")) & "OCX - " & CStr(Err.Number) & " - " & Err.Description & vbCrLf
				End If
			End If
			Obj = Nothing
		Next Idx
		
		' If the constructor throws, the assignment is skipped and Obj stays Nothing from the
		' loop's last pass. These three checks only add text and leave the result untouched, so
		' their text is logged and shown only when a ProgID check above has already failed.
		Obj = New NTFSAuditorManager.DataHandler
		If Obj Is Nothing Then sErrMsg = sErrMsg & "NTFSAuditorManager.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
		Obj = Nothing
		
		Obj = New NTFSAuditorDomainScanner.ScanProfile
		If Obj Is Nothing Then sErrMsg = sErrMsg & "ARKDomainScanner70.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
		Obj = Nothing
		
		Obj = New NTFSAuditorCommon.ConnectionManager
		If Obj Is Nothing Then sErrMsg = sErrMsg & "ARKConnMgr70.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
		Obj = Nothing
		
		If CheckRequiredDlls_tmp = False Then
			Dim fn As Short = FreeFile
			
			' Append mode creates the log file when it is absent; this is the same file InitLog
			' writes its header to.
			FileOpen(fn, CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), OpenMode.Append)
			PrintLine(fn, sErrMsg)
			FileClose(fn)
			
			MsgBox(sErrMsg, MsgBoxStyle.OkOnly, "NTFSSecurityAuditor - Error")
		End If
	End Function

	''' <summary>
	''' Tries CreateObject on each ProgID in turn. If any fails, the result is False and the
	''' collected list is appended to the error log and shown in a message box. Otherwise the result
	''' is True and nothing is written.
	''' </summary>
	Public Function CheckRequiredDlls() As Boolean
		On Error Resume Next
		Dim Obj As Object
		Dim sErrMsg As String
        Dim sComponents() As Object = New Object() {"ADODB.Connection", "ADOX.Catalog", "ADODB.Recordset", "NTFSSecurityAuditorRPT.ARKStandardReports", "NTFSSecurityAuditorSupport.ARKInfo", "NTFSSecAudScheduleMgr.JobScheduler", "NTFSSecurityAuditorDomainScannerHelper.ScanProfileHelper", "NTFSSecurityAuditorUtility.PingUtil"}
		
		CheckRequiredDlls = True
		sErrMsg = "Date: " & Now & vbCrLf & "The following dll(s)/ocx(s) not found/not registered properly" & vbCrLf & vbCrLf
		
		For Idx As Short = 0 To UBound(sComponents)
			Err.Clear()
			
			Obj = CreateObject(sComponents(Idx))
			If Err.Number Then
				CheckRequiredDlls = False
				If sComponents(Idx) <> "VSSUserCtrl.VSSProgBar" Then
					sErrMsg = sErrMsg & Left(sComponents(Idx), InStr(sComponents(Idx), ".")) & "dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
				Else
					sErrMsg = sErrMsg & Left(sComponents(Idx), InStr(sComponents(Idx), ".")) & "OCX - " & CStr(Err.Number) & " - " & Err.Description & vbCrLf
				End If
			End If
			Obj = Nothing
		Next Idx
		
		Obj = New NTFSAuditorManager.DataHandler
		If Obj Is Nothing Then sErrMsg = sErrMsg & "NTFSAuditorManager.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
		Obj = Nothing
		
		Obj = New NTFSAuditorDomainScanner.ScanProfile
		If Obj Is Nothing Then
			sErrMsg = sErrMsg & "NTFSAuditorDomainScanner.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
			' Only the domain scanner failure is also sent to WriteToLog, in addition to the text
			' collected for the error log.
			WriteToLog(Err.Number, Err.Description, "check domain scanner", "test")
		End If
		Obj = Nothing
		
		Obj = New NTFSAuditorCommon.ConnectionManager
		If Obj Is Nothing Then sErrMsg = sErrMsg & "NTFSAuditorConnMgr.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
		Obj = Nothing
		
		If CheckRequiredDlls = False Then
			Dim fn As Short = FreeFile
			
			FileOpen(fn, CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), OpenMode.Append)
			PrintLine(fn, sErrMsg)
			FileClose(fn)
			
			MsgBox(sErrMsg, MsgBoxStyle.OkOnly, "NTFSSecurityAuditor - Error")
		End If
	End Function
	
	''' <summary>
	''' Returns the full paths of the two grid OCX files that are absent from the System32 folder,
	''' one per line. For example, with a Windows folder of C:\Windows it tests
	''' C:\Windows\System32\MSFLXGRD.OCX. An empty string means both files were found or the Windows
	''' folder could not be determined.
	''' </summary>
	Public Function CheckOtherOcx() As String
		On Error Resume Next
		Dim fn As Short
		Dim sFilePath As String
		Dim sMissingOcxPath As String
		Dim stmp As New VB6.FixedLengthString(255)
		Dim sResult As String
		Dim sMissingFiles(1) As Object
		
		sFilePath = ""
		sMissingOcxPath = ""
		sMissingFiles(0) = "MSFLXGRD.OCX"
		sMissingFiles(1) = "MSHFLXGD.OCX"
		sResult = ""
		
		CheckOtherOcx = ""
		
		' Check Whether Windows System Repository is Accessible or not
		If GetSysWinDir(sFilePath) = True Then
			sFilePath = sFilePath & "\System32\"
		ElseIf GetEnvVariable("SystemRoot", sFilePath) = True Then 
			If Len(Trim(sFilePath)) = 0 Then
				MsgBox("Unable to retrieve the Windows Directory for checking existence of Windows System files." & vbCrLf & "NTFSSecurityAuditor may not work properly.", MsgBoxStyle.Information, "NTFSSecurityAuditor - Error")
				Exit Function
			Else
				sFilePath = sFilePath & "\System32\"
			End If
		Else
			' When both lookups fail, the function returns the empty string with no message, which
			' looks the same as "nothing missing" to the caller.
			Exit Function
		End If
		
		sMissingOcxPath = ""
		For Idx As Short = 0 To UBound(sMissingFiles)
			' Passing ReadOnly + Hidden + System (1 + 2 + 4 = 7) lets Dir also match files
			' carrying those attributes. Dir returns "" when there is no match, which marks the
			' file as missing.
			If Len(Dir(sFilePath & sMissingFiles(Idx), FileAttribute.ReadOnly + FileAttribute.Hidden + FileAttribute.System)) = 0 Then
				sMissingOcxPath = sMissingOcxPath & sFilePath & sMissingFiles(Idx) & vbCrLf
			End If
		Next Idx
		
		If Len(sMissingOcxPath) > 0 Then
			CheckOtherOcx = sMissingOcxPath
		End If
	End Function
	
	''' <summary>
	''' Writes the variable's text into sVal and returns True when the API reports a nonzero length.
	''' On a zero return or a trapped error it returns False and sVal is "".
	''' </summary>
	Private Function GetEnvVariable(ByVal EnvVarName As Object, ByRef sVal As String) As Boolean
		On Error GoTo PROC_ERR
		Dim v_api_ret_val As Integer
		Dim v_temp_val As New VB6.FixedLengthString(255)
		
		GetEnvVariable = True
		sVal = ""
		
		v_api_ret_val = GetEnvironmentVariable(CStr(EnvVarName), v_temp_val.Value, 255)
		
		If v_api_ret_val > 0 Then
			' Get environment variable
			sVal = Replace(v_temp_val.Value, Chr(0), "")
		Else
			sVal = ""
			GetEnvVariable = False
		End If
PROC_EXIT: 
		Exit Function
PROC_ERR: 
        WriteToLog(Err.Number, Err.Description, "mMain", "GetEnvVariable")
		GetEnvVariable = False
		Resume PROC_EXIT
	End Function
	
	''' <summary>
	''' Same pattern as GetEnvVariable: fills strPath from a 255-character buffer with NULs removed,
	''' and returns False with an empty path when the API returns 0 or an error is trapped.
	''' </summary>
	Public Function GetSysWinDir(ByRef strPath As String) As Boolean
		On Error GoTo PROC_ERR
		Dim lngErrResult As Integer
		Dim strSysWinDir As New VB6.FixedLengthString(255)
		
		GetSysWinDir = True
		lngErrResult = GetSystemWindowsDirectory(strSysWinDir.Value, 255)
		If lngErrResult > 0 Then
			strPath = Replace(strSysWinDir.Value, Chr(0), "")
		Else
			strPath = ""
			GetSysWinDir = False
			Exit Function
		End If
PROC_EXIT: 
		Exit Function
PROC_ERR: 
        WriteToLog(Err.Number, Err.Description, "mMain", "GetSysWinDir")
		GetSysWinDir = False
		Resume PROC_EXIT
	End Function
	
	' Check if MDAC (Microsoft data access components) is installed.
	Public Sub CheckMDAC()
		On Error Resume Next

        Dim GRS_Catalog, GRS_Connection As Object
		
		' Check if all is well with the ADO/DAO.  Try to open a database ?
		frmSplash.Lbldbcheck.Text = "Removing old information"
		frmSplash.Refresh()
		
		' Delete old databases!
		Kill(CurrentPath("*.ldb", True))
		Kill(CurrentPath("*.ark", True))
		Kill(CurrentPath("*.mdb", True))
		
		Err.Clear()
		
		frmSplash.Lbldbcheck.Text = "Checking data access components..."
		frmSplash.Refresh()
		
		GRS_Catalog = CreateObject("ADOX.Catalog")
		If Err.Number <> 0 Then
			MsgBox("Unable to create MDAC component." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
			End
		End If
		' Creates an empty Jet 4.0 database file named Test.mdb in the application folder.
		GRS_Catalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source =" & CurrentPath("Test.mdb", True))
		If Err.Number <> 0 Then
			MsgBox("Unable to create test database." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
			Kill(CurrentPath("Test.mdb", True))
			GRS_Catalog = Nothing
			End
		End If
		
		GRS_Catalog = Nothing
		
		GRS_Connection = CreateObject("ADODB.Connection")
		If Err.Number <> 0 Then
			MsgBox("Unable to create MDAC component." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
			End
		End If
		System.Windows.Forms.Application.DoEvents()

        If OpenConnection(GRS_Connection, CurrentPath("Test.mdb", True)) = False Then
            MsgBox("Unable to open the test database." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            CloseConnection(GRS_Connection)
            Kill(CurrentPath("Test.mdb", True))
            End
        End If
		System.Windows.Forms.Application.DoEvents()

        ' Jet DDL covering the text, integer, logical and memo column types, followed by a one-row
        ' insert, so a broken provider shows up here and not later during real work.
        GRS_Connection.Execute("Create table [test table] ([field one] text(12), [field two] integer, [field three] logical, [field four] Memo)")
        If Err.Number <> 0 Then
            MsgBox("Unable to create table." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            CloseConnection(GRS_Connection)
            Kill(CurrentPath("Test.mdb", True))
            End
        End If
		System.Windows.Forms.Application.DoEvents()

        GRS_Connection.Execute("insert into [test table] values ('one', 2, true,'Test')")
		If Err.Number <> 0 Then
			MsgBox("Unable to insert data.", MsgBoxStyle.Critical)
            CloseConnection(GRS_Connection)
            Kill(CurrentPath("Test.mdb", True))
            End
		End If
        ' The test database is deleted on success too, so each run starts without it.
        CloseConnection(GRS_Connection)
        Kill(CurrentPath("Test.mdb", True))
		
		Err.Clear()
		
		frmSplash.Lbldbcheck.Text = "Checking default databases...."
		frmSplash.Refresh()
		
		' Cleared just before the constructor so that the Err check below reacts only to a failure
		' creating DataHandler.
		Err.Clear()
		
		Dim dataHandle As New NTFSAuditorManager.DataHandler
		
		If Err.Number <> 0 Then
			MsgBox("The dependency file, NTFSAuditorManager.dll is missing", MsgBoxStyle.Critical, "NTFS Security Auditor")
			End
		End If
		
		' The handler is pointed at the application folder (CurrentPath with an empty name) before
		' any CheckDb call.
		dataHandle.GStr_Path = CurrentPath("", True)
		
		' Create the basic db's (if necc.)
		dataHandle.CheckDb("DomainList")
		dataHandle.CheckDb("Filter")
		dataHandle.CheckDb("TempScheduleInfo")
		dataHandle.CheckDb("EvalSettings")
		
		' SQL tables are checked only for a SQL back end, and only when IsValidDBInputs accepts
		' the server, a flag that is True for Windows authentication, the user name and the
		' password.
		If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
			If IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
				dataHandle.CheckSQLDBTables("DomainList")
				dataHandle.CheckSQLDBTables("Filter")
				dataHandle.CheckSQLDBTables("TempScheduleInfo")
				dataHandle.CheckSQLDBTables("EvalSettings")
			End If
		End If
		dataHandle = Nothing
	End Sub
	
	''' <summary>
	''' Startup sequence for the main program: folders, connection manager, clearing the list
	''' tables, SQL tables, loading the domain list, printer check, then the local databases. If the
	''' SQL recordset cannot be opened, the early Return skips everything after it, including the
	''' printer check and the CheckDb calls.
	''' </summary>
	Public Sub Initialize()
		On Error Resume Next
		
		Dim objJob As Object
		Dim mstSQLCN As Object = Nothing
		Dim mstSQLRS As Object = Nothing
		
		' *** 2. Directory checkups (Export) ***
		If System.IO.Directory.Exists(CurrentPath("Export", True)) = False Then
			MkDir(CurrentPath("Export", True))
		End If
		
		If System.IO.Directory.Exists(CurrentPath("Settings", True)) = False Then
			MkDir(CurrentPath("Settings", True))
		End If

		gobjConnectionMGR = New ConnectionManager
		CreateScanProfileFromFavorites()

        GObj_DataHandler = New NTFSAuditorManager.DataHandler
        
		
		Call frmSplash.Refresh()
		
		' The same four table names are passed to Zap against ARKMain.lst; the SQL copies of these
		' tables are handled by ZapSQLTable at the end.
		Zap("tblDomains", CurrentPath("ARKMain.lst", True), "")
		Zap("tblServers", CurrentPath("ARKMain.lst", True), "")
		Zap("tblADDomains", CurrentPath("ARKMain.lst", True), "")
		Zap("tblADServers", CurrentPath("ARKMain.lst", True), "")
		
		If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
			If IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
				
				frmSplash.Lbldbcheck.Text = "Creating SQL databases..."
				frmSplash.Refresh()

                GObj_DataHandler.CheckSQLDBTables("DomainList") ' Create DomainList DB
				GObj_DataHandler.CheckSQLDBTables("Filter") ' Create Filter DB
				GObj_DataHandler.CheckSQLDBTables("TempScheduleInfo") ' Create Schedule DB
				GObj_DataHandler.CheckSQLDBTables("EvalSettings")
				GObj_DataHandler.CheckSQLDBTables("Enumerator") ' Create Enumerator DB
				GObj_DataHandler.CheckSQLDBTables("Power Search") ' Create Query DB
			End If
		End If
		
		TreeLastRefreshed = Now
		' Late-bound COM object; under Option Strict Off its members are resolved at run time, so
		' a misspelled member name fails only when the line runs.
		objJob = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
		
		objJob.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
		' For Access, ARKInfo is given only the list file path. For SQL, it also gets the
		' recordset opened below.
		If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
			objJob.IsMDB = True
			objJob.GetDomainList(CurrentPath("ARKMain.lst", True))
		ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
			If IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
				objJob.IsMDB = False
                GObj_DataHandler.CheckSQLDBTables("DomainList")
                ' "where 1=2" returns no rows but still carries the table's columns. The
                ' connection is named "NTFSSecurityAuditor-" plus the machine name, the same tag
                ' that ZapSQLTable receives later.
                If GetSQLRecordSet(mstSQLCN, mstSQLRS, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [" & "MainDBtblDomains" & "] where 1=2") = False Then
                    Return
                End If
				objJob.rsSQLConnct = mstSQLRS
				objJob.GetDomainList(CurrentPath("ARKMain.lst", True))
			End If
		End If
		
		' The recordset is closed before its connection.
		If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
			CloseRecordsetEx(mstSQLRS)
			CloseDBConnectionEx(mstSQLCN)
		End If
		
		
		objJob = Nothing
		
		If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
			Call GetAppEvalComputerListCount(giAppEvaluationComputerCount)
		End If
		
		frmSplash.Lbldbcheck.Text = "Checking connected printers..."
		frmSplash.Refresh()
		' Reset first because HasPrinter can only set the flag to True.
		MainForm.ISPrinterAvailable = False
		Call HasPrinter()
		
		GObj_DataHandler.GStr_Path = CurrentPath("", True)
		
		GObj_DataHandler.CheckDb("Filter") 'Create Filter DB
		
		frmSplash.Lbldbcheck.Text = "Creating databases..."
		frmSplash.Refresh()

        GObj_DataHandler.CheckDb("DomainList") ' Create DomainList DB
		GObj_DataHandler.CheckDb("Enumerator") ' Create Enumerator DB
		GObj_DataHandler.CheckDb("Power Search") ' Create Query DB
		GObj_DataHandler.CheckDb("Archive") ' Archive history (Archive.src): kept when it exists
		If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
			If IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
				' Table names are wrapped in brackets and use the same connection tag as the
				' recordset above.
				Call ZapSQLTable("[" & "MainDBtblDomains" & "]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
				Call ZapSQLTable("[" & "MainDBtblServers" & "]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
				Call ZapSQLTable("[" & "MainDBtblADDomains" & "]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
				Call ZapSQLTable("[" & "MainDBtblADServers" & "]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
			End If
		End If

	End Sub
	
	' Check for printers for the setup!
	' If MainForm.IsPrinterAvailable then: OK - we have a printer
	Public Sub HasPrinter()
		Dim oPrint As Object
		On Error Resume Next
		
		For	Each oPrint In Drawing.Printing.PrinterSettings.InstalledPrinters
			MainForm.ISPrinterAvailable = True
		Next oPrint
	End Sub
	
	Public Sub InitLog()
		On Error Resume Next
		Dim FNo As Short
		Dim BlnStart As Boolean
		
		FNo = FreeFile
		
		' Existence is tested before FileOpen because Append mode creates the file. The header is
		' therefore written only when the log is new.
		BlnStart = (Len(Dir(CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))) = 0)
		FileOpen(FNo, CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), OpenMode.Append)
		
		If BlnStart Then
			PrintLine(FNo, Space(24) & "NTFS Security Auditor v2.0" & Space(1) & "Error Log")
			PrintLine(FNo, "-----------------------------------------------------------------------------------------------------------")
			PrintLine(FNo, "Copyright © 2011 Contoso Ltd. All Rights Reserved.")
			PrintLine(FNo, "-----------------------------------------------------------------------------------------------------------")
			PrintLine(FNo, "Current Server   : " & Environ("COMPUTERNAME"))
            PrintLine(FNo, "Operating System : " & GObj_DataHandler.GetOs(Environ("COMPUTERNAME")))
            PrintLine(FNo, "-----------------------------------------------------------------------------------------------------------")
        End If
		
		FileClose(FNo)
	End Sub
	
	''' <summary>
	''' Loads the "Profile Details" table from the XML file into ADConnectionManager.ConnectionTable
	''' and keys it on "Domain Name" when that column exists. A missing file or a file with no
	''' tables leaves the current table as it is. If the file lacks that table, ConnectionTable
	''' becomes Nothing and the next access throws, which is caught and logged.
	''' </summary>
	Public Sub ReadExistingConnection(ByVal strFilePath As String)
		Dim ds As New DataSet("CONNECTIONPROFILE")
		Dim selDataRows() As DataRow
        Try

            Dim blnLogonContextStatus As Boolean
			Dim blnIsCredentialSaved As Boolean

            If System.IO.File.Exists(strFilePath) = False Then
                Exit Sub
            End If

            ds.ReadXml(strFilePath)

            If ds.Tables.Count <= 0 Then
                Exit Sub
            End If

            If (ds.Tables.Count > 0) Then


                ADConnectionManager.ConnectionTable = ds.Tables("Profile Details")
                If ADConnectionManager.ConnectionTable.Columns.Contains("Domain Name") Then
                    ADConnectionManager.ConnectionTable.PrimaryKey = New DataColumn() {ADConnectionManager.ConnectionTable.Columns("Domain Name")}
                End If

                For Each dr As DataRow In ADConnectionManager.ConnectionTable.Rows
                    ' ReadXml without a schema loads values as text, so CBool converts
                    ' "true"/"false". A missing or non-Boolean value throws, which ends the loop
                    ' and is logged, so later rows keep their stored status.
                    blnLogonContextStatus = CBool(dr("Is LogonContext"))
                    blnIsCredentialSaved = CBool(dr("Is Credential Saved"))

                    ' A row keeps its saved status only when both the logon-context flag and the
                    ' saved-credential flag are True; otherwise it is shown as not connected.
                    If blnLogonContextStatus = False Or blnIsCredentialSaved = False Then
                        dr("Connection Status") = "Not Connected"
                    End If

                Next dr

            End If

            If ADConnectionManager.ConnectionTable.Rows.Count <= 0 Then
                Exit Sub
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "LoadExistingConnection")
        Finally
            selDataRows = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites the file only when it already exists, so this never creates
    ''' ConnectionDetails.xml; errors are logged and swallowed.
    ''' </summary>
    Public Sub WriteExistingConnection(ByVal strFilePath As String)
        Try
            If System.IO.File.Exists(strFilePath) = False Then
                Exit Sub
            End If
            ADConnectionManager.ConnectionTable.WriteXml(strFilePath)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "WriteExistingConnection")
        End Try
    End Sub

    ''' <summary>
    ''' Forest counterpart of ReadExistingConnection: the same "Profile Details" table and the same
    ''' status rule, but it fills ForestConnectionTable and keys it on "DC Name".
    ''' </summary>
    Public Sub ReadExistingForestConnection(ByVal strFilePath As String)
        Dim ds As New DataSet("FORESTPROFILE")

        Dim selDataRows() As DataRow
        Try

            Dim blnLogonContextStatus As Boolean
            Dim blnIsCredentialSaved As Boolean

            If System.IO.File.Exists(strFilePath) = False Then
                Exit Sub
            End If

            ds.ReadXml(strFilePath)

            If ds.Tables.Count <= 0 Then
                Exit Sub
            End If

            If (ds.Tables.Count > 0) Then


                ADConnectionManager.ForestConnectionTable = ds.Tables("Profile Details")
                If ADConnectionManager.ForestConnectionTable.Columns.Contains("DC Name") Then
                    ADConnectionManager.ForestConnectionTable.PrimaryKey = New DataColumn() {ADConnectionManager.ForestConnectionTable.Columns("DC Name")}
                End If

                For Each dr As DataRow In ADConnectionManager.ForestConnectionTable.Rows
                    blnLogonContextStatus = CBool(dr("Is LogonContext"))
                    blnIsCredentialSaved = CBool(dr("Is Credential Saved"))

                    If blnLogonContextStatus = False Or blnIsCredentialSaved = False Then
                        dr("Connection Status") = "Not Connected"
                    End If

                Next dr

            End If

            If ADConnectionManager.ForestConnectionTable.Rows.Count <= 0 Then
                Exit Sub
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "ReadExistingForestConnection")
        Finally
            selDataRows = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as WriteExistingConnection: an absent file is not created.
    ''' </summary>
    Public Sub WriteExistingForestConnection(ByVal strFilePath As String)
        Try
            If System.IO.File.Exists(strFilePath) = False Then
                Exit Sub
            End If
            ADConnectionManager.ForestConnectionTable.WriteXml(strFilePath)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "WriteExistingForestConnection")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first table by position and its columns by index: 0 is the server, 1 the user, and
    ''' 2 a flag where "true" in any case selects SQL authentication. For example, a row ("SRV01",
    ''' "auditor", "TRUE") sets SQL authentication with user auditor. Each row overwrites the
    ''' previous one, so the last row wins.
    ''' </summary>
    Public Sub ReadExistingSettingsInfo(ByVal strFilePath As String)
        Dim ds As New DataSet("SQLServerPROFILE")
        Dim selDataRows() As DataRow
        Dim myTable As DataTable
        Try
            If System.IO.File.Exists(strFilePath) = False Then
                Exit Sub
            End If

            ds.ReadXml(strFilePath)

            If ds.Tables.Count <= 0 Then
                Exit Sub
            End If

            If (ds.Tables.Count > 0) Then
                myTable = ds.Tables(0)
                If myTable Is Nothing Then
                    Exit Sub
                End If

                For Each dr As DataRow In myTable.Rows
                    ADConnectionManager.SQLServerName = dr(0).ToString()

                    If String.Equals(CStr(dr(2)), "true", StringComparison.InvariantCultureIgnoreCase) Then
                        ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication
                    Else
                        ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication
                    End If
                    ADConnectionManager.SQLServerUserName = dr(1).ToString()
                Next dr

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "ReadExistingSettingsInfo")
        Finally
            selDataRows = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' FIND whether this scheduler exists in SQl/ in mdb?
    ''' </summary>
    ''' <param name="FilePath"></param>
    ''' <param name="blnIsWindows"></param>
    ''' <param name="strSQLServerName"></param>
    ''' <param name="strSQlServerUserName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindDatabase(ByVal FilePath As String, ByRef blnIsWindows As Boolean, ByRef strSQLServerName As String, ByRef strSQlServerUserName As String) As String
        Dim selDataRows() As DataRow
        Dim m_db As String = String.Empty
        Dim ds As New DataSet("DATABASEPROFILE")
        Try
            If System.IO.File.Exists(FilePath) = False Then
                Exit Try
            End If
            ds.ReadXml(FilePath)
            If ds.Tables.Count <= 0 Then
                Exit Try
            End If
            ' The filter keeps rows whose DATABASE value differs from the text Quotes produces,
            ' and Exit For means only the first kept row fills the outputs. When the file is
            ' missing, has no tables or has no such row, the function returns "" and leaves the
            ' ByRef arguments untouched.
            selDataRows = ds.Tables("Database Details").Select("[" & "DATABASE" & "]<>" & Quotes(""))
            For Each dr As DataRow In selDataRows
                m_db = dr("DATABASE").ToString()
                ' Under Option Strict Off the text converts implicitly to Boolean. Text other than
                ' True or False throws after DATABASE has been read, so the function returns that
                ' value while the server and user outputs keep what the caller passed in.
                blnIsWindows = dr("Iswindows").ToString()
                strSQLServerName = dr("SQLServerName").ToString()
                strSQlServerUserName = dr("SQLServerUserName").ToString()
                Exit For
            Next dr
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindDatabase")
        End Try
        Return m_db
    End Function

	    ''' <summary>
    ''' FIND EnumMode in sql.
    ''' </summary>
    ''' <param name="FilePath"></param>
    ''' <param name="EnumMode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindEnumMode(ByVal FilePath As String, ByRef EnumMode As Integer) As Boolean
        Dim selDataRows() As DataRow
        Dim m_db As String = String.Empty
        Dim ds As New DataSet("DATABASEPROFILE")
        FindEnumMode = False
        Try
            If System.IO.File.Exists(FilePath) = False Then
                Exit Try
            End If
            ds.ReadXml(FilePath)
            If ds.Tables.Count <= 0 Then
                Exit Try
            End If
            selDataRows = ds.Tables("Database Details").Select("[" & "DATABASE" & "]<>" & Quotes(""))
            For Each dr As DataRow In selDataRows
                m_db = dr("DATABASE").ToString()
                EnumMode = dr("EnumMode")
                FindEnumMode = True
                Exit For
            Next dr
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindEnumMode")
        End Try
    End Function


    ''' <summary>
    ''' Startup variant used when the back end can change. It creates default settings when none
    ''' exist, chooses Access or SQL Server and the authentication mode from SQLServerDetails.xml,
    ''' then repeats the Initialize steps. Finally it loads saved domain connections from
    ''' ConnectionDetails.xml.
    ''' </summary>
    Public Sub InitializeForAppChanges()
        On Error Resume Next

        Dim objJob As Object
        Dim mstSQLCN As Object = Nothing
        Dim mstSQLRS As Object = Nothing
        ' *** 2. Directory checkups (Export) ***
        If System.IO.Directory.Exists(CurrentPath("Export", True)) = False Then
            MkDir(CurrentPath("Export", True))
        End If

        If System.IO.Directory.Exists(CurrentPath("Settings", True)) = False Then
            MkDir(CurrentPath("Settings", True))
        End If
        If System.IO.File.Exists(System.IO.Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml")) = False Then
            ' When no settings file exists, one is written with "MDB" as the back end and Windows
            ' authentication off, and the run is marked as a first load.
            CheckandCreateDatabaseSettings(System.IO.Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml"), "MDB", False, "", "", ADConnectionManager.EnumerationMode)
            IsFirstTimeLoad = True
        End If

        Dim blnIsWindows As Boolean = False
        Dim strBackEndDatabase As String = System.IO.Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml")
        Dim strSQLSERVER As String = ADConnectionManager.SQLServerName
        Dim strSQLUSER As String = ADConnectionManager.SQLServerUserName
        ' The server and user variables are pre-filled with the current values, so if FindDatabase
        ' reads nothing they come back unchanged.
        Dim strBackEndDatabaseType As String = FindDatabase(strBackEndDatabase, blnIsWindows, strSQLSERVER, strSQLUSER)
        ADConnectionManager.SQLServerUserName = strSQLUSER
        ADConnectionManager.SQLServerName = strSQLSERVER

        ' Only the exact text "MDB" selects Access. Any other value selects SQL Server,
        ' including the empty string returned for a missing or unreadable file.
        Select Case strBackEndDatabaseType
            Case "MDB"
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            Case Else
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
        End Select
        
        ' blnIsWindows stays False when the settings file yields no row. In that case SQL
        ' authentication is chosen, and the password is fetched for the user name just read.
        If blnIsWindows = False Then
            ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication
            ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(ADConnectionManager.SQLServerUserName)
        Else
            ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication
        End If
        
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If blnIsWindows = False Then
                ' Or evaluates all three tests. With SQL authentication, an empty server, user or
                ' password marks the run as a first load.
                If String.IsNullOrEmpty(ADConnectionManager.SQLServerName) = True Or String.IsNullOrEmpty(ADConnectionManager.SQLServerUserName) = True Or String.IsNullOrEmpty(ADConnectionManager.SQLServerUserPassword) = True Then
                    IsFirstTimeLoad = True
                End If
            End If
        End If

        NTFSAuditorCommon.mGlob.CheckEval(False)
        CreateScanProfileFromFavorites()

        ' A fresh handler replaces the module instance before any table or database check runs.
        GObj_DataHandler = New NTFSAuditorManager.DataHandler

        Zap("tblDomains", CurrentPath("ARKMain.lst", True), "")
        Zap("tblServers", CurrentPath("ARKMain.lst", True), "")
        Zap("tblADDomains", CurrentPath("ARKMain.lst", True), "")
        Zap("tblADServers", CurrentPath("ARKMain.lst", True), "")


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                GObj_DataHandler.CheckSQLDBTables("DomainList") ' Create DomainList DB
                GObj_DataHandler.CheckSQLDBTables("Filter") ' Create Filter DB
                GObj_DataHandler.CheckSQLDBTables("TempScheduleInfo") ' Create Schedule DB
                GObj_DataHandler.CheckSQLDBTables("EvalSettings")

            End If
        End If

        TreeLastRefreshed = Now
        objJob = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")

        objJob.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objJob.IsMDB = True
            objJob.GetDomainList(CurrentPath("ARKMain.lst", True))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                objJob.IsMDB = False
                GObj_DataHandler.CheckSQLDBTables("DomainList")
                If GetSQLRecordSet(mstSQLCN, mstSQLRS, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [" & "MainDBtblDomains" & "] where 1=2") = False Then
                    ' As in Initialize, this Return skips everything below, including the local
                    ' database checks and reading ConnectionDetails.xml.
                    Return
                End If
                objJob.rsSQLConnct = mstSQLRS
                objJob.GetDomainList(CurrentPath("ARKMain.lst", True))
            End If
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseRecordsetEx(mstSQLRS)
            CloseDBConnectionEx(mstSQLCN)
        End If


        objJob = Nothing

        If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
            Call GetAppEvalComputerListCount(giAppEvaluationComputerCount)
        End If

        ' Reset because HasPrinter only ever sets the flag to True.
        MainForm.ISPrinterAvailable = False
        Call HasPrinter()

        GObj_DataHandler.GStr_Path = CurrentPath("", True)
        GObj_DataHandler.CheckDb("Filter") ' Create Filter DB

        GObj_DataHandler.CheckDb("DomainList") ' Create DomainList DB
        ' The local list differs from Initialize: it adds Schedule, TempScheduleInfo and Reports,
        ' and does not include Archive.
        GObj_DataHandler.CheckDb("Schedule")
        GObj_DataHandler.CheckDb("Enumerator") ' Create Enumerator DB
        GObj_DataHandler.CheckDb("TempScheduleInfo") ' Create Schedule DB
        GObj_DataHandler.CheckDb("Reports") ' Create Reports DB
        GObj_DataHandler.CheckDb("Power Search") ' Create Query DB


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                Call ZapSQLTable("[" & "MainDBtblDomains" & "]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                Call ZapSQLTable("[" & "MainDBtblServers" & "]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                Call ZapSQLTable("[" & "MainDBtblADDomains" & "]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                Call ZapSQLTable("[" & "MainDBtblADServers" & "]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
            End If
        End If


        ' Runs last, after the back end and databases are set up; it fills
        ' ADConnectionManager.ConnectionTable and marks entries without a saved credential as not
        ' connected.
        ReadExistingConnection(System.IO.Path.Combine(CurrentPath("Settings", True), "ConnectionDetails.xml"))

    End Sub
    
End Module
End Namespace
