' Keeps a registry of ConnectAsInfo objects in one private VB Collection, keyed by the lowercased
' connection ID, so that lookups, adds, updates and removes all ignore the case of the caller's
' ID. A caller gets a free key with GetUniqueConnectionID, registers the object with
' AddConnection, then reads single fields through GetInfo or the whole object through
' GetConnectionObject. Most members run under On Error Resume Next. They treat a failed
' Collection.Item or Remove on a missing key as "not found" and return False or a default value
' instead of raising an exception. The constructor creates the collection and Finalize empties it.
#Region " Namespace Imports "

Imports System

#End Region

#Region " NTFSAuditorCommon.ConnectionManager Class "

''' <summary>
''' The ProgId attribute gives the class a COM ProgID, so COM clients can create it by that name.
''' </summary>
<System.Runtime.InteropServices.ProgId("ConnectionManager_NET.ConnectionManager")> Public Class ConnectionManager

#Region " Connection Related Enumerations "

    ' Enumeration that stores the status of a connection.
    Enum ConMGRConnectionStatusEnum As Integer
        ''' <summary>
        ''' GetConnectionStatus returns this value when the ID is not in the collection.
        ''' </summary>
        ConMGRConnectionStatusUnknown = -1
        ConMGRConnectionStatusNotConnected = 0
        ConMGRConnectionStatusConnected = 1
    End Enum

    ' Enumeration that stores the various properties of a connection.
    Enum ConMGRPropertyEnum As Integer
        ''' <summary>
        ''' GetInfo below serves only HostName, UserName, Password, LoginCanceled, ConnectionStatus
        ''' and the two error values. DomainName and ConnectionID fall to its Case Else and yield
        ''' Nothing.
        ''' </summary>
        ConMgrPropertyDomainName = 0
        ConMgrPropertyHostName = 1
        ConMgrPropertyUserName = 2
        ConMgrPropertyPassword = 3
        ConMgrPropertyLoginCanceled = 4
        ConMgrPropertyConnectionID = 5
        ConMgrPropertyConnectionStatus = 6
        ConMgrPropertyLastConnectionError = 7
        ConMgrPropertyLastConnectionErrorDesc = 8
    End Enum
#End Region

#Region " Connection Manager's Local Variables"

    ''' <summary>
    ''' Holds ConnectAsInfo objects keyed by lowercased connection ID; it is Nothing only before the
    ''' constructor runs or after DestroyCollection.
    ''' </summary>
    Private colServerConnectionObjects As Collection

#End Region

#Region " GetUniqueKey Method "

    ''' <summary>
    ''' Returns, through the ByRef argument, a lowercased ID that is not yet a key, adding "-n"
    ''' suffixes when the plain ID is taken.
    ''' </summary>
    Public Sub GetUniqueConnectionID(ByRef strCurrentIDValue As String)
        On Error Resume Next
        Dim bToContinue As Boolean
        Dim nNewKey As Short
        Dim objTmp As ConnectAsInfo
        Dim strNewIDValue As String

        'Convert the ID value to the lower case
        strNewIDValue = LCase(strCurrentIDValue)

        'Test If Connection Object Collection Is Created And Has Objects
        If EnsureCollectionCreated() = True Then

            ' Cleared so the Err.Number test below reflects only this lookup, which raises an
            ' error when the key is missing.
            Err.Clear()

            'Check If An Object With The specified Name Already Exist In The Colleciton
            objTmp = colServerConnectionObjects.Item(strNewIDValue)

            'If No Error....It Means That A Variable With The Same Name Already Exists
            If Err.Number = 0 Then
                bToContinue = True
                nNewKey = 1

                Dim strBaseIDValue As String = strNewIDValue
                ' Suffixes count up from 1 on the unsuffixed base. For example, with "srv" and
                ' "srv-1" present, "srv-1" is found, then "srv-2" fails the lookup and is
                ' returned.
                Do While bToContinue = True
                    strNewIDValue = strBaseIDValue & "-" & nNewKey
                    Err.Clear()
                    objTmp = colServerConnectionObjects.Item(strNewIDValue)
                    If Err.Number <> 0 Then
                        bToContinue = False
                    End If
                    nNewKey += 1
                Loop
            End If
        End If

        ' Even with no collision, or with an empty collection, the caller's ID comes back
        ' lowercased.
        strCurrentIDValue = strNewIDValue
    End Sub

#End Region

#Region " Add/Remove/Update Connection Methods "

    ''' <summary>
    ''' Registers the object under its own lowercased ConnectionID. It returns False when the object
    ''' or collection is Nothing or the key is already taken, and then leaves the existing entry
    ''' untouched. It checks for Nothing rather than calling EnsureCollectionCreated, so it works on
    ''' an empty collection.
    ''' </summary>
    Public Function AddConnection(ByRef objConnectAsInfo As ConnectAsInfo) As Boolean
        On Error Resume Next
        Dim bStatus As Boolean
        Dim objTmp As ConnectAsInfo

        Dim strID As String

        bStatus = False

        If objConnectAsInfo Is Nothing = True Then Exit Function
        If colServerConnectionObjects Is Nothing = True Then Exit Function

        'Get the Connection ID
        strID = LCase(objConnectAsInfo.GetInfo(ConMGRPropertyEnum.ConMgrPropertyConnectionID))

        ' A missing key raises an error that Resume Next skips, so the assignment below does not
        ' happen and objTmp stays Nothing, which signals a free key.
        Err.Clear()

        'Check If An Object With The specified Name Already Exist In The Colleciton
        objTmp = colServerConnectionObjects.Item(strID)

        'If No Object Was Found....Add The New One
        If objTmp Is Nothing = True Then
            colServerConnectionObjects.Add(objConnectAsInfo, strID)
            bStatus = True
        End If

        Err.Clear()

        AddConnection = bStatus
    End Function

    ''' <summary>
    ''' Returns True only when the lowercased ID was present and removed; a blank ID or an empty
    ''' collection returns False without touching the collection.
    ''' </summary>
    Public Function RemoveConnection(ByVal strConnectionID As String) As Boolean
        On Error Resume Next
        Dim bStatus As Boolean
        bStatus = False

        'Check If ID is null
        If Len(Trim(strConnectionID)) = 0 Then Exit Function

        'Check If Connection Object Collection Is Nothing
        If EnsureCollectionCreated() = False Then Exit Function

        Err.Clear()
        colServerConnectionObjects.Remove(LCase(strConnectionID))
        If Err.Number = 0 Then bStatus = True


        Err.Clear()

        RemoveConnection = bStatus
    End Function

    ''' <summary>
    ''' Replaces the stored object for an existing ID by removing it and re-adding it under the same
    ''' lowercased key, which moves the entry to the end of the collection. An unknown ID is not
    ''' added and returns False.
    ''' </summary>
    Public Function UpdateConnectionInfo(ByVal strConnectionID As String, ByRef objConnectAsInfo As ConnectAsInfo) As Boolean
        On Error Resume Next
        Dim objTmp As ConnectAsInfo
        Dim bStatus As Boolean

        bStatus = False

        'Check If ID is null
        If Len(Trim(strConnectionID)) = 0 Then Exit Function

        'Check If Connection Object Collection Is Nothing
        If EnsureCollectionCreated() = False Then Exit Function

        Err.Clear()

        objTmp = colServerConnectionObjects.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            colServerConnectionObjects.Remove(LCase(strConnectionID))
            colServerConnectionObjects.Add(objConnectAsInfo, LCase(strConnectionID))
            bStatus = True
        End If

        Err.Clear()

        UpdateConnectionInfo = bStatus
    End Function

