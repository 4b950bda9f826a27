' Generates share reports for lists of share names through a late-bound report component, and
' records in the status table which names each report has already been produced for. RunReport
' picks one or two report names from the tool name and sets up the component with the window
' handle, error log path and database. On a SQL back end it also hands the component empty
' recordsets that carry the table columns. It then makes two passes: the Param2 names with
' Param5/Param6, and the Param1 names with Param3/Param4 and the domain variants. Each pass skips
' names already recorded for a report. Calling members on the Object-typed component depends on
' Option Strict Off.
Option Strict Off
Option Explicit On

Imports App.SystemReport
Imports NTFSAuditorCommon

Partial Public Class Reports

#Region "Member Variables"

#End Region

#Region "Access Rights Change Propagation Report"
    ''' <summary>
    ''' Param1 and Param2 are expected to be arrays of names, and anything else skips that pass.
    ''' Param3 to Param6 go straight to GetAllShares, and Scope is used only when writing report
    ''' status.
    ''' </summary>
    Private Sub RunReport(ByRef ToolName As String, ByRef WndHandle As Integer, ByVal Scope As String, Optional ByRef Param1 As Object = Nothing, Optional ByRef Param2 As Object = Nothing, Optional ByRef Param3 As Object = Nothing, Optional ByRef Param4 As Object = Nothing, Optional ByRef Param5 As Object = Nothing, Optional ByRef Param6 As Object = Nothing)

        Dim deleteFirst As Boolean
        Dim success As Boolean
        Dim II As Short
        Dim k As Short
        Dim jDomain As Short
        Dim j As Short
        Dim i As Short
        Dim rptObj As Object
        Dim ReportName As String
        Dim conShares As Object
        Dim rsShareProp As Object
        Dim rsShareSecurity As Object
        Dim m_ReportsArr() As String = Nothing
        Dim SharesArr() As Object
        Dim strTmpShareName() As Object = Nothing

        SharesArr = Nothing
        conShares = Nothing
        rsShareProp = Nothing
        rsShareSecurity = Nothing

        Dim objDataHandler As DataHandler = _dataHandler
        ' Clears the grid's columns before the run starts.
        objDataHandler.GGrid.ColumnCount = 0

        j = 0
        jDomain = 0

        ' "Report17" runs Report16 and then Report17, and success enables that second pass. Any
        ' other ToolName runs Report16 only.
        If ToolName = "Report17" Then
            ReDim m_ReportsArr(1)
            m_ReportsArr(0) = "Report16"
            m_ReportsArr(1) = "Report17"
            success = True
        Else
            ReDim m_ReportsArr(0)
            m_ReportsArr(0) = "Report16"
            success = False
        End If

        ' Late-bound COM object. Every member used inside the With block below is resolved at run
        ' time.
        rptObj = CreateObject("NTFSSecurityAuditorRPT.Resources")

        With rptObj
            .WndHandle = WndHandle
            .ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
            .DBFileName = objDataHandler.DbName(".")
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                .IsMDB = False

                ' Where 1=2 returns no rows, so the recordset carries only tblShare's column
                ' layout. If it cannot be opened, the method exits before any report work is done.
                If Not mGlob.GetSQLRecordSet(conShares, rsShareProp, _
                    "NTFSSecurityAuditor-" & My.Computer.Name, _
                    "Select * from [" & _dataHandler.Gstr_TableTimeStamp & "tblShare] Where 1=2") Then Exit Sub
                .rsShareProp = rsShareProp

                ' The security recordset is opened only for Report17. Otherwise rsShareSecurity
                ' stays Nothing.
                If ToolName = "Report17" Then
                    If Not mGlob.GetSQLRecordSet(conShares, rsShareSecurity, _
                        "NTFSSecurityAuditor-" & My.Computer.Name, _
                        "Select * from [" & _dataHandler.Gstr_TableTimeStamp & "tblShareSecurity] Where 1=2") Then Exit Sub

                    .rsShareSecurity = rsShareSecurity
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                .IsMDB = True
            End If

            If Not IsNothing(Param2) And IsArray(Param2) Then

                For i = 0 To UBound(m_ReportsArr)
                    ' m_ReportsArr has an index 1 only when success is True, so this test also
                    ' keeps the loop from running the second report for other tools.
                    If i = 0 Or (i = 1 And success = True) Then

                        ' Resets the counter so each report builds its own list of pending names.
                        j = 0
                        For II = 0 To UBound(Param2)
                            If Trim(Param2(II)) <> "" Then
                                'Store original values in tblstatus each time FileFolder is generated,
                                'this will be used for comparing the orignal properites with the current properties in the the Html Reports.
                                Dim strCriteria As String = String.Empty
                                Dim strDBName As String = String.Empty
                                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    strCriteria = "Select ReportStatus from tblStatus Where Src=" & DatabaseHelpers.Quotes(Param2(II)) & _
                                                    "And ReportName =" & DatabaseHelpers.Quotes(m_ReportsArr(i))
                                    strDBName = objDataHandler.DbName(".")
                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                    strCriteria = "Select ReportStatus from [" & _dataHandler.Gstr_TableTimeStamp & "tblStatus] Where [Src]=" & DatabaseHelpers.Quotes(Param2(II)) & _
                                        "And [ReportName] =" & DatabaseHelpers.Quotes(m_ReportsArr(i))
                                    strDBName = "NTFSSecurityAuditor-" & My.Computer.Name
                                End If

                                ' A name is queued only when tblStatus has no row for this Src and
                                ' report, so names handled in an earlier run are not generated
                                ' again.
                                If Not DatabaseHelpers.HasData(strCriteria, strDBName) Then
                                    j = j + 1
                                    ' ReDim Preserve to j leaves one slot more than has been
                                    ' filled, so the last element stays empty. For example,
                                    ' {"A","","B"} with only A already recorded gives j=1 and
                                    ' {"B", Nothing}. The loop at 118 skips that empty slot
                                    ' through its blank check.
                                    ReDim Preserve strTmpShareName(j)
                                    strTmpShareName(j - 1) = Param2(II)
                                End If
                            End If
                        Next II

                        If j > 0 Then
                            ' Comparison binds tighter than And, so this reads (i = 1) And
                            ' success. It is True only on the Report17 pass, where old share
                            ' security rows are deleted before the component reloads them.
                            deleteFirst = i = 1 And success
                            If deleteFirst Then DeleteShareSecurityData(strTmpShareName, "")

                            ' The final False marks this as the Param2 pass. The Param1 pass at
                            ' 161 passes True instead.
                            Call .GetAllShares(strTmpShareName, Param5, Param6, deleteFirst, False)
                            ' Lets the window process queued messages after a call that may run
                            ' for a long time.
                            System.Windows.Forms.Application.DoEvents()

                            ReportName = m_ReportsArr(i)
                            For k = 0 To UBound(strTmpShareName)
                                If Trim(strTmpShareName(k)) <> "" Then
                                    ' IIf evaluates both database-name calls whatever the back
                                    ' end. Each name is recorded after generation, which is what
                                    ' the HasData check at 102 relies on in later runs.
                                    WriteReportStatus(strTmpShareName(k), m_ReportsArr(i), IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, objDataHandler.DbName("."), objDataHandler.SingleSQLDbName(".")), Nothing, Scope)
                                End If
                            Next
                        End If
                    End If
                    ' Dropping the list means the next report starts from an empty array, and
                    ' ReDim Preserve on Nothing creates a new one.
                    strTmpShareName = Nothing
                Next
            End If

            ' Same flow as the Param2 pass, but with Param3/Param4, the domain delete routine and
            ' True as GetAllShares' last argument.
            If Not IsNothing(Param1) And IsArray(Param1) Then
                For i = 0 To UBound(m_ReportsArr)
                    If i = 0 Or (i = 1 And success) Then
                        jDomain = 0
                        For II = 0 To UBound(Param1)
                            If Trim(Param1(II)) <> "" Then
                                'Store original values in tblstatus each time FileFolder is generated,
                                'this will be used for comparing the orignal properites with the current properties in the the Html Reports.
                                Dim strCriteria As String = String.Empty
                                Dim strDBName As String = String.Empty
                                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    strCriteria = "Select ReportStatus from tblStatus Where Src=" & DatabaseHelpers.Quotes(Param1(II)) & _
                                        "And ReportName =" & DatabaseHelpers.Quotes(m_ReportsArr(i))
                                    strDBName = objDataHandler.DbName(".")
                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                    strCriteria = "Select ReportStatus from [" & _dataHandler.Gstr_TableTimeStamp & "tblStatus] Where Src=" & DatabaseHelpers.Quotes(Param1(II)) & _
                                        "And ReportName =" & DatabaseHelpers.Quotes(m_ReportsArr(i))
                                    strDBName = "NTFSSecurityAuditor-" & My.Computer.Name
                                End If

                                If Not DatabaseHelpers.HasData(strCriteria, strDBName) Then
                                    jDomain = jDomain + 1
                                    ' As at 104, the array always ends with one unfilled slot,
                                    ' which the loop at 165 skips.
                                    ReDim Preserve SharesArr(jDomain)
                                    SharesArr(jDomain - 1) = Param1(II)
                                End If
                            End If
                        Next II

                        If jDomain > 0 Then
                            deleteFirst = i = 1 And success
                            ' Runs only on the Report17 pass, for the same reason as at 112, but
                            ' clears the domain share security data.
                            If deleteFirst Then DeleteDomainShareSecurityData(SharesArr, "")

                            Call .GetAllShares(SharesArr, Param3, Param4, deleteFirst, True)
                            System.Windows.Forms.Application.DoEvents()

                            ReportName = m_ReportsArr(i)
                            For k = 0 To UBound(SharesArr)
                                If Trim(SharesArr(k)) <> "" Then
                                    WriteReportStatus(SharesArr(k), m_ReportsArr(i), IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, objDataHandler.DbName("."), objDataHandler.SingleSQLDbName(".")), Nothing, Scope)
                                End If
                            Next
                        End If
                    End If
                    ' Reset so the next report builds its own pending list.
                    SharesArr = Nothing
                Next
            End If
        End With

        ' Setting these locals to Nothing only drops the references held here.
        objDataHandler = Nothing

        m_ReportsArr = Nothing
        rptObj = Nothing

        ' The recordsets and connection are opened only on the SQL back end, so they are closed
        ' only there. rsShareSecurity is still Nothing unless ToolName was "Report17".
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            mGlob.CloseRecordsetEx(rsShareProp)
            mGlob.CloseRecordsetEx(rsShareSecurity)
            mGlob.CloseDBConnectionEx(conShares)
        End If

    End Sub

#End Region

End Class
