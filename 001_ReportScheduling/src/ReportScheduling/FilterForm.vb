' Lets the user build a filter for the current resource tab as an ordered list of text conditions,
' and stores that list as rows of tblFilter. The Load handler copies resource, domain, host and
' tab from the shared data handler and reads the resource object's default query. The first
' Activated event then runs that query to list its columns as fields, with each column's ADO type
' code kept as item data, and reloads any saved conditions. Picking a field runs a DISTINCT query
' that fills the value list, and that list decides which operators are offered. The add buttons
' append conditions, while the toolbar and keys add or remove brackets. OK checks that brackets
' balance, rewrites the stored rows, closes the form and refreshes the main window's active child.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon

Namespace ReportScheduling
Friend Class FilterForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Passed as the module name when LoadConditions and LoadFields log an error.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSAUDITOR-Main-frmFilter"

    ''' <summary>
    ''' These four values are set in the Load handler and never change afterwards. Together they
    ''' form the key of the stored filter rows that LoadConditions reads and SaveSettings replaces.
    ''' </summary>
    Dim mStr_Resource As String
    ''' <summary>
    ''' The resource's default SELECT. LoadFields runs it to list the columns, and GetValues
    ''' rewrites it into a DISTINCT query for a single column.
    ''' </summary>
    Dim mDefaultQuery As String
    Dim m_strDomain As String
    Dim mStr_Host As String
    Dim mStr_Tab As String

    ''' <summary>
    ''' Late-bound ADO objects shared by GetValues and SaveSettings, each of which opens and closes
    ''' them on every call. For MDB they are created in the Activated handler, and that must happen
    ''' before the first field selection runs GetValues.
    ''' </summary>
    Dim mCn As Object = Nothing
    Dim mRs As Object = Nothing
    ''' <summary>
    ''' Makes the Activated handler do its loading only once. The Load handler resets it, so every
    ''' new load of the form reloads its lists.
    ''' </summary>
    Dim mActivationFilter As Boolean

    ''' <summary>
    ''' The values are fetched before the operators because LoadOperators offers comparison
    ''' operators only when cbValues has items. Selecting operator 0 then runs
    ''' cbOperator_SelectedIndexChanged, which shows or hides the value box.
    ''' </summary>
    Private Sub cbField_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbField.SelectedIndexChanged
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Me.Refresh()
        'Configure the cbOperator.
        Call GetValues(cbField.Text)
        Call LoadOperators()
        Me.cbOperator.SelectedIndex = 0
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' These Enter and Leave pairs make Enter press the add button while focus is in the field,
    ''' operator or value combos, and press OK everywhere else.
    ''' </summary>
    Private Sub cbField_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbField.Enter
        VB6.SetDefault(Me.cbnAdd0, True)
    End Sub

    Private Sub cbField_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbField.Leave
        VB6.SetDefault(Me.cbnOk, True)
    End Sub

    ''' <summary>
    ''' Both add buttons share this handler and are told apart by TabIndex: 6 gives "AND ", any
    ''' other gives "OR  ". Both prefixes are four characters long. IsValid, cbndelclick and
    ''' CommandButtons rely on that, because for every line after the first they look for a bracket
    ''' at character 5.
    ''' </summary>
    Private Sub cbnAdd0_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbnAdd0.Click, cbnAdd1.Click
        Dim pos As Short
        Dim lItemData As Integer

        pos = eventSender.TabIndex
        If pos = 6 Then
            'And
            cbnAdd0.Text = "AND to Filter"
        End If
        cbnAdd1.Enabled = True
        Dim myStr As String = ""
        ' The first condition gets no prefix. An AND or OR is only meaningful between two
        ' conditions.
        If lbConditions.Items.Count <> 0 Then
            myStr = IIf(pos = 6, "AND ", "OR  ")
        End If

        ' Example: pressing the OR button with one condition already listed, field [Size],
        ' operator >= and value 10 of a type that takes neither quotes nor #, gives "OR  [Size] >=
        ' 10".
        myStr = myStr & cbField.Text & " " & cbOperator.Text & " "
        ' The Is Null and Is Not Null operators take no value, so the line ends after the
        ' operator.
        If InStr(cbOperator.Text, "Null") = 0 Then
            ' The value is formatted by the column's ADO type code, which LoadFields stored as
            ' item data. On MDB, code 202 goes through Quotes, code 7 is wrapped in # marks and
            ' any other code is added as typed. On SQL, code 7 gets # marks and every other code
            ' goes through Quotes.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                lItemData = VB6.GetItemData(cbField, cbField.SelectedIndex)
                If lItemData = 202 Then
                    myStr = myStr & NTFSAuditorCommon.mGlob.Quotes(Me.cbValues.Text)
                ElseIf lItemData = 7 Then
                    myStr = myStr & "#" & cbValues.Text & "#"
                Else
                    myStr = myStr & cbValues.Text
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                lItemData = VB6.GetItemData(cbField, cbField.SelectedIndex)
                If lItemData = 200 Then
                    myStr = myStr & NTFSAuditorCommon.mGlob.Quotes(cbValues.Text)

                ElseIf lItemData = 7 Then
                    myStr = myStr & "#" & cbValues.Text & "#"

                Else
                    myStr = myStr & NTFSAuditorCommon.mGlob.Quotes(cbValues.Text)
                End If
            End If

        End If
        ' Selecting the new line fires lbConditions_SelectedIndexChanged. That runs
        ' CommandButtons, which updates the add captions and the toolbar.
        Me.lbConditions.Items.Add(myStr)
        Me.lbConditions.SelectedIndex = lbConditions.Items.Count - 1
    End Sub

    Private Sub cbnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Nothing is saved or closed while the brackets are unbalanced. After the rows are rewritten
    ''' and the form has closed, NodeClicked is called for the main form's active MDI child.
    ''' </summary>
    Private Sub cbnOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbnOk.Click
        If IsValid() Then
            Call SaveSettings()
            System.Windows.Forms.Application.DoEvents()
            Me.Close()
            Call DatabaseHelper.NodeClicked(My.Forms.MainForm.ActiveMdiChild, False, "", "", False)
        End If
    End Sub

    ''' <summary>
    ''' Counts the "(" at the start and the ")" at the end of each line, repeated ones included, and
    ''' compares only the two totals. The prefix of every line after the first is dropped before
    ''' counting. Example: "(A" and "OR  B)" give 1 and 1, so the list is valid. "(A" and "AND (B)"
    ''' give 2 and 1, so a message is shown and False is returned. An empty list gives 0 and 0,
    ''' which is valid.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim StrCondition As String
        Dim n_Open As Short
        Dim n_Close As Short
        Dim conditionIndex As Short
        For conditionIndex = 0 To lbConditions.Items.Count - 1
            StrCondition = VB6.GetItemString(lbConditions, conditionIndex)
            ' A nonzero index counts as True here. Mid from character 5 drops the four-character
            ' "AND " or "OR  " prefix.
            If conditionIndex Then StrCondition = Mid(StrCondition, 5)

            While VB.Left(StrCondition, 1) = "("
                n_Open = n_Open + 1
                StrCondition = VB.Right(StrCondition, Len(StrCondition) - 1)
            End While
            While VB.Right(StrCondition, 1) = ")"
                n_Close = n_Close + 1
                StrCondition = VB.Left(StrCondition, Len(StrCondition) - 1)
            End While
        Next conditionIndex
        If n_Open <> n_Close Then
            MsgBox("Missing brackets'()' in the expression", MsgBoxStyle.Exclamation, "NTFSSecurityAuditor - Error")
            IsValid = False
        Else
            IsValid = True
        End If
    End Function

    ''' <summary>
    ''' The value combo and its label are hidden for any operator containing "Null", since
    ''' cbnAdd0_Click appends no value for those.
    ''' </summary>
    Private Sub cbOperator_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbOperator.SelectedIndexChanged
        cbValues.Visible = InStr(cbOperator.Text, "Null") = 0
        LblValues.Visible = cbValues.Visible
    End Sub

    Private Sub cbOperator_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbOperator.Enter
        VB6.SetDefault(Me.cbnAdd0, True)
    End Sub

    Private Sub cbOperator_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbOperator.Leave
        VB6.SetDefault(Me.cbnOk, True)
    End Sub

    Private Sub cbValues_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbValues.Enter
        VB6.SetDefault(Me.cbnAdd0, True)
    End Sub

    Private Sub cbValues_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbValues.Leave
        VB6.SetDefault(Me.cbnOk, True)
    End Sub

    ''' <summary>
    ''' Window updates are locked around each loading step to avoid redraws. Fields are loaded
    ''' before conditions, and CommandButtons runs last so that the captions and toolbar match the
    ''' loaded list.
    ''' </summary>
    Private Sub frmFilter_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If mActivationFilter = True Then Exit Sub
        mActivationFilter = True
        cbField.Items.Clear()
        cbValues.Items.Clear()
        cbOperator.Items.Clear()
        Me.Refresh()
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)

        ' The ADO objects must exist before LoadFields: setting cbField.SelectedIndex fires
        ' cbField_SelectedIndexChanged, which calls GetValues on mCn and mRs.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mCn = CreateObject("ADODB.Connection")
            mRs = CreateObject("ADODB.Recordset")
        End If
        Call LoadFields()
        If cbField.Items.Count > 0 Then cbField.SelectedIndex = 0
        DatabaseHelper.LockWindowUpdate(0)

        Me.Refresh()
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)
        Call LoadConditions()
        If cbField.Items.Count > 0 Then cbField.SelectedIndex = 0
        Call CommandButtons()
        DatabaseHelper.LockWindowUpdate(0)
    End Sub

    ''' <summary>
    ''' Builds the resource object from GStr_Resource without its last character, so "Registrys"
    ''' becomes "Registry". The object's DefaultQuery is read, the object is released, and the
    ''' context values are copied into the fields. The tab's display name becomes the form title.
    ''' </summary>
    Private Sub frmFilter_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim oDomainResObject As Object
        Dim strformTitle As String
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)
        mActivationFilter = False
        With StartupHelpers.GObj_DataHandler

            oDomainResObject = DatabaseHelper.CreateObjectForARKManager(.GStr_Resource.Substring(0, Len(.GStr_Resource) - 1))
            Call DatabaseHelper.SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, .GStr_Resource)
            oDomainResObject.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            ' For the registry resource and for the folder and file tabs, SetResourceProperties
            ' runs first, before DefaultQuery is read.
            If .GStr_Resource = "Registrys" Or .GStr_Tab = "Resources-Folders" Or .GStr_Tab = "Resources-Files" Then
                Call DatabaseHelper.SetResourceProperties(oDomainResObject, .GStr_Resource)
            End If
            mDefaultQuery = oDomainResObject.DefaultQuery
            oDomainResObject = Nothing
            mStr_Resource = .GStr_Resource
            m_strDomain = .GStr_Domain
            mStr_Host = .GStr_Host
            mStr_Tab = .GStr_Tab
            strformTitle = DatabaseHelper.GetDisplayTabNameFromInternalTabName(mStr_Tab)
            Me.Text = "Filter - " & strformTitle
        End With
        DatabaseHelper.LockWindowUpdate(0)
    End Sub

    ''' <summary>
    ''' The comparison operators appear only when the chosen field has at least one non-null value.
    ''' Otherwise only the two null tests remain, and index 0 becomes "Is Null", which hides the
    ''' value box.
    ''' </summary>
    Private Sub LoadOperators()
        With Me.cbOperator
            .Items.Clear()
            If Me.cbValues.Items.Count Then
                .Items.Add("=")
                .Items.Add(">")
                .Items.Add(">=")
                .Items.Add("<")
                .Items.Add("<=")
                .Items.Add("<>")
            End If

            .Items.Add("Is Null")
            .Items.Add("Is Not Null")
            .SelectedIndex = 0
        End With
    End Sub

    ''' <summary>
    ''' Turns mDefaultQuery into a DISTINCT query on the chosen column and fills cbValues with the
    ''' results. The column name, without brackets, is looked up in the query. The nearest "."
    ''' before it and the "," before that give the table qualifier. With no comma, the text before
    ''' the dot, minus "Select", is used instead.
    ''' </summary>
    Private Sub GetValues(ByVal cb_FLD As String)
        Dim pos As Short
        Dim dotPos As Short
        Dim SQ_STR As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.OpenConnection(mCn, StartupHelpers.GObj_DataHandler.DbName("."))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Call DatabaseHelper.OpenDBConnectionEx(mCn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("."))
            End If

            ' Replacing "[" with a space keeps the string the same length, so positions found in
            ' it still match mDefaultQuery. Example: "Select T.Name, T.Size from T" with [Size]
            ' gives pos 18, dot 17 and comma 14. Mid(15, 2) is " T", so cb_FLD becomes "
            ' T.[Size]".
            pos = InStr(mDefaultQuery, Replace(Replace(cb_FLD, "[", ""), ("]"), ""))
            dotPos = InStrRev(Replace(mDefaultQuery, ("["), " "), ".", (pos))
            If dotPos Then
                pos = InStrRev(mDefaultQuery, ",", (dotPos))
                If pos Then
                    cb_FLD = Mid(mDefaultQuery, pos + 1, dotPos - pos - 1) & "." & cb_FLD
                Else
                    cb_FLD = Replace(VB.Left(mDefaultQuery, (dotPos - 1)), "Select", "") & "." & cb_FLD
                End If
            End If
            If cb_FLD = "[Capacity (MB)]" Then
                cb_FLD = "Capacity As [Capacity (MB)]"
            End If
            ' Everything from the first " from" (found without regard to case) onward is kept. The
            ' example above becomes "Select Distinct  T.[Size] from T". Any text from "Order By"
            ' on is then removed; that search is case-sensitive.
            SQ_STR = "Select Distinct " & cb_FLD & Mid(mDefaultQuery, InStr(LCase(mDefaultQuery), " from"))
            If InStr(SQ_STR, "Order By") > 0 Then
                SQ_STR = VB.Left(SQ_STR, InStr(SQ_STR, "Order By") - 1)
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.OpenRecordSet(mRs, SQ_STR, mCn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Call mGlob.OpenRecordsetEx(mCn, mRs, SQ_STR)
            End If

            Me.cbValues.Items.Clear()
            Dim strValue As String
            ' Null values are skipped, and each other value is converted to a String, so the list
            ' holds only real values.
            While Not mRs.EOF
                If Not IsDBNull(mRs.Fields(0).Value) Then
                    strValue = mRs.Fields(0).Value
                    Me.cbValues.Items.Add(strValue)
                    strValue = String.Empty
                End If
                mRs.MoveNext()
            End While
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseRecordset(mRs, False)
            Else
                Call DatabaseHelper.CloseRecordsetEx(mRs)
            End If
            mCn.Close()
            If Me.cbValues.Items.Count Then Me.cbValues.SelectedIndex = 0
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "FILTER OPERATION", "Filter Load values Returned Error")
        End Try
    End Sub

    Private Sub frmFilter_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        mCn = Nothing
        mRs = Nothing
    End Sub

    Private Sub lbConditions_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lbConditions.SelectedIndexChanged
        Call CommandButtons()
    End Sub

    ''' <summary>
    ''' Delete (key code 46) removes the last condition. Ctrl+Delete, where the modifier bits
    ''' divided by &amp;H10000 give 2, clears the whole list. Any error, such as a missing toolbar
    ''' item, simply ends the handler.
    ''' </summary>
    Private Sub lbConditions_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lbConditions.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        On Error GoTo Y
        If KeyCode = 46 Then
            If Shift = 2 Then
                Call cbndelclick(Toolbar1.Items("clear"), New System.EventArgs())
            Else
                Call cbndelclick(Toolbar1.Items("delete"), New System.EventArgs())
            End If
        End If