#End Region

#Region " Class Level Initialization And Destruction Methods "

    Sub New()
        MyBase.New()
        ' The collection must exist before AddConnection runs, because AddConnection exits when it
        ' is Nothing.
        CreateCollection()
    End Sub
    Private Sub CreateCollection()
        If colServerConnectionObjects Is Nothing = True Then colServerConnectionObjects = New Collection
    End Sub

    Protected Overloads Overrides Sub Finalize()
        DestroyCollection()
        MyBase.Finalize()
    End Sub
    ''' <summary>
    ''' Removes items one at a time from position 1, since Collection is 1-based, until the count
    ''' reaches zero, then drops the reference.
    ''' </summary>
    Private Sub DestroyCollection()
        Dim indX As Short

        If colServerConnectionObjects Is Nothing = False Then
            While colServerConnectionObjects.Count > 0
                colServerConnectionObjects.Remove(1)
            End While

            colServerConnectionObjects = Nothing
        End If
    End Sub

#End Region

#Region " Connection Info Get Methods "

    ''' <summary>
    ''' Each private getter looks up the lowercased ID and forwards one property request to
    ''' ConnectAsInfo.GetInfo. A missing ID leaves the preset default: Nothing here, False for
    ''' LoginCanceled and 0 for LastConnectionError.
    ''' </summary>
    Private Function GetHostName(ByVal strConnectionID As String) As Object
        On Error Resume Next
        Dim varValue As Object = Nothing
        Dim objTmp As ConnectAsInfo

        Err.Clear()
        objTmp = colServerConnectionObjects.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            varValue = objTmp.GetInfo(ConMGRPropertyEnum.ConMgrPropertyHostName)
        End If

        Err.Clear()

        GetHostName = varValue
    End Function

    Private Function GetLoginCanceledStatus(ByRef strConnectionID As String) As Object
        On Error Resume Next
        Dim varValue As Object = False
        Dim objTmp As ConnectAsInfo

        Err.Clear()
        objTmp = colServerConnectionObjects.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            varValue = objTmp.GetInfo(ConMGRPropertyEnum.ConMgrPropertyLoginCanceled)
        End If

        Err.Clear()

        GetLoginCanceledStatus = varValue
    End Function

    Private Function GetPassword(ByRef strConnectionID As String) As Object
        On Error Resume Next
        Dim varValue As Object = Nothing
        Dim objTmp As ConnectAsInfo

        Err.Clear()
        objTmp = colServerConnectionObjects.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            varValue = objTmp.GetInfo(ConMGRPropertyEnum.ConMgrPropertyPassword)
        End If

        Err.Clear()

        GetPassword = varValue
    End Function

    Private Function GetUserName(ByRef strConnectionID As String) As Object
        On Error Resume Next
        Dim varValue As Object = Nothing
        Dim objTmp As ConnectAsInfo

        Err.Clear()
        objTmp = colServerConnectionObjects.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            varValue = objTmp.GetInfo(ConMGRPropertyEnum.ConMgrPropertyUserName)
        End If

        Err.Clear()

        GetUserName = varValue
    End Function

    ''' <summary>
    ''' Public entry point for single fields. A blank ID, an empty collection or an unhandled
    ''' property returns Nothing, and an unknown ID returns the chosen getter's default. It has no
    ''' On Error Resume Next of its own, because each getter traps its own lookup error.
    ''' </summary>
    Public Function GetInfo(ByRef PropertyName As ConMGRPropertyEnum, ByRef strConnectionID As String) As Object
        Dim varTmp As Object
        Dim enuCMGRPropertyEnum As ConMGRPropertyEnum

        GetInfo = Nothing

        If Len(Trim(strConnectionID)) = 0 Then Exit Function

        '' Ensure collection is created and has an object
        If EnsureCollectionCreated() = False Then Exit Function

        Select Case PropertyName
            Case ConMGRPropertyEnum.ConMgrPropertyHostName
                varTmp = GetHostName(strConnectionID)

            Case ConMGRPropertyEnum.ConMgrPropertyUserName
                varTmp = GetUserName(strConnectionID)

            Case ConMGRPropertyEnum.ConMgrPropertyPassword
                varTmp = GetPassword(strConnectionID)

            ' A missing ID gives ConMGRConnectionStatusUnknown (-1) here rather than Nothing.
            Case ConMGRPropertyEnum.ConMgrPropertyConnectionStatus
                varTmp = GetConnectionStatus(strConnectionID)

            Case ConMGRPropertyEnum.ConMgrPropertyLoginCanceled
                varTmp = GetLoginCanceledStatus(strConnectionID)

            Case ConMGRPropertyEnum.ConMgrPropertyLastConnectionError
                varTmp = GetLastConnectionError(strConnectionID)

            Case ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc
                varTmp = GetLastConnectionErrorDesc(strConnectionID)
            ' DomainName, ConnectionID and any other value land here.
            Case Else
                varTmp = Nothing

        End Select

        GetInfo = varTmp

    End Function
