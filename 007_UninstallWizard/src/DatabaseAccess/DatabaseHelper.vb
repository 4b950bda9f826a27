' Opens and closes late-bound ADO connections and recordsets on SQL Server, taking the server,
' credentials and authentication mode from ADConnectionManager. A caller opens a connection with
' OpenDBConnectionEx, passes it to OpenRecordsetEx to run a query, then releases both with the two
' Close helpers. The open routines report failure through their Boolean result instead of
' throwing, and the close routines ignore errors.
Imports System.Data.SqlClient

Imports Microsoft.VisualBasic

Imports NTFSAuditorCommon

Namespace DatabaseAccess
Module DatabaseHelper

    Public Const PRODUCT_VERSION_NUMBER As String = "2.0"

    Public Const PRODUCT_VERSION_SHORTCUT As String = "NTFS Security Auditorv2.0.lnk"

    Public Const DB_NAME_SETTINGS_DATABASE As String = "ArkInfo.src"

    Public Const SQLDB_NAME_SETTINGS_DATABASE As String = "NTFSSecurityAuditor"

    Public Const DATABASE_PROFILE As String = "DATABASEPROFILE"

    Public Const DATABASE_PROFILE_FILE As String = "DATABASEPROFILE.XML"

    'key name for the Database Details
    Public Const DATABASE_DETAILS As String = "Database Details"

    Public Const DB_NAME_ENUMERATION_DATABASE As String = "ArkMain.lst"

    'SQL Server Details
    Public Const SQL_SERVER_SETTINGS As String = "SQLServerDetails.xml"

    Private g_strClassInstanceID As String = String.Empty

    Public Enum AuthenticationType
        SQLAuthentication = 1
        WindowsAuthentication = 0
    End Enum

    Public Enum DatabaseFormat
        MDB = 0
        SQL = 1
    End Enum

    ''' <summary>
    ''' Puts a new connection object in objCnSrc and opens it on catalog strDestDBId. Returns True
    ''' only when Open succeeds; after a failed Open, objCnSrc can still hold the unopened object.
    ''' </summary>
    Public Function OpenDBConnectionEx(ByRef objCnSrc As Object, ByVal strDestDBId As String) As Boolean

        Dim strCnDSN As String = String.Empty
        Dim strErrorDescription As String = String.Empty
        Dim strDBConnect As String = String.Empty

        Dim l As Integer

        OpenDBConnectionEx = False

        objCnSrc = Nothing

        Try
            objCnSrc = CreateObject("ADODB.Connection")

            ' If the mode matches neither value, no connection string is set, so Open fails and
            ' the function returns False.
            If ADConnectionManager.CurrentAuthMode = AuthenticationType.SQLAuthentication Then
                objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & ADConnectionManager.SQLServerName & _
                    ";Initial Catalog=" & strDestDBId & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & _
                    ADConnectionManager.SQLServerUserPassword
            ElseIf ADConnectionManager.CurrentAuthMode = AuthenticationType.WindowsAuthentication Then
                objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & ADConnectionManager.SQLServerName & _
                     ";Initial Catalog=" & strDestDBId & ";Integrated Security=SSPI"
            End If

            objCnSrc.Open()
            OpenDBConnectionEx = True

        Catch ex As Exception
            l = Err.Number ' Get error number.
            strErrorDescription = Err.Description
            OpenDBConnectionEx = False

        End Try

    End Function


    ''' <summary>
    ''' Closes and releases a connection, and does nothing for a null argument. The trap resumes at
    ''' the next statement, so a failing Close still reaches the line that sets the caller's
    ''' reference to Nothing.
    ''' </summary>
    Public Sub CloseDBConnectionEx(ByRef objCnSrc As Object)

        On Error GoTo errTrap_CloseDBConnectionEx

        Err.Clear()

        If Not objCnSrc Is Nothing Then
            Err.Clear()
            'Only need to close a connection if it's open.
            If objCnSrc.state = 1 Then
                objCnSrc.Close()
            End If

            Err.Clear()
            objCnSrc = Nothing
        End If

        Exit Sub

errTrap_CloseDBConnectionEx:
        Resume Next

    End Sub

    ''' <summary>
    ''' Follows the same pattern as CloseDBConnectionEx: errors are skipped and a non-null reference
    ''' is still cleared.
    ''' </summary>
    Public Sub CloseRecordsetEx(ByRef objRsSrc As Object)

        On Error GoTo errTrap_CloseRecordsetEx

        Err.Clear()

        If Not objRsSrc Is Nothing Then
            Err.Clear()
            'Only need to close a recordset if it's open.
            If objRsSrc.state = 1 Then
                objRsSrc.Close()
            End If

            Err.Clear()
            objRsSrc = Nothing
        End If

        Exit Sub

errTrap_CloseRecordsetEx:
        Resume Next

    End Sub

    ''' <summary>
    ''' The values match ADO's lock-type and cursor-type constants, so they can be passed straight
    ''' to Recordset.Open.
    ''' </summary>
    Public Enum LockType
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum


    Public Enum CursorType
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    ''' <summary>
    ''' Reuses the caller's recordset, closing it first if it is open (state 1), or creates one when
    ''' none is given. It then runs strQuery on objCnSrc with a keyset cursor and optimistic
    ''' locking, so the rows can be scrolled and updated. It returns False on any exception, for
    ''' example bad SQL or a closed connection.
    ''' </summary>
    Public Function OpenRecordsetEx(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String) As Boolean

        OpenRecordsetEx = False

        Try
            If objRsSrc Is Nothing Then
                objRsSrc = CreateObject("ADODB.Recordset")
            End If

            If objRsSrc.state = 1 Then
                objRsSrc.Close()
            End If

            Err.Clear()
            objRsSrc.open(strQuery, objCnSrc, CursorType.adOpenKeyset, LockType.adLockOptimistic)
            OpenRecordsetEx = True


        Catch ex As Exception
            OpenRecordsetEx = False
        End Try

    End Function

End Module

End Namespace
