' Fills tblPrimaryKeyList in the Archive.src database with a fixed seed of rows. Each row names a
' report or report section, a category ('Standard', 'Server' or 'Built-in'), and then ten text
' slots that hold column-name strings, with unused slots left as empty strings. The table is first
' emptied through DatabaseHelpers.Zap. An ADO connection is then opened on the same path, along
' with a recordset over the table that serves only as an emptiness test, and the inserts run only
' when that test finds no rows. Any exception is written to the log through mGlob.WriteToLog
' rather than passed to the caller, and the Finally block closes whichever ADO object is still
' open. Option Strict Off is what lets the Object-typed ADO handles be called late-bound.
Option Strict Off
Option Explicit On

Imports App.SystemReport
Imports NTFSAuditorCommon

Partial Public Class DataHandler

#Region "Manager.mdb"

    '*****************************************************************
    'Updating new primary key values to the original table
    '*****************************************************************
    Public Sub UpdateNewPrimaryKeys()
        ' Both handles are typed Object and filled through CreateObject, so every member used on
        ' them (execute, EOF, bof, State) is resolved at run time. A misspelled member therefore
        ' fails only when that line runs, and the exception ends up in the Catch block. Starting
        ' them at Nothing lets the Finally block tell whether each object was ever created.
        Dim adoManagerConn As Object = Nothing
        Dim adoManagerRes As Object = Nothing

        ' Everything from the clearing call to the final close sits in this Try, so a failure at
        ' any step is logged and the method returns normally.
        Try
            'Clear temporary table first
            DatabaseHelpers.Zap("tblPrimaryKeyList", mGlob.CurrentPath("Archive.src", True), "")

            ' These are the ADO COM ProgIDs. If ADO is not registered, CreateObject throws, the
            ' Catch logs it, and the Finally finds the handles still Nothing or closed.
            adoManagerConn = CreateObject("ADODB.Connection")
            adoManagerRes = CreateObject("ADODB.Recordset")

            ' The clearing call and this connection use the same mGlob.CurrentPath("Archive.src",
            ' True) value, so the table just cleared is the one checked and filled. If the open
            ' fails, nothing is inserted and control falls through to CloseConnection below.
            If DatabaseHelpers.OpenConnection(adoManagerConn, mGlob.CurrentPath("Archive.src", True)) = True Then

                ' The recordset is never moved, read or edited. It exists only so that the EOF/BOF
                ' test can see whether the table has rows, so the cursor type, lock type and
                ' server-side location matter only for opening it. All inserts go through the
                ' connection, not this recordset.
                If DatabaseHelpers.OpenRecordSet(adoManagerRes, "Select * from tblPrimaryKeyList", adoManagerConn, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockOptimistic, DatabaseHelpers.AdoCursorLocation.adUseServer) = True Then

                    ' A recordset is empty exactly when both EOF and BOF are true. If any row
                    ' survived the clearing step, the whole seed is skipped and the existing rows
                    ' stay untouched, so the fixed rows are never added on top of existing ones.
                    ' Repeated calls leave one copy of each seed row, provided the clearing
                    ' succeeds. The non-short-circuit And reads both properties, which is harmless
                    ' here.
                    If adoManagerRes.EOF And adoManagerRes.bof Then

                        ' The statements give no column list, so values are matched by position.
                        ' Each row must supply exactly twelve values in the table's column order,
                        ' and adding, removing or reordering a table column breaks every insert
                        ' here. The inserts run one at a time with no transaction, so a failure
                        ' midway keeps the rows already added and skips the rest.
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Domains-Summary','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        ' In the 'Standard' group the first value is a 'Group-Section' name and
                        ' the first column-name slot is 'Host Name' in every row. For example,
                        ' 'Domains-Shares' fills five slots (Host Name, Share Name, Path, User
                        ' Name, Security) and leaves the remaining five as '', which adds up to
                        ' twelve values in all.
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Domains-Trust','Standard','Domain Names','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Domains-Shares','Standard','Host Name','Share Name','Path','User Name','Security','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Domains-Applications','Standard','Host Name','Application Name','Version','Path','Installed Date','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Network Configuration-IP Configuration','Standard','Host Name','Network Adapter Name','IP Address','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Network Configuration-Login Profiles','Standard','Host Name','Account Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Adapters','Standard','Host Name','Adapter Name','Adapter ID','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Protocols','Standard','Host Name','Protocol Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Hot Fixes','Standard','Host Name','Hot Fix','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Operating System Configuration','Standard','Host Name','Operating System','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Printer Info-Printers','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-BIOS Info','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Disk Drives','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Physical Memory','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Processors','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Summary','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Display Configuration-Monitor Info','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Display Configuration-Video Adapter Info','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Internet Explorer Configuration-Summary','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Current Status-Summary','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Environment Info-Summary','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)

                        ' The 'Server' rows start their column-name slots with server-side names
                        ' such as 'User Name', 'Group Name' or 'Share Name' instead of 'Host
                        ' Name'. Each one still supplies exactly twelve values.
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-General','Server','User Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-Group-Members','Server','Group Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-Privileges','Server','User Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-Status','Server','User Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-User-Groups','Server','User Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Shares','Server','Share Name','Path','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Current Sessions','Server','Client','User','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        ' The single letters 'c' and 'd' here, like those in later rows, are
                        ' stored exactly as written. Nothing in this method gives them any other
                        ' meaning.
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Disks','Server','Drive','Capacity(MB)','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Open Files','Server','Share Name','Folder/File Path','Folder/File Name','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Others','Server','Resource Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Printers','Server','Printer Name','Share Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Replication','Server','Path','Extent','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Scheduled Tasks','Server','Task Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        ' All six Policies rows carry the same slot values 'a', 'b', 'c', 'd',
                        ' which are stored literally. If one of these rows needs different values,
                        ' it has to be edited separately, because nothing shares them.
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Policies-Account Lockout','Server','a','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Policies-Audit','Server','a','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Policies-IP Security','Server','a','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Policies-Password','Server','a','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Policies-Security Options','Server','a','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Policies-User Rights Assignment','Server','a','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Services-Control','Server','Display Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Services-Dependency','Server','Display Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Services-General','Server','Display Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        ' The leading space in ' Computer Name' is part of the stored string, and
                        ' the same holds for the Security and System event rows. Any code that
                        ' compares against this value must include the space to match.
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Events-Application','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Events-Security','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Events-System','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , mGlob.adExecuteNoRecords)

                        ' The 'Built-in' rows are the widest. This one and the all-permissions and
                        ' file-permissions rows fill eight of the ten slots, and no row in this
                        ' method fills all ten, so at least the last two slots are always ''.
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User Name','Security','Inherited','Apply To','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of permissions for folders','Built-in','Folder Path','Sub-Folders','Owner','User Name','Security','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of all permissions for folders (Inherited & Explicit)','Built-in','Folder Path','Sub-Folders','Owner','User Name','Security','Inherited','Apply To','Type(Inherited & Explicit)','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User Name','Security','Inherited','Apply To','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of permissions for files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User Name','Security','Inherited','Apply To','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','')", , mGlob.adExecuteNoRecords)
                        ' The keyword is written 'Insert' here instead of 'insert'. SQL keywords
                        ' are not case-sensitive, so this row behaves exactly like the others.
                        adoManagerConn.execute("Insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("Insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','')", , mGlob.adExecuteNoRecords)

                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of trusted and trusting domains','Built-in','Domain Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of machines with their OS and service pack','Built-in','Server Name','Domain Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        ' The trailing space in 'Domain ' is stored as part of the value, so it
                        ' will not equal the plain 'Domain' used in later rows.
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of Domain Controllers','Built-in','Domain ','DC Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of Windows Servers','Built-in','Server Name','Domain Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        ' The commas, dots and parentheses inside this name sit within single
                        ' quotes, so SQL takes them as literal text and not as separators. The
                        ' same applies to every other row.
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of Application Servers (IIS, Exchange Server, SQL Server etc.)','Built-in','Domain','Server Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of machines that run TCPIP services (FTP, telnet etc.)','Built-in','Domain','Server Name','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of machines that have auditing enabled (or disabled)','Built-in','Domain','Server Name','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of Users and Groups','Built-in','Domain/Server','Account Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of User accounts','Built-in','Domain/Server','User Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of Local and Global groups','Built-in','Domain/Server','Account Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of disabled user accounts','Built-in','Domain/Server','User Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of locked-out user accounts','Built-in','Domain/Server','User Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        ' The values are spliced straight into the SQL text. A name containing an
                        ' apostrophe would end the string early unless the apostrophe were
                        ' doubled, and none of these names contain one.
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Password settings of all user accounts (Password never expires etc.','Built-in','Domain/Server','User Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Members of Local Administrators group','Built-in','Domain/Server','Member Name','Group Name','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Log on rights assigned for all accounts (Log on locally etc.)','Built-in','Domain/Server','Account Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('Privileges assigned for all accounts','Built-in','Domain/Server','Account Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of currently logged on users','Built-in','Domain/Server','User Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of Shares','Built-in','Domain/Server','Share Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of Shares with permissions','Built-in','Domain/Server','Share Name','Path','User Name','Security','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of printers','Built-in','Domain/Server','Printer Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of machines with their logical drives and their size','Built-in','Domain/Server','Drive','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of scheduled tasks','Built-in','Domain/Server','Task Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                        ' This is the last seed row. Its four application columns match those of
                        ' the 'Domains-Applications' row, only with 'Domain/Server' in place of
                        ' 'Host Name' as the first slot.
                        adoManagerConn.execute("insert into tblPrimaryKeyList values ('List of applications installed in a machine','Built-in','Domain/Server','Application Name','Version','Path','Installed Date','','','','','')", , mGlob.adExecuteNoRecords)

                    End If

                End If

                ' This runs whether or not OpenRecordSet succeeded, as long as the connection
                ' opened. The Finally block later checks State, so a recordset already closed here
                ' is not closed again.
                DatabaseHelpers.CloseRecordset(adoManagerRes, True)

            End If

            ' This is reached even when the connection never opened. The Finally block then guards
            ' the second close attempt with its own State check.
            DatabaseHelpers.CloseConnection(adoManagerConn)

        Catch ex As Exception
            ' Err.Number and Err.Description come from the Visual Basic Err object, which is
            ' filled when the Catch takes the exception. The exception is not rethrown, so a
            ' caller cannot tell that seeding failed, and any rows already inserted stay in the
            ' table.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataHandler", "UpdateNewPrimaryKeys")

        Finally
            ' Anything still open, for example after a failure in the Try block, is closed here
            ' before the references are dropped.
            If Not adoManagerRes Is Nothing AndAlso adoManagerRes.State <> 0 Then
                ' A State of 0 is ADO's closed state, so only a recordset left open by an
                ' exception gets closed here.
                DatabaseHelpers.CloseRecordset(adoManagerRes, True)
            End If

            ' The connection is closed only while its State is nonzero, which means after a
            ' successful open that was not followed by the normal close. Either way, the reference
            ' is then set to Nothing.
            If Not adoManagerConn Is Nothing Then
                If adoManagerConn.State <> 0 Then
                    DatabaseHelpers.CloseConnection(adoManagerConn)
                End If
                adoManagerConn = Nothing
            End If

            ' Here the recordset reference is only dropped. Closing it, when needed, was already
            ' handled above, before the connection was released.
            If Not adoManagerRes Is Nothing Then
                adoManagerRes = Nothing
            End If

        End Try
    End Sub

#End Region

End Class