#End Region

#Region " CreateCollection Method "

    ''' <summary>
    ''' Despite its name it creates nothing. It returns True only when the collection exists and
    ''' holds at least one item, so every caller treats an empty collection as a failure.
    ''' </summary>
    Private Function EnsureCollectionCreated() As Boolean
        Dim bSuccess As Boolean
        bSuccess = False

        If colServerConnectionObjects Is Nothing = True Then Exit Function
        If colServerConnectionObjects.Count = 0 Then Exit Function

        bSuccess = True

        EnsureCollectionCreated = bSuccess
    End Function

#End Region

#Region " GetConnectionObject Method "

    ''' <summary>
    ''' Clears the output argument first, so a False result never leaves a stale reference behind.
    ''' It returns True only when the lowercased ID is found.
    ''' </summary>
    Public Function GetConnectionObject(ByRef strConnectionID As String, ByRef ReferenceToConnectionObject As ConnectAsInfo) As Boolean
        On Error Resume Next

        Dim bStatus As Boolean
        bStatus = False

        ReferenceToConnectionObject = Nothing
        If Len(Trim(strConnectionID)) = 0 Then
            GetConnectionObject = bStatus
            Exit Function
        End If

        'Check If Connection Object Collection Is Nothing
        If EnsureCollectionCreated() = False Then
            GetConnectionObject = bStatus
            Exit Function
        End If

        Err.Clear()

        Dim objTmp As ConnectAsInfo
        objTmp = colServerConnectionObjects.Item(LCase(strConnectionID))
        If objTmp Is Nothing = False Then
            ReferenceToConnectionObject = objTmp
            bStatus = True
        End If

        Err.Clear()

        GetConnectionObject = bStatus
    End Function