Y:
    End Sub

    ''' <summary>
    ''' Keys "9" and "0" add an opening or closing bracket to the current condition, and typed "("
    ''' and ")" remove one. The typed character is written back unchanged.
    ''' </summary>
    Private Sub lbConditions_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles lbConditions.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        On Error GoTo subexit
        Select Case Chr(KeyAscii)
            Case "9"
                Call cbndelclick(Toolbar1.Items("open"), New System.EventArgs())
            Case "0"
                Call cbndelclick(Toolbar1.Items("closeex"), New System.EventArgs())
            Case "("
                Call cbndelclick(Toolbar1.Items("delopen"), New System.EventArgs())
            Case ")"
                Call cbndelclick(Toolbar1.Items("delclose"), New System.EventArgs())
        End Select
subexit:

        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Acts on the selected condition, or on the first one when nothing is selected. On lines after
    ''' the first, the opening bracket goes at or comes from character 5, just past the prefix.
    ''' Example: "open" turns "OR  [Size] &gt; 1" into "OR  ([Size] &gt; 1". "delete" always removes
    ''' the last line, not the selected one.
    ''' </summary>
    Private Sub cbndelclick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles open.Click, closeex.Click, delopen.Click, delclose.Click, delete.Click, clear.Click
        Dim btn As ToolStripItem = eventSender
        Dim nIndex As Short
        Dim cString As String
        nIndex = Me.lbConditions.SelectedIndex
        If nIndex = -1 Then nIndex = 0
        cString = VB6.GetItemString(lbConditions, nIndex)
        Select Case btn.Name

            Case "open"
                If (nIndex = 0) Then
                    cString = "(" & cString
                Else
                    cString = VB.Left(cString, 4) & "(" & Mid(cString, 5)
                End If
                Call VB6.SetItemString(lbConditions, nIndex, cString)
            Case "closeex"
                Call VB6.SetItemString(lbConditions, nIndex, cString & ")")

            Case "delopen"
                If (nIndex = 0) Then
                    If VB.Left(cString, 1) = "(" Then
                        cString = VB.Right(cString, Len(cString) - 1)
                    End If
                Else
                    If Mid(cString, 5, 1) = "(" Then
                        cString = VB.Left(cString, 4) & VB.Right(cString, Len(cString) - 5)
                    End If
                End If
                Call VB6.SetItemString(lbConditions, nIndex, cString)

            Case "delclose"
                If VB.Right(cString, 1) = ")" Then
                    Call VB6.SetItemString(lbConditions, nIndex, VB.Left(cString, Len(cString) - 1))
                End If

            Case "delete"
                Me.lbConditions.Items.RemoveAt(Me.lbConditions.Items.Count - 1)
                lbConditions.Refresh()

            Case "clear"
                Me.lbConditions.Items.Clear()

                lbConditions.Refresh()
        End Select
        ' Refreshes the button and toolbar state, so the bracket-removal items match the edited
        ' line.
        CommandButtons()
    End Sub

    ''' <summary>
    ''' Loads the saved conditions for this resource and tab, ordered by Sno. Domain and host
    ''' filters are added only when those values are non-empty. On SQL, strPath from GetTableResName
    ''' prefixes the table name; on MDB it stays empty, giving "[tblFilter]". The list is replaced
    ''' only if the recordset opened.
    ''' </summary>
    Private Sub LoadConditions()
        Dim nStatus As Boolean
        Dim strFilterQuery As String
        Dim oConnTemp As Object = Nothing
        Dim oRsTemp As Object = Nothing
        nStatus = False
        Dim nOPened As Boolean = False
        Dim strPath As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                oConnTemp = CreateObject("ADODB.Connection")
                oRsTemp = CreateObject("ADODB.RecordSet")
                nStatus = NTFSAuditorCommon.mGlob.OpenConnection(oConnTemp, StartupHelpers.GObj_DataHandler.DbName("Filter"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strPath = StartupHelpers.GObj_DataHandler.GetTableResName("Filter")
                nStatus = DatabaseHelper.OpenDBConnectionEx(oConnTemp, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter"))
            End If

            If nStatus Then
                strFilterQuery = "Select * from [" & strPath & "tblFilter] Where RLevel=" & NTFSAuditorCommon.mGlob.Quotes(mStr_Resource) & " And STab=" & NTFSAuditorCommon.mGlob.Quotes(mStr_Tab)
                strFilterQuery = strFilterQuery & IIf(Len(m_strDomain) = 0, "", " And [Domain Name]=" & NTFSAuditorCommon.mGlob.Quotes(m_strDomain))
                strFilterQuery = strFilterQuery & IIf(Len(mStr_Host) = 0, "", " And [Host Name]=" & NTFSAuditorCommon.mGlob.Quotes(mStr_Host)) & " Order By Sno"

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    nOPened = NTFSAuditorCommon.mGlob.OpenRecordSet(oRsTemp, strFilterQuery, oConnTemp, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    nOPened = mGlob.OpenRecordsetEx(oConnTemp, oRsTemp, strFilterQuery)
                End If

                If nOPened Then
                    Me.lbConditions.Items.Clear()
                    While Not oRsTemp.EOF
                        Me.lbConditions.Items.Add(oRsTemp.Fields("Conditions").Value)
                        oRsTemp.MoveNext()
                    End While
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(oRsTemp, True)
                Else
                    Call DatabaseHelper.CloseRecordsetEx(oRsTemp)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(oConnTemp)
            Else
                Call DatabaseHelper.CloseDBConnectionEx(oConnTemp)
            End If
        Catch ex As Exception
            ' Only the error number is logged, passed both as the number and as the description
            ' text.
            Call mGlob.WriteToLog(Err.Number, CStr(Err.Number), MODULE_NAME, "LoadConditions")
        Finally
            If Not oConnTemp = Nothing Then
                oConnTemp = Nothing
            End If
            If Not oRsTemp = Nothing Then
                oRsTemp = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the default query only to read its column list. Each column whose type code is not 203
    ''' on MDB, or not 201 on SQL, is added in brackets, with its type code stored as item data for
    ''' cbnAdd0_Click.
    ''' </summary>
    Private Sub LoadFields()
        Dim oRsTemp As Object = Nothing
        Dim oConnTemp As Object = Nothing
        Dim nStatus As Boolean = False
        Dim nOPened As Boolean = False
        Dim igId As Short
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                oConnTemp = CreateObject("ADODB.Connection")
                oRsTemp = CreateObject("ADODB.RecordSet")
                nStatus = NTFSAuditorCommon.mGlob.OpenConnection(oConnTemp, StartupHelpers.GObj_DataHandler.DbName("."))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                nStatus = DatabaseHelper.OpenDBConnectionEx(oConnTemp, StartupHelpers.GObj_DataHandler.SingleSQLDbName("."))
            End If

            If nStatus = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    nOPened = NTFSAuditorCommon.mGlob.OpenRecordSet(oRsTemp, mDefaultQuery, oConnTemp, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    nOPened = mGlob.OpenRecordsetEx(oConnTemp, oRsTemp, mDefaultQuery)
                End If

                If nOPened Then
                    Me.cbField.Items.Clear()
                    For igId = 0 To oRsTemp.Fields.Count - 1
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            If oRsTemp.Fields(igId).Type <> 203 Then
                                Me.cbField.Items.Add("[" & oRsTemp.Fields(igId).Name & "]")
                                VB6.SetItemData(Me.cbField, Me.cbField.Items.Count - 1, oRsTemp.Fields(igId).Type)
                            End If
                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            If oRsTemp.Fields(igId).Type <> 201 Then
                                Me.cbField.Items.Add("[" & oRsTemp.Fields(igId).Name & "]")
                                VB6.SetItemData(Me.cbField, Me.cbField.Items.Count - 1, oRsTemp.Fields(igId).Type)
                            End If
                        End If
                    Next
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(oRsTemp, True)
                Else
                    Call DatabaseHelper.CloseRecordsetEx(oRsTemp)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(oConnTemp)
            Else
                Call DatabaseHelper.CloseDBConnectionEx(oConnTemp)
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadFields")
        End Try
    End Sub

    ''' <summary>
    ''' With an empty list, the OR button is disabled and the AND button reads "Add", because the
    ''' first condition takes no prefix. The bracket-removal items are enabled only when the
    ''' selected line (or the first, if none is selected) has "(" at character 1, or at 5 after a
    ''' prefix, or ends with ")".
    ''' </summary>
    Private Sub CommandButtons()
        If lbConditions.Items.Count > 0 Then
            Me.cbnAdd0.Text = "&AND to Filter"
            Me.cbnAdd1.Enabled = True
        Else
            Me.cbnAdd1.Enabled = False
            Me.cbnAdd0.Text = "&Add to Filter"
        End If
        Dim selectedCondition As String
        Toolbar1.Items("clear").Enabled = lbConditions.Items.Count > 0
        Toolbar1.Items("delete").Enabled = lbConditions.Items.Count > 0
        Toolbar1.Items("open").Enabled = lbConditions.Items.Count > 0
        Toolbar1.Items("closeex").Enabled = lbConditions.Items.Count > 0
        If lbConditions.Items.Count = 0 Then
            Toolbar1.Items("delclose").Enabled = False
            Toolbar1.Items("delopen").Enabled = False
        Else
            selectedCondition = If(lbConditions.SelectedIndex = -1, VB6.GetItemString(lbConditions, 0), VB6.GetItemString(lbConditions, lbConditions.SelectedIndex))
            If lbConditions.SelectedIndex <= 0 Then
                Toolbar1.Items("delopen").Enabled = (VB.Left(selectedCondition, 1) = "(")
            Else
                Toolbar1.Items("delopen").Enabled = (Mid(selectedCondition, 5, 1) = "(")
            End If
            Toolbar1.Items("delclose").Enabled = (VB.Right(selectedCondition, 1) = ")")
        End If
    End Sub

    ''' <summary>
    ''' Replaces the stored filter for this key as a whole. The matching rows are deleted, then one
    ''' row is inserted for each list line, with Sno numbered 1 to n in list order. LoadConditions
    ''' reads them back in that order.
    ''' </summary>
    Private Sub SaveSettings()
        Dim strPath As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Call NTFSAuditorCommon.mGlob.OpenConnection(mCn, StartupHelpers.GObj_DataHandler.DbName("Filter"))
            Call NTFSAuditorCommon.mGlob.OpenRecordSet(mRs, "Select * from tblFilter Where RLevel=" & NTFSAuditorCommon.mGlob.Quotes(mStr_Resource) & " And STab=" & NTFSAuditorCommon.mGlob.Quotes(mStr_Tab) & " And [Domain Name]=" & NTFSAuditorCommon.mGlob.Quotes(m_strDomain) & _
                 IIf(Len(mStr_Host) = 0, "", " And [Host Name]=" & NTFSAuditorCommon.mGlob.Quotes(mStr_Host)) & " Order By Sno", mCn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If DatabaseHelper.OpenDBConnectionEx(mCn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter")) Then
                strPath = StartupHelpers.GObj_DataHandler.GetTableResName("Filter")
                Call mGlob.OpenRecordsetEx(mCn, mRs, "Select * from [" & strPath & "tblFilter] Where RLevel=" & NTFSAuditorCommon.mGlob.Quotes(mStr_Resource) & " And STab=" & NTFSAuditorCommon.mGlob.Quotes(mStr_Tab) & " And [Domain Name]=" & NTFSAuditorCommon.mGlob.Quotes(m_strDomain) & _
                           IIf(Len(mStr_Host) = 0, "", " And [Host Name]=" & NTFSAuditorCommon.mGlob.Quotes(mStr_Host)) & " Order By Sno")
            End If
        End If


        ' Requery after each Delete reloads the rows that still match, so the loop ends only once
        ' none remain.
        Do While Not mRs.EOF  ' empty the table 1st.
            mRs.Delete()
            mRs.requery()
        Loop
        Dim i As Short
        For i = 0 To Me.lbConditions.Items.Count - 1
            mRs.AddNew()
            mRs("RLevel") = mStr_Resource
            mRs("Domain Name") = m_strDomain
            mRs("Host Name") = mStr_Host
            mRs("STab") = mStr_Tab
            mRs("Sno") = i + 1
            mRs("Conditions") = VB6.GetItemString(lbConditions, i)
            mRs.Update()
        Next
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Call NTFSAuditorCommon.mGlob.CloseRecordset(mRs, False)
        Else
            Call DatabaseHelper.CloseRecordsetEx(mRs)
        End If
        mCn.Close()
    End Sub

    Private Sub Toolbar1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Toolbar1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim x As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        ' The delete tooltip names the last condition, because "delete" removes that one.
        If Toolbar1.Items("delete").Enabled Then
            Toolbar1.Items("delete").ToolTipText = "Delete : " & VB6.GetItemString(lbConditions, lbConditions.Items.Count - 1)
        Else
            Toolbar1.Items("delete").ToolTipText = "Delete Condition       [Keyboard : Del]"
        End If
    End Sub

End Class
End Namespace
