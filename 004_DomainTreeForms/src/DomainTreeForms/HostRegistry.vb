' Keeps a registry of host entries, each a HostInfoItem stored in one keyed Collection, and counts
' how many were added and how many carry a non-zero error number. AddIPAddress and AddHost insert
' only keys that are not yet present, SetInfo updates an existing entry and moves the error count
' with it, and RemoveAll empties the collection and resets both counts. Entries are read back
' through a handle: OpenHostInfoEnum starts a walk and GetNextHostInfoItem returns copies in
' collection order until the handle becomes -1. The walk offset is one field shared by all
' callers, so opening a new walk changes how every outstanding handle is read.
Namespace DomainTreeForms
Friend Class HostRegistry
    Private m_colIPAddresses As Collection
    ''' <summary>
    ''' Offset added to an item index to form enumeration handles; it is zero when no walk is open.
    ''' </summary>
    Private m_iMultiple As Short
    Private m_lErrorCount As Integer
    Private m_lTotalItemsCount As Integer

    Public Function GetValidEntriesCount() As Integer
        ' The error count covers entries with a non-zero error number at insertion or after
        ' SetInfo, so 10 entries with 3 failures give 7.
        GetValidEntriesCount = m_lTotalItemsCount - m_lErrorCount
    End Function

    Public ReadOnly Property ErrorItemsCount() As Integer
        Get
            ErrorItemsCount = m_lErrorCount
        End Get
    End Property

    Public ReadOnly Property TotalItemsCount() As Integer
        Get
            TotalItemsCount = m_lTotalItemsCount
        End Get
    End Property

    Public Function AddIPAddress(ByVal strIPaddress As String, ByVal strDomainName As String, ByVal strHostName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String) As Boolean
        On Error Resume Next
        Dim oHostInfo As HostInfoItem
        Dim strKey As String
        If Not m_colIPAddresses Is Nothing Then
            ' The IP address is the key when given; otherwise the key is the lower-case
            ' "domain\host" form that AddHost also builds, so the same host added through either
            ' method without an IP lands on the same key.
            If Not IsNothing(strIPaddress) Then
                strKey = strIPaddress
            Else
                strKey = LCase(strDomainName & "\" & strHostName)
            End If
            Err.Clear()
            ' Under On Error Resume Next a missing key raises an error instead of stopping, so a
            ' non-zero Err.Number means the key is free; an existing key returns False and leaves
            ' the entry and the counters unchanged.
            oHostInfo = m_colIPAddresses.Item(strKey)
            If Err.Number <> 0 Then
                oHostInfo = New HostInfoItem
                oHostInfo.IPAddress = strIPaddress
                oHostInfo.DomainName = strDomainName
                oHostInfo.HostName = strHostName
                If lngErrorNumber <> 0 Then
                    oHostInfo.ErrorNumber = lngErrorNumber
                    m_lErrorCount = m_lErrorCount + 1
                End If
                If Not IsNothing(strErrorMessage) Then
                    ' Line breaks are stripped so the stored message stays on one line.
                    strErrorMessage = Replace(strErrorMessage, vbNewLine, vbNullString)
                    oHostInfo.ErrorMessage = strErrorMessage
                End If
                m_colIPAddresses.Add(oHostInfo, strKey)
                AddIPAddress = True
                m_lTotalItemsCount = m_lTotalItemsCount + 1
            Else
                AddIPAddress = False
            End If
        End If
        Err.Clear()
    End Function

    Public Function SetInfo(ByVal strObjectKey As String, ByVal strDomainName As String, ByVal strHostName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String) As Boolean
        On Error Resume Next
        Dim oHostInfo As HostInfoItem
        If Not m_colIPAddresses Is Nothing Then
            If Not IsNothing(Trim$(strObjectKey)) Then
                Err.Clear()
                ' SetInfo only updates; a key that is not already present makes it return False
                ' without adding anything.
                oHostInfo = m_colIPAddresses.Item(strObjectKey)
                If Err.Number = 0 Then
                    oHostInfo.DomainName = strDomainName
                    oHostInfo.HostName = strHostName
                    ' The error count drops when a failed entry is set back to error number zero
                    ' and rises when an entry without error fails.
                    If (lngErrorNumber = 0) And (oHostInfo.ErrorNumber <> 0) Then
                        m_lErrorCount = m_lErrorCount - 1
                    ElseIf (lngErrorNumber <> 0) And (oHostInfo.ErrorNumber = 0) Then
                        m_lErrorCount = m_lErrorCount + 1
                    End If
                    oHostInfo.ErrorNumber = lngErrorNumber
                    ' The message is stored as passed, with its line breaks kept, unlike in the
                    ' two add methods.
                    oHostInfo.ErrorMessage = strErrorMessage
                    SetInfo = True
                Else
                    SetInfo = False
                End If
            End If
        End If
        Err.Clear()
    End Function

    Public Function AddHost(ByVal strDomainName As String, ByVal strHostName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String) As Boolean
        On Error Resume Next
        Dim oHostInfo As HostInfoItem
        Dim strKey As String
        If Not m_colIPAddresses Is Nothing Then
            strKey = LCase(strDomainName & "\" & strHostName)
            Err.Clear()
            oHostInfo = m_colIPAddresses.Item(strKey)
            If Err.Number <> 0 Then
                oHostInfo = New HostInfoItem
                ' The stored names are upper case while the key is lower case, so entries are
                ' found by key regardless of the case the caller used.
                oHostInfo.DomainName = UCase(strDomainName)
                oHostInfo.HostName = UCase(strHostName)

                If lngErrorNumber <> 0 Then
                    oHostInfo.ErrorNumber = lngErrorNumber
                    m_lErrorCount = m_lErrorCount + 1
                End If
                If Not IsNothing(strErrorMessage) Then
                    strErrorMessage = Replace(strErrorMessage, vbNewLine, vbNullString)
                    oHostInfo.ErrorMessage = strErrorMessage
                End If
                m_colIPAddresses.Add(oHostInfo, strKey)
                AddHost = True
                m_lTotalItemsCount = m_lTotalItemsCount + 1
            Else
                AddHost = False
            End If
        End If
        Err.Clear()
    End Function

    Public Sub RemoveAll()
        If Not (m_colIPAddresses Is Nothing) Then
            Do While m_colIPAddresses.Count > 0
                ' Index 1 is removed each time because the remaining items shift down after every
                ' removal.
                Call m_colIPAddresses.Remove(1)
            Loop
            m_lTotalItemsCount = 0
            m_lErrorCount = 0
        End If
    End Sub

    Public Function OpenHostInfoEnum(ByRef iHandle As Short) As Boolean
        iHandle = -1
        OpenHostInfoEnum = False
        If Not m_colIPAddresses Is Nothing Then
            If m_colIPAddresses.Count > 0 Then
                ' GetMultiple is never zero, which keeps the m_iMultiple > 0 test in
                ' GetNextHostInfoItem true while a walk is open.
                m_iMultiple = GetMultiple()
                iHandle = m_iMultiple
                OpenHostInfoEnum = True
            End If
        End If
    End Function


    Public Function GetNextHostInfoItem(ByRef iHandle As Short) As HostInfoItem
        Dim bFound As Boolean
        Dim lIndex As Integer
        Dim oNTFSAuditorInfo As HostInfoItem
        GetNextHostInfoItem = Nothing
        bFound = False
        If Not m_colIPAddresses Is Nothing Then
            If m_colIPAddresses.Count > 0 Then
                If (iHandle <> -1) And (m_iMultiple > 0) Then
                    ' The item position is recovered as handle minus offset plus one; with an
                    ' offset of 40, handle 40 gives item 1 and the returned handle 41 gives item 2
                    ' on the next call.
                    lIndex = PreviousItem(iHandle, m_iMultiple)
                    lIndex = lIndex + 1
                    If (lIndex >= 1) And (lIndex <= m_colIPAddresses.Count) Then
                        oNTFSAuditorInfo = m_colIPAddresses.Item(lIndex)
                        ' A copy is returned, so changes the caller makes to it do not reach the
                        ' stored entry.
                        CopyHostInfo(GetNextHostInfoItem, oNTFSAuditorInfo)
                        bFound = True
                        iHandle = NextItem(lIndex, m_iMultiple)
                    Else
                        ' Past the last item the handle becomes -1, the offset is cleared and the
                        ' function returns Nothing, which ends the walk.
                        iHandle = -1
                        m_iMultiple = 0
                    End If
                End If
            End If
        End If
    End Function

    Private Sub CopyHostInfo(ByRef X As HostInfoItem, ByRef Y As HostInfoItem)
        ' When Y is Nothing, X is left as it was, so the caller keeps Nothing.
        If Not Y Is Nothing Then
            X = New HostInfoItem
            X.DomainName = Y.DomainName
            X.HostName = Y.HostName
            X.IPAddress = Y.IPAddress
            X.ErrorNumber = Y.ErrorNumber
            X.ErrorMessage = Y.ErrorMessage
        End If
    End Sub

    Private Function GetMultiple() As Short
        ' Month is 1 to 12, hour 0 to 23, and minute and second 0 to 59, so the sum lies between 1
        ' and 153.
        GetMultiple = Month(Now) + Hour(Now) + Minute(Now) + Second(Now)
    End Function

    Private Function NextItem(ByVal lIndex As Integer, ByVal iMultiple As Short) As Short
        NextItem = lIndex + iMultiple
    End Function

    Private Function PreviousItem(ByVal lIndex As Short, ByVal iMultiple As Short) As Short
        PreviousItem = lIndex - iMultiple
    End Function

    Private Sub Class_Initialize_Renamed()
        ' The constructor runs this, so the collection exists before any add and counting starts
        ' at zero.
        m_colIPAddresses = New Collection
        m_lErrorCount = 0
        m_lTotalItemsCount = 0
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        m_colIPAddresses = Nothing
    End Sub

End Class
End Namespace
