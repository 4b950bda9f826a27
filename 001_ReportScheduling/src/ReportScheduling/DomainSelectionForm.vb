' Lets an evaluation user pick the one domain the application will be limited to, and hands the
' choice back through a DomainDialogInfo object. On the first Activated event, LoadAllDomains
' fills the combo box with a placeholder item followed by domain names. Those names come from
' either an MDB list file or a SQL source named after this machine. Combo changes turn the OK
' button on or off. OK runs EvalSelection, which asks the user to confirm, saves the name, updates
' the shared evaluation list and writes the result into the DomainDialogInfo. Cancel marks that
' object canceled and exits the whole application.
Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon

Namespace ReportScheduling
Friend Class DomainSelectionForm

	''' <summary>
	''' Set by the caller through DomainSelectionObject before the form is used. If it is Nothing, a
	''' confirmed choice is neither saved nor returned, and the form stays open.
	''' </summary>
	Private m_oDomainSelectionObject As DomainDialogInfo

	''' <summary>
	''' Passed to WriteToLog as the source name for errors logged by this form.
	''' </summary>
	Const THIS_FILE_NAME As String = "NTFSAUDITOR-Main-frmAppEvalDomainSelection"

    ''' <summary>
    ''' Each real domain row gets item data 0, so the item data tells the placeholder apart from
    ''' real domains.
    ''' </summary>
    Const ALLDOMAINS As Short = -1 'Value stored in ItemData for "All Domains" item
    ''' <summary>
    ''' EnableDisable_OKButton and cboDomain_TextChanged compare the combo text against this exact
    ''' string, so editing it changes when OK is enabled.
    ''' </summary>
    Const NO_DOMAINSELECTED As String = "---Select a domain---"


    Const NODOMAINSFOUND As String = "---No domain found---"
    Const APPEVALMESSAGE As String = "This evaluation version of NTFSSecurityAuditor generates reports for a single domain only. Select a domain from the drop-down list for evaluating the application."

    ''' <summary>
    ''' Activated fires each time the form regains focus, so this flag limits the domain load to the
    ''' first activation. It is reset in Load.
    ''' </summary>
    Private mbInActivateEventExecuted As Boolean

    ''' <summary>
    ''' The value is cast with CType, so anything that isn't a DomainDialogInfo makes the assignment
    ''' throw.
    ''' </summary>
    Public WriteOnly Property DomainSelectionObject() As Object
        Set(ByVal Value As Object)
            m_oDomainSelectionObject = CType(Value, DomainDialogInfo)
        End Set
    End Property

    Private Sub cboDomain_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDomain.SelectedIndexChanged
        EnableDisable_OKButton()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        'mark the dialog as canceled...
        If Not m_oDomainSelectionObject Is Nothing Then m_oDomainSelectionObject.IsDialogCanceled = True

        Me.Close()
        ' Application.Exit ends the application's message loop, so cancelling ends the program
        ' rather than only returning to the caller.
        System.Windows.Forms.Application.Exit()
        Exit Sub
    End Sub


    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Dim sDomainName As String = String.Empty

        EvalSelection()
    End Sub

    ''' <summary>
    ''' Returns without closing the form in these cases: a domain is already counted, the text is
    ''' blank, the lookup returns True, the user answers No, the dialog object is Nothing, or the
    ''' save fails. The form closes only after a successful save.
    ''' </summary>
    Public Sub EvalSelection()

        Dim sDomainName As String

        ' Once any evaluation domain count is recorded, no further domain can be chosen from here.
        If NTFSAuditorCommon.mVariables.giAppEvaluationDomainCount >= 1 Then
            Exit Sub
        End If

        sDomainName = Trim(cboDomain.Text)

        If DatabaseHelper.ISEmpty(sDomainName) Then Exit Sub

        ' When LookupEvaluationDomainList returns True for this name, the method exits without
        ' prompting or saving.
        If NTFSAuditorCommon.mGlob.LookupEvaluationDomainList(sDomainName, NTFSAuditorCommon.mVariables.gvarAppEvaluationDomainList) Then Exit Sub

        ' DefaultButton2 makes No the default answer, so pressing Enter does not commit the
        ' one-time choice.
        If MsgBox("This evaluation version of NTFS Security Auditor generates reports for a single domain only. The domain you select now will be the only domain used by this application for evaluation purposes." & vbCrLf & vbCrLf & "Do you wish to select " & NTFSAuditorCommon.mGlob.Quotes(sDomainName) & " domain for evaluating NTFS Security Auditor?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "NTFS Security Auditor") = MsgBoxResult.Yes Then

            If Not m_oDomainSelectionObject Is Nothing Then

                ' The name is saved first. The shared list and the dialog object are updated only
                ' when the save reports success.
                If Not NTFSAuditorCommon.mGlob.SaveEvaluationDomainName(sDomainName) Then
                    MsgBox("An error occurred saving your settings.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
                Else

                    NTFSAuditorCommon.mGlob.UpdateAppEvalDomainList(NTFSAuditorCommon.mVariables.gvarAppEvaluationDomainList, sDomainName)
                    m_oDomainSelectionObject.DomainName = sDomainName
                    m_oDomainSelectionObject.IsDialogCanceled = False
                    Me.Close()
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the domain list through DatabaseHelper.GetDomainList, then reloads the combo from
    ''' the same source. Window redraw is locked and the wait cursor is shown meanwhile.
    ''' </summary>
    Private Sub cmdRefreshDomains_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshDomains.Click

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)


        Dim bBackEndMdb As Boolean

        bBackEndMdb = (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB)

        ' The source is the MDB list file path when the backend is MDB. Otherwise it is
        ' "NTFSSecurityAuditor-" plus the machine name, for example "NTFSSecurityAuditor-SRV01" on
        ' a computer named SRV01.
        DatabaseHelper.GetDomainList(IIf(bBackEndMdb, mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), True)

        LoadAllDomains(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name))

        DatabaseHelper.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Loads domains only on the first activation but recomputes the OK state every time. On an
    ''' error, the handler logs it, and CleanUp then unlocks redraw and restores the cursor.
    ''' </summary>
    Private Sub frmAppEvalDomainForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        On Error GoTo ErrorHandler

        If Not mbInActivateEventExecuted Then

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            mbInActivateEventExecuted = True

            Me.Refresh()

            DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)

            LoadAllDomains(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name))

        End If

        EnableDisable_OKButton()

