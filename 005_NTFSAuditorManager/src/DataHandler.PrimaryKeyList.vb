' Seeds tblPrimaryKeyList with a fixed catalogue of report definitions, but only when the table
' holds no rows. Each row pairs a report name with a category ('Standard', 'Server' or 'Built-in')
' and up to ten key-column names. A forward-only recordset is opened on the table only to test
' whether it is empty. The inserts then run straight through the connection object that was passed
' in, and the recordset is closed at the end. Option Strict Off lets the ADO objects be held in
' Object variables and called through late binding, for example the lowercase bof and execute.
Option Strict Off
Option Explicit On

Imports NTFSSecurityAuditorCom
Imports System.Data.OleDb
Imports System.IO
Imports System.Data.SqlClient
Imports NTFSSecurityAuditorCom.DBConnectors
Imports App.SystemReport

Partial Public Class DataHandler
    ''' <summary>
    ''' The parameter is used as an open ADO connection: it is the active connection for
    ''' Recordset.Open and its Execute method runs every insert. It is declared ByRef but never
    ''' reassigned, so the caller's reference is left as it was.
    ''' </summary>
    Private Sub PopulatePrimaryKeyList(ByRef rsprimarykeydb As Object)
        Dim rspk As Object
        ' The recordset is created at run time from its COM ProgID rather than a typed reference,
        ' so ADO has to be registered on the machine. A missing registration shows up here as a
        ' run-time error, not at compile time.
        rspk = CreateObject("ADODB.Recordset")
        ' Select * reads the whole table, yet only emptiness is tested below. The forward-only
        ' cursor is enough because the recordset is never scrolled or updated.
        rspk.Open("Select * from tblPrimaryKeyList", rsprimarykeydb, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockOptimistic)
        ' EOF and BOF are both true only when the recordset has no rows. If even one row exists,
        ' whatever its content, the whole seeding block is skipped. A row added to this list later
        ' will not reach a database that was already seeded.
        If rspk.EOF And rspk.bof Then
            ' Each insert gives twelve values with no column list: report name, category, then ten
            ' key-column slots with unused slots left as ''. The statements depend on the table
            ' having exactly twelve columns in this order. The values are literal SQL text, so any
            ' apostrophe in a new name must be doubled.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Domains-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            ' Every insert passes adExecuteNoRecords as the Options argument and leaves the
            ' RecordsAffected argument empty, so ADO builds no result set for these action
            ' queries.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Domains-Trust','Standard','Domain Names','','','','','','','','','')", , adExecuteNoRecords)
            ' This row uses five key slots. 'Host Name' through 'Security' fill slots one to five,
            ' and slots six to ten stay ''. This keeps the statement at twelve values in all.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Domains-Shares','Standard','Host Name','Share Name','Path','User Name','Security','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Domains-Applications','Standard','Host Name','Application Name','Version','Path','Installed Date','','','','','')", , adExecuteNoRecords)
            ' Names in the 'Standard' and 'Server' groups take the form section, hyphen,
            ' sub-report, for example 'Network Configuration' plus 'IP Configuration'.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Network Configuration-IP Configuration','Standard','Host Name','Network Adapter Name','IP Address','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Network Configuration-Login Profiles','Standard','Host Name','Account Name','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Adapters','Standard','Host Name','Adapter Name','Adapter ID','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Protocols','Standard','Host Name','Protocol Name','','','','','','','','')", , adExecuteNoRecords)
            ' The ampersand is plain text inside a SQL string literal and needs no escaping. Only
            ' an apostrophe inside a value would have to be doubled.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Hot Fixes','Standard','Host Name','Hot Fix','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Operating System Configuration','Standard','Host Name','Operating System','','','','','','','','')", , adExecuteNoRecords)
            ' From here down to the end of the 'Standard' group, each row has 'Host Name' as its
            ' only key and leaves the other nine slots ''.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Printer Info-Printers','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Hardware Info-BIOS Info','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Hardware Info-Disk Drives','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Hardware Info-Physical Memory','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Hardware Info-Processors','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Hardware Info-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Display Configuration-Monitor Info','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Display Configuration-Video Adapter Info','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Internet Explorer Configuration-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Current Status-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Environment Info-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            ' The 'Server' group starts here. Its keys name the object in each report, such as
            ' user, group, share or service, and no longer use 'Host Name'.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Users and Groups-General','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
            ' This name holds a second hyphen inside its sub-report part ('Group-Members'). Any
            ' code that reads these names cannot count on exactly one hyphen.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Users and Groups-Group-Members','Server','Group Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Users and Groups-Privileges','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Users and Groups-Status','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Users and Groups-User-Groups','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Shares','Server','Share Name','Path','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Current Sessions','Server','Client','User','','','','','','','','')", , adExecuteNoRecords)
            ' Slots three and four hold the literal text 'c' and 'd', not '', so they are stored
            ' as non-empty entries. Only slots five to ten are blank.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Disks','Server','Drive','Capacity(MB)','c','d','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Open Files','Server','Share Name','Folder/File Path','Folder/File Name','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Others','Server','Resource Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Printers','Server','Printer Name','Share Name','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Replication','Server','Path','Extent','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Scheduled Tasks','Server','Task Name','','','','','','','','','')", , adExecuteNoRecords)
            ' All six Policies rows share the same layout. The single letters 'a' to 'd' sit in
            ' slots one to four and slots five to ten are ''.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Policies-Account Lockout','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Policies-Audit','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Policies-IP Security','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Policies-Password','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Policies-Security Options','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Policies-User Rights Assignment','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
            ' The three Services rows each use 'Display Name' as their only key.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Services-Control','Server','Display Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Services-Dependency','Server','Display Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Services-General','Server','Display Name','','','','','','','','','')", , adExecuteNoRecords)
            ' The third key is stored with a leading space, exactly as written. The same text
            ' appears again in the Security and System event rows below, so all three event rows
            ' match each other.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Events-Application','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Events-Security','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Events-System','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , adExecuteNoRecords)
            ' The 'Built-in' group starts here. Its report names are full descriptive titles, not
            ' section-hyphen-sub-report pairs, so they can hold spaces, commas and parentheses.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on folders','Built-in','Folderpath','b','c','d','','','','','','')", , adExecuteNoRecords)
            'Folder Permissions #
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of permissions for folders','Built-in','Folderpath','','','','','','','','','')", , adExecuteNoRecords)
            ' The parentheses and ampersand sit inside the quoted name, so the value count stays
            ' at twelve.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of all permissions for folders (Inherited & Explicit)','Built-in','Folderpath','b','c','d','','','','','','')", , adExecuteNoRecords)
            ' The file rows use 'Folder/File Path' as their first key, while the folder rows above
            ' use 'Folderpath'.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on files','Built-in','Folder/File Path','b','c','d','','','','','','')", , adExecuteNoRecords)
            ' The slash in 'Folder/File Path' is ordinary text in the literal.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of permissions for files','Built-in','Folder/File Path','','','','','','','','','')", , adExecuteNoRecords)
            ' Effective Permissions 
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , adExecuteNoRecords)
            'File Permissions #
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on files','Built-in','Folder/File Path','','','','','','','','','')", , adExecuteNoRecords)
            ' The domain and machine reports that follow key on domain and server names instead of
            ' paths.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of trusted and trusting domains','Built-in','Domain Name','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of machines with their OS and service pack','Built-in','Server Name','Domain Name','','','','','','','','')", , adExecuteNoRecords)
            ' The first key here is 'Domain ' with a trailing space, stored exactly as written,
            ' and 'DC Name' is the second key.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of Domain Controllers','Built-in','Domain ','DC Name','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of Windows Servers','Built-in','Server Name','Domain Name','','','','','','','','')", , adExecuteNoRecords)
            ' The commas in this name lie inside the quoted string, so they do not separate
            ' values. The statement still supplies exactly twelve.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of Application Servers (IIS, Exchange Server, SQL Server etc.)','Built-in','Domain','Server Name','','','','','','','','')", , adExecuteNoRecords)
            ' As in other rows, 'c' and 'd' fill slots three and four as non-empty text.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of machines that run TCPIP services (FTP, telnet etc.)','Built-in','Domain','Server Name','c','d','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of machines that have auditing enabled (or disabled)','Built-in','Domain','Server Name','c','d','','','','','','')", , adExecuteNoRecords)
            ' From here through the currently-logged-on report, each row keys only on
            ' 'Domain/Server'.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of Users and Groups','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of User accounts','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of Local and Global groups','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of disabled user accounts','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of locked-out user accounts','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            ' The only apostrophes in this statement are the SQL string delimiters. The
            ' parentheses and period in the name are stored as written.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Password settings of all user accounts (Password never expires etc.','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Members of Local Administrators group','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Log on rights assigned for all accounts (Log on locally etc.)','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('Privileges assigned for all accounts','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of currently logged on users','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            ' The share, printer, drive, task and application reports pair 'Domain/Server' with
            ' one object-specific second key.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of Shares','Built-in','Domain/Server','Share Name','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of Shares with permissions','Built-in','Domain/Server','Share Name','','','','','','','','')", , adExecuteNoRecords)
            ' Slots three and four again carry 'c' and 'd' as literal text.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of printers','Built-in','Domain/Server','Printer Name','c','d','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of machines with their logical drives and their size','Built-in','Domain/Server','Drive','','','','','','','','')", , adExecuteNoRecords)
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of scheduled tasks','Built-in','Domain/Server','Task Name','','','','','','','','')", , adExecuteNoRecords)
            ' This is the last seeded row. The inserts run one by one with no transaction around
            ' them. If one fails, the rows before it stay in the table, and the emptiness test
            ' will then skip all seeding on every later call.
            rsprimarykeydb.execute("insert into tblPrimaryKeyList values ('List of applications installed in a machine','Built-in','Domain/Server','Application Name','','','','','','','','')", , adExecuteNoRecords)


        End If
        ' The recordset is closed only after the inserts, but its contents were fixed when it was
        ' opened, so the new rows do not affect it. No Try/Finally guards this, so an error in any
        ' insert leaves the method before Close runs.
        rspk.Close()
        ' Clearing the variable drops this method's reference to the COM recordset once it is
        ' closed.
        rspk = Nothing

    End Sub
End Class
