' A dialog that shows server names in a checked list box so the user can pick which servers a
' report uses. The owner fills the list with AddNodes or AddNodesFromdictionary before showing it,
' then reads the checked items after the dialog closes. OK closes with DialogResult.OK only when
' at least one item is checked, and Cancel closes with Cancel. When IsReference is True, the
' ItemCheck handler makes the list single-select by unchecking every other item whenever one gets
' checked. Most methods catch exceptions and log them through mGlob.WriteToLog instead of
' rethrowing.
Imports NTFSAuditorCommon

Namespace NTFSAUDITOR
Public Class frmServerSelection
    Public Const MODULE_NAME As String = "NTFSAUDITOR-Main-frmServerSelection"
    ''' <summary>
    ''' When True, chklstServer_ItemCheck keeps at most one distinct server name checked.
    ''' </summary>
    Private m_bIsReference As Boolean = False

    Event OnApplytoreportsClicked()
    Private m_IsUserInput_Checkbox As Boolean = False
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try



            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdCancel.Click")
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            
            ' With nothing checked, the dialog stays open and shows a message, so an OK result
            ' always comes with at least one checked item.
            If ServerListBox.CheckedItems.Count > 0 Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MessageBox.Show("Please select a server for the report", "Server selection", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OKButton_Click")
        End Try
    End Sub

    Private Sub frmServerSelection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Replaces any existing entries, keeping the list's order, and adds duplicates as separate
    ''' rows. The Clear call sits outside the Try, so an exception there reaches the caller rather
    ''' than the log.
    ''' </summary>
    Public Sub AddNodes(ByVal items As List(Of String))

        Dim strValue As String
        ServerListBox.Items.Clear()
        Try
            For Each strValue In items
                ServerListBox.Items.Add(strValue)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Only the dictionary's values are shown and its keys are dropped, so a caller must map
    ''' checked entries back to keys by their value. Entries appear in the dictionary's enumeration
    ''' order.
    ''' </summary>
    Public Sub AddNodesFromdictionary(ByVal items As Dictionary(Of String, String))


        Dim strValue As String

        Try

            ServerListBox.Items.Clear()
            For Each strValue In items.Values
                ServerListBox.Items.Add(strValue)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddNodesFromdictionary")
        End Try


    End Sub

    ''' <summary>
    ''' Each SetItemChecked call raises ItemCheck. In reference mode each check clears the others,
    ''' so Selectall(True) leaves only the last item checked.
    ''' </summary>
    Public Sub Selectall(ByVal state As Boolean)
        Dim iCnt As Integer

        Try
            If ServerListBox.Items.Count > 0 Then
                For iCnt = 0 To ServerListBox.Items.Count - 1
                    ServerListBox.SetItemChecked(iCnt, state)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Selectall")
        End Try
    End Sub

    ''' <summary>
    ''' The form does nothing itself here; the owner decides what applying to reports means by
    ''' handling the event.
    ''' </summary>
    Private Sub cmdApplyAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyAllButton.Click
        Try
            RaiseEvent OnApplytoreportsClicked()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdApplyAll")
        End Try
    End Sub
    Public Property IsReference() As Boolean
        Get
            Return m_bIsReference
        End Get
        Set(ByVal Value As Boolean)
            m_bIsReference = Value
        End Set
    End Property
    ''' <summary>
    ''' The state of the check box (used to check when the check box state needs to be toggled)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsUserInput_Checkbox() As Boolean
        Get
            Return m_IsUserInput_Checkbox
        End Get
        Set(ByVal value As Boolean)
            m_IsUserInput_Checkbox = value
        End Set
    End Property
    ''' <summary>
    ''' In reference mode, NewValue is forced to the opposite of CurrentValue. When an item is being
    ''' checked, the others are unchecked before the new value is committed. Those nested ItemCheck
    ''' calls take the Checked-to-Unchecked branch, so they do not recurse further.
    ''' </summary>
    Private Sub chklstServer_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ServerListBox.ItemCheck
        Try
            ServerListBox.Update()
            If m_bIsReference = True Then
                If e.CurrentValue = CheckState.Unchecked Then
                    e.NewValue = CheckState.Checked

                    UnCheckotherItems(ServerListBox.Items(e.Index))
                ElseIf e.CurrentValue = CheckState.Checked Then
                    e.NewValue = CheckState.Unchecked
                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chklstServer.ItemCheck")
        End Try
    End Sub

    ''' <summary>
    ''' Items are matched by text, not index. For items "A","B","A", checking the first "A" unchecks
    ''' "B" but leaves the second "A" as it was.
    ''' </summary>
    Private Sub UnCheckotherItems(ByVal str As String)
        Dim iCount As Integer
        Dim checkStr As String
        Try
            For iCount = 0 To ServerListBox.Items.Count - 1
                checkStr = String.Empty
                checkStr = ServerListBox.Items(iCount)
                If String.Equals(checkStr, str) Then
                Else
                    ServerListBox.SetItemChecked(iCount, False)
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UnCheckotherItems")
        End Try
    End Sub
    ''' <summary>
    ''' Clears the user-input flag before CheckAllItems runs.
    ''' </summary>
    Public Function IsAllListitemSelected_Test() As Boolean
        Dim allItems As CheckedListBox.CheckedItemCollection
        Try
            Me.ServerListBox.Refresh()

            allItems = Me.ServerListBox.CheckedItems
            Me.IsUserInput_Checkbox = False

            If CheckAllItems() Then

            Else


            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsAllListitemSelected_Test")
        End Try

    End Function

    ''' <summary>
    ''' Each CheckState is converted to Boolean, so Unchecked gives False and both Checked and
    ''' Indeterminate count as checked. The loop stops at the first unchecked item. For 3 items with
    ''' the second unchecked, iCheckCnt is 1, and 1 is not 3, so the result is False. An empty list
    ''' gives 0 = 0, which is True.
    ''' </summary>
    Public Function CheckAllItems() As Boolean
        Dim bRet As Boolean = False
        Dim iCnt As Integer
        Dim bChecked As Boolean
        Dim iCheckCnt As Integer = 0

        Try
            For iCnt = 0 To Me.ServerListBox.Items.Count - 1
                bChecked = Me.ServerListBox.GetItemCheckState(iCnt)
                If bChecked = False Then
                    bRet = False
                    Exit For
                Else
                    iCheckCnt = iCheckCnt + 1

                End If

            Next


            If iCheckCnt = Me.ServerListBox.Items.Count Then
                bRet = True
            End If


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckAllItems")
        End Try

        Return bRet

    End Function

    ''' <summary>
    ''' Shares Selectall with Clear All, so reference-mode rules apply to both buttons.
    ''' </summary>
    Private Sub CmdSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllButton.Click
        Selectall(True)
    End Sub

    Private Sub cmdClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearAllButton.Click
        Selectall(False)
    End Sub

End Class
End Namespace
