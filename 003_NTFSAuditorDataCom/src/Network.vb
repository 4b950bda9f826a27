' Lists network machines and shares through netapi32. GetDomains returns every machine name
' NetServerEnum reports. GetServersInDomain and GetDomainControllersInDomain both use GetList with
' different type masks for a named domain. GetSharesInServer reads NetShareEnum output and filters
' it by share type. Each public function fills a ByRef String array and returns 0 on success, or
' else the API result or Err.Number of a caught exception. The native buffer is released with
' NetApiBufferFree in a Finally block, and ERROR_MORE_DATA is accepted as success, so only the
' entries returned by one call are read.
Imports System.Runtime.InteropServices

Public Class Network

    ''' ********************************************************************
    ''' Declarations
    ''' ********************************************************************
    Private Declare Auto Function NetShareEnum Lib "netapi32.dll" ( _
        ByVal p0 As String, _
        ByVal p1 As Integer, _
        ByRef p2 As IntPtr, _
        ByVal p3 As Integer, _
        ByRef p4 As Integer, _
        ByRef p5 As Integer, _
        ByRef p6 As Integer) As Integer

    Private Declare Auto Function NetApiBufferFree Lib "netapi32.dll" ( _
        ByVal p0 As IntPtr) As Long
    Private Declare Auto Function NetApiBufferFreeInt Lib "Netapi32.dll" Alias "NetApiBufferFree" ( _
        ByVal p0 As Integer) As Integer

    Private Declare Auto Function lstrcpyA Lib "kernel32" ( _
        ByVal p0 As String, _
        ByVal p1 As Integer) As Integer

    ''' <summary>
    ''' Declared Unicode, so the native side works with UTF-16 strings, matching the LPWStr name
    ''' fields in the record structures.
    ''' </summary>
    Private Declare Unicode Function NetServerEnum Lib "netapi32" _
        (ByVal servername As IntPtr, _
         ByVal level As Integer, _
         ByRef bufptr As IntPtr, _
         ByVal prefmaxlen As Integer, _
         ByRef entriesread As Integer, _
         ByRef totalentries As Integer, _
         ByVal servertype As Integer, _
         ByVal domain As IntPtr, _
         ByVal resumehandle As IntPtr) As Integer

    ''' <summary>
    ''' GetServersInDomain passes this value as the server-type mask, not as an account filter.
    ''' </summary>
    Const FILTER_NORMAL_ACCOUNT As Integer = &H2
    Const SV_TYPE_ALL As Integer = &H80000000
    Const SV_TYPE_WORKSTATION As Integer = 8
    Const SV_TYPE_SERVER As Integer = 16
    ''' <summary>
    ''' Returned when more entries exist than were delivered; every caller here keeps the partial
    ''' list.
    ''' </summary>
    Const ERROR_MORE_DATA As Integer = 234
    Const NERR_Success As Integer = 0

    Public Enum ShareFolderType As Integer
        SHARES_ADMIN = 3
        SHARES_ALL = 0
        SHARES_HIDDEN = 2
        SHARES_SPECIAL = 4
        SHARES_VISIBLE = 1
        SHARES_VISIBLE_HIDDEN = 5
        SHARES_VISIBLE_HIDDEN_ADMIN = 6
        SHARES_VISIBLE_HIDDEN_ADMIN_SPECIAL = 7
    End Enum
    ''' <summary>
    ''' On success, DomainNames holds one name per entry read. If marshalling fails partway, the
    ''' array keeps its resized length but may be only partly filled, and a nonzero code is
    ''' returned.
    ''' </summary>
    Public Function GetDomains(ByRef DomainNames As String()) As Integer
        Dim retVal As Integer = -1
        Dim preferedMaxLength As Integer = 100
        Dim intEntriesRead As Integer
        Dim ServerBufPtr As IntPtr
        Dim tmpBuff As IntPtr
        Dim i As Integer

        Dim sv100 As New SERVER_INFO_100
        Dim totalEntries As Integer
        Dim res As Integer
        Dim pTmpBuf As IntPtr
        Dim dwTotalCount As Integer = 0
        Try
            ServerBufPtr = Nothing
            ' preferedMaxLength sits in the level position, so 100 selects SERVER_INFO_100
            ' records, and retVal (-1) fills the prefmaxlen position. pTmpBuf is still zero, so
            ' both server name and domain are null.
            res = NetServerEnum(pTmpBuf, preferedMaxLength, ServerBufPtr, retVal, intEntriesRead, totalEntries, SV_TYPE_ALL, pTmpBuf, IntPtr.Zero)
            If res = NERR_Success OrElse res = ERROR_MORE_DATA Then
                Try
                    ' The array is sized to the entries actually read, so a result of zero entries
                    ' gives an empty array, not Nothing.
                    Array.Resize(DomainNames, intEntriesRead)
                    tmpBuff = ServerBufPtr
                    For i = 0 To intEntriesRead - 1
                        sv100 = CType(Marshal.PtrToStructure(tmpBuff, GetType(SERVER_INFO_100)), SERVER_INFO_100)
                        DomainNames(i) = sv100.sv100_name
                        ' Each step moves by the marshalled record size: 8 bytes in a 32-bit
                        ' process and 16 bytes in a 64-bit one, where the pointer is aligned after
                        ' the Integer.
                        tmpBuff = New IntPtr(tmpBuff.ToInt64 + Marshal.SizeOf(sv100))
                    Next
                Catch ex As Exception
                    dwTotalCount = Err.Number
                End Try
            Else
                dwTotalCount = res
            End If
        Catch ex As Exception
            dwTotalCount = Err.Number
        Finally
            ' The buffer is freed only if the API allocated one, and this also runs after an
            ' exception.
            If IntPtr.Zero <> ServerBufPtr Then
                NetApiBufferFree(ServerBufPtr)
            End If
        End Try
        Return dwTotalCount
    End Function


    Public Function GetServersInDomain(ByVal DomainName As String, ByRef ServerNames As String()) As Integer
        Dim dwTotalCount As Integer = 0
        Dim nRet As Integer = 0
        Try
            nRet = GetList(DomainName, FILTER_NORMAL_ACCOUNT, ServerNames)
            If nRet <> NERR_Success Then
                dwTotalCount = nRet
            End If
        Catch ex As Exception
            dwTotalCount = Err.Number
        End Try

        Return dwTotalCount
    End Function
    ''' <summary>
    ''' The domain text is copied to unmanaged memory, and dwLevel is passed as the server-type
    ''' mask. Level 101 records are read into the array, and both the API buffer and the copied
    ''' domain string are freed in the Finally block.
    ''' </summary>
    Private Function GetList(ByVal o As String, ByVal dwLevel As Integer, ByRef by As String()) As Integer
        Dim retVal As Integer = -1
        Dim preferedMaxLength As Integer = 101
        Dim pDomain As IntPtr = IntPtr.Zero
        Dim BufPtr As IntPtr
        Dim i As Integer
        Dim rt As New SERVER_INFO_101
        Dim intEntriesRead As Integer
        Dim totalEntries As Integer
        Dim res As Integer
        Dim pTmpBuf As IntPtr
        Dim dwTotalCount As Integer = 0
        Try
            BufPtr = Nothing
            pDomain = System.Runtime.InteropServices.Marshal.StringToHGlobalAuto(o)
            ' pTmpBuf is zero here, so the query runs on the local computer; 101 in the level
            ' position selects SERVER_INFO_101 records.
            res = NetServerEnum(pTmpBuf, preferedMaxLength, BufPtr, retVal, intEntriesRead, totalEntries, dwLevel, pDomain, System.IntPtr.Zero)
            If res = NERR_Success OrElse res = ERROR_MORE_DATA Then
                Try
                    Array.Resize(by, intEntriesRead)
                    pTmpBuf = BufPtr
                    For i = 0 To intEntriesRead - 1
                        rt = CType(Marshal.PtrToStructure(pTmpBuf, GetType(SERVER_INFO_101)), SERVER_INFO_101)
                        by(i) = rt.sv101_name.ToString
                        pTmpBuf = New IntPtr(pTmpBuf.ToInt64 + Marshal.SizeOf(rt))
                    Next
                Catch ex As Exception
                    dwTotalCount = Err.Number
                End Try
            Else
                dwTotalCount = res
            End If
        Catch ex As Exception
            dwTotalCount = Err.Number
        Finally
            If IntPtr.Zero <> BufPtr Then
                NetApiBufferFree(BufPtr)
            End If
            If IntPtr.Zero <> pDomain Then
                Marshal.FreeHGlobal(pDomain)
            End If
        End Try
        Return dwTotalCount
    End Function
    ''' <summary>
    ''' The mask is 8 Or 16, which is 24, so any machine flagged as a workstation or a server in
    ''' that domain is returned.
    ''' </summary>
    Public Function GetDomainControllersInDomain(ByVal DomainName As String, ByRef ServerNames As String()) As Integer
        Dim dwTotalCount As Integer = 0
        Dim nRet As Integer = 0
        Try
            nRet = GetList(DomainName, SV_TYPE_WORKSTATION Or SV_TYPE_SERVER, ServerNames)
            If nRet <> NERR_Success Then
                dwTotalCount = nRet
            End If
        Catch ex As Exception
            dwTotalCount = Err.Number
        End Try
        Return dwTotalCount
    End Function


    ''' <summary>
    ''' Requests level 1 share records with no size limit and a resume handle of 0, reads the
    ''' entries returned, and keeps the names that pass the SharedType filter.
    ''' </summary>
    Public Function GetSharesInServer(ByVal ServerName As String, ByVal SharedType As ShareFolderType, ByRef ShareColl As String()) As Integer
        Dim intEntriesRead As Integer
        Dim intTotalEntries As Integer
        Dim ret As Integer
        Dim lngResumeHandle As Integer = 0
        Dim bufptr As IntPtr = IntPtr.Zero
        Dim counter As Integer, tmpbuf As Long, structsize As Integer, ShareBuf As SHARE_INFO_01
        Dim dwTotalCount As Integer = 0
        Try
            ret = NetShareEnum(ServerName, 1, bufptr, -1, intEntriesRead, _
                intTotalEntries, lngResumeHandle)
            If ret = NERR_Success OrElse ret = ERROR_MORE_DATA Then
                Dim t As System.Type = GetType(SHARE_INFO_01)
                structsize = Marshal.SizeOf(t)
                ' The buffer address is held as a Long and advanced by the record size, which is
                ' 12 bytes in a 32-bit process and 24 in a 64-bit one.
                tmpbuf = bufptr.ToInt64
                Dim sBuff As New List(Of String)
                Do While counter < intEntriesRead

                    Dim it As New IntPtr(tmpbuf)
                    ShareBuf = CType(Marshal.PtrToStructure(it, t), SHARE_INFO_01)
                    ' SHARES_ALL and SHARES_VISIBLE_HIDDEN_ADMIN_SPECIAL keep every entry.
                    ' SHARES_VISIBLE, SHARES_HIDDEN and SHARES_VISIBLE_HIDDEN all keep only type
                    ' 0, so those three return the same list.
                    If SharedType = ShareFolderType.SHARES_ALL Or _
                    SharedType = ShareFolderType.SHARES_VISIBLE_HIDDEN_ADMIN_SPECIAL Then

                        sBuff.Add(ShareBuf.netname)

                    ElseIf SharedType = ShareFolderType.SHARES_VISIBLE Or _
                    SharedType = ShareFolderType.SHARES_HIDDEN Or _
                    SharedType = ShareFolderType.SHARES_VISIBLE_HIDDEN Then

                        If ShareBuf.FShareType = 0 Then

                            sBuff.Add(ShareBuf.netname)

                        End If

                    ElseIf SharedType = ShareFolderType.SHARES_ADMIN And ShareBuf.FShareType = -2147483648 Then

                        sBuff.Add(ShareBuf.netname)

                    ElseIf SharedType = ShareFolderType.SHARES_SPECIAL And ShareBuf.FShareType = -2147483645 Then

                        sBuff.Add(ShareBuf.netname)

                    ElseIf SharedType = ShareFolderType.SHARES_VISIBLE_HIDDEN_ADMIN And Not (ShareBuf.FShareType = -2147483645) Then

                        sBuff.Add(ShareBuf.netname)

                    End If
                    counter = counter + 1
                    tmpbuf = tmpbuf + structsize
                Loop
                ' The collected names replace the caller's array, so an empty result gives a
                ' zero-length array.
                Array.Resize(ShareColl, sBuff.Count)
                sBuff.CopyTo(ShareColl)
            Else
                dwTotalCount = ret
            End If
        Catch ex As Exception
            dwTotalCount = Err.Number
        Finally
            If IntPtr.Zero <> bufptr Then
                NetApiBufferFree(bufptr)
            End If
        End Try
        Return dwTotalCount

    End Function

    ''' <summary>
    ''' Sequential layout mirrors the native level 1 share record, a name pointer followed by a type
    ''' and a remark pointer, so Marshal.SizeOf gives the stride between entries.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SHARE_INFO_01
        <MarshalAs(UnmanagedType.LPWStr)> Public netname As String
        Public FShareType As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public Remark As String
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SERVER_INFO_100
        Public sv100_platform_id As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public sv100_name As String
    End Structure

    ''' <summary>
    ''' The field order matches the native level 101 record, which makes each entry 24 bytes in a
    ''' 32-bit process and 40 in a 64-bit one because of pointer alignment.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SERVER_INFO_101
        Public sv101_platform_id As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public sv101_name As String
        Public sv101_version_major As Integer
        Public sv101_version_minor As Integer
        Public sv101_Type As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public sv101_commment As String
    End Structure

End Class