CleanUp:
        DatabaseHelper.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

ErrorHandler:
        mGlob.WriteToLog(Err.Number, Err.Description(), THIS_FILE_NAME, "frmAppEvalDomainSelectionForm_Activate")
        Resume CleanUp
    End Sub

    ''' <summary>
    ''' Clears the combo and resets the activation flag, so that the first Activated event performs
    ''' the load.
    ''' </summary>
    Private Sub frmAppEvalDomainSelection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblBanner.Text = APPEVALMESSAGE

        cboDomain.Items.Clear()

        mbInActivateEventExecuted = False
    End Sub

    ''' <summary>
    ''' Opens a connection for the current backend and reads every row of the domains table. If the
    ''' connection or recordset does not open, the combo keeps its previous items. CleanUp runs on
    ''' both the normal path and the error path: it selects the first item and closes the recordset
    ''' and connection.
    ''' </summary>
    Private Sub LoadAllDomains(ByVal sFile As String)

        On Error GoTo ErrorHandler

        Dim oConnection As Object
        Dim oRecordSet As Object
        Dim iIndex As Integer
        Dim bConnOpen As Boolean
        Dim bRSOpen As Boolean

        Dim sDatabase As String = String.Empty
        Dim sSQLStr As String = String.Empty
        Dim sDomainName As String = String.Empty

        oConnection = Nothing
        oRecordSet = Nothing

        bConnOpen = False
        bRSOpen = False
        sDomainName = String.Empty
        sDatabase = String.Empty


        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            sDatabase = "MainDB"
        End If

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

            oConnection = CreateObject("ADODB.Connection")
            oRecordSet = CreateObject("ADODB.Recordset")

            bConnOpen = NTFSAuditorCommon.mGlob.OpenConnection(oConnection, mGlob.CurrentPath("ARKMain.lst", True))

            If bConnOpen = True Then
                ' Browser-service enumeration reads tblDomains, and any other enumeration mode
                ' reads tblADDomains.
                If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then

                    bRSOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(oRecordSet, "Select * from [" & "tblDomains" & "]", oConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                Else

                    bRSOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(oRecordSet, "Select * from [" & "tblADDomains" & "]", oConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                End If

            End If

        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

            bConnOpen = DatabaseHelper.OpenDBConnectionEx(oConnection, "NTFSSecurityAuditor-" & My.Computer.Name)

            If bConnOpen = True Then

                If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                    bRSOpen = mGlob.OpenRecordsetEx(oConnection, oRecordSet, "Select * from " & "[" & sDatabase & "tblDomains" & "]")
                Else

                    bRSOpen = mGlob.OpenRecordsetEx(oConnection, oRecordSet, "Select * from " & "[" & sDatabase & "tblADDomains" & "]")
                End If

            End If

        End If

        If bConnOpen Then
            If bRSOpen Then

                With cboDomain
                    ' The combo is cleared only after the recordset opened, so a failed read does
                    ' not empty an already filled list.
                    .Items.Clear()

                    ' The placeholder always comes first. Its text shows whether the recordset has
                    ' any rows.
                    If Not oRecordSet.EOF Then

                        .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(NO_DOMAINSELECTED, ALLDOMAINS))
                    Else

                        .Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(NODOMAINSFOUND, ALLDOMAINS))
                    End If


                    While Not oRecordSet.EOF
                        ' Each row adds the value of its "Domain Name" field as one item, and the
                        ' index returned by Add is used to set that item's data to 0.
                        iIndex = .Items.Add(oRecordSet("Domain Name").Value)
                        Microsoft.VisualBasic.Compatibility.VB6.Support.SetItemData(cboDomain, iIndex, 0)

                        oRecordSet.MoveNext()
                    End While

                End With

            End If
        End If