#End Region

#Region " GetConnectionStatus Method "

    ''' <summary>
    ''' Public, with no blank-ID or empty-collection check. Any lookup failure, including a
    ''' collection that is Nothing, leaves the preset Unknown value as the result.
    ''' </summary>
    Public Function GetConnectionStatus(ByRef strConnectionID As String) As Object
        On Error Resume Next

        GetConnectionStatus = ConMGRConnectionStatusEnum.ConMGRConnectionStatusUnknown

        Dim objTmp As ConnectAsInfo

        Err.Clear()
        objTmp = colServerConnectionObjects.Item(LCase(strConnectionID))
        If Err.Number = 0 Then
            GetConnectionStatus = objTmp.GetInfo(ConMGRPropertyEnum.ConMgrPropertyConnectionStatus)
        End If

        Err.Clear()
    End Function

#End Region

#Region " GetLast Connection Error Information "

    Private Function GetLastConnectionError(ByRef strConnectionID As String) As Object
        On Error Resume Next
        ' 0 is the result when the ID is missing.
        Dim varValue As Object = 0
        Dim objTmp As ConnectAsInfo

        Err.Clear()
        objTmp = colServerConnectionObjects.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            varValue = objTmp.GetInfo(ConMGRPropertyEnum.ConMgrPropertyLastConnectionError)
        End If

        Err.Clear()

        GetLastConnectionError = varValue
    End Function

    Private Function GetLastConnectionErrorDesc(ByRef strConnectionID As String) As Object
        On Error Resume Next
        Dim varValue As Object = Nothing
        Dim objTmp As ConnectAsInfo

        Err.Clear()

        objTmp = colServerConnectionObjects.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            varValue = objTmp.GetInfo(ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc)
        End If

        Err.Clear()

        GetLastConnectionErrorDesc = varValue
    End Function
#End Region

End Class
#End Region