CleanUp:
        ' Selecting index 0 puts the placeholder in the text box. That raises
        ' SelectedIndexChanged, which leaves OK disabled for "---Select a domain---".
        If cboDomain.Items.Count Then cboDomain.SelectedIndex = 0

        NTFSAuditorCommon.mGlob.CloseRecordset(oRecordSet, True)
        NTFSAuditorCommon.mGlob.CloseConnection(oConnection)

        Exit Sub

ErrorHandler:

        mGlob.WriteToLog(Err.Number, Err.Description(), THIS_FILE_NAME, "LoadAllDomains")
        Resume CleanUp
    End Sub

    Private Sub EnableDisable_OKButton()

        Dim bEnableOKButton As Boolean

        bEnableOKButton = False

        ' OK is enabled only when the list has items and the trimmed text is non-blank and differs
        ' from the select-a-domain placeholder.
        If cboDomain.Items.Count AndAlso Not String.IsNullOrEmpty(cboDomain.Text.Trim) Then
            If cboDomain.Text.Trim <> NO_DOMAINSELECTED Then
                bEnableOKButton = True
            End If
        End If

        cmdOK.Enabled = bEnableOKButton
    End Sub

    ''' <summary>
    ''' Repeats the OK check on every text change. This version compares the untrimmed text and has
    ''' no blank-text test, so when the list has items, any text other than the placeholder enables
    ''' OK.
    ''' </summary>
    Private Sub cboDomain_TextChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cboDomain.TextChanged

        Dim bEnableOKButton As Boolean

        bEnableOKButton = False

        If cboDomain.Items.Count Then
            If cboDomain.Text <> NO_DOMAINSELECTED Then
                bEnableOKButton = True
            End If
        End If

        cmdOK.Enabled = bEnableOKButton
    End Sub

End Class
End Namespace
