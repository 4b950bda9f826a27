Imports System.Windows.Forms

Namespace NTFSAUDITOR
Public Class frmTimePeriodSelectionByreports

    ''' <summary>
    ''' Event raised for applying the selected archives for all the servers
    ''' </summary>
    Public Event ApplyToserver()
    Public _IsReferenceTimePeriod As Boolean = False

#Region "Events"

    ''' <summary>
    ''' OK button click event
    ''' </summary>
    Private Sub btnapply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' With nothing checked the dialog stays open.
        If TimePeriodList.CheckedItems.Count > 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Select a time period for comparison", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Cancel button click event
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelTimePeriodButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Apply to server button click event which checks the selection in the archive list.
    ''' Closes the archive selection form on applying the selection
    ''' </summary>
    Private Sub ApplyToServerButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ApplyToServerButton.Click
        ' The event is raised before Close so handlers can still read CheckedItems. DialogResult
        ' is not set on this path.
        If TimePeriodList.CheckedItems.Count > 0 Then
            RaiseEvent ApplyToserver()
            Me.Close()
        Else
            MessageBox.Show("Select atleast one item for applying", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Sets all the items in the archive list checked or unchecked
    ''' </summary>
    Public Sub Selectall(ByVal state As Boolean)
        ' In reference mode each check clears the others, so Select all leaves only the last item
        ' checked.
        Try
            Dim i As Int32
            For i = 0 To TimePeriodList.Items.Count - 1
                TimePeriodList.SetItemChecked(i, state)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' All the items are checked when the select all button is clicked
    ''' </summary>
    Private Sub SelectAllButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SelectAllButton.Click
        Call Selectall(True)
    End Sub

    ''' <summary>
    ''' All the items are unchecked when the clear all button is clicked
    ''' </summary>
    Private Sub ClearAllButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ClearAllButton.Click
        Call Selectall(False)
    End Sub

    ''' <summary>
    ''' In reference mode only one period stays checked. Checking an item clears every other one,
    ''' and those SetItemChecked calls come back through this handler as Checked to Unchecked.
    ''' </summary>
    Private Sub TimePeriodList_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles TimePeriodList.ItemCheck
        If IsReferenceTimePeriod Then
            If e.CurrentValue = CheckState.Unchecked Then
                e.NewValue = CheckState.Checked
                InitializeSelection(TimePeriodList.Items.Item(e.Index))
            ElseIf e.CurrentValue = CheckState.Checked Then
                e.NewValue = CheckState.Unchecked
            End If
        End If
    End Sub


    Public Property IsReferenceTimePeriod() As Boolean
        Set(ByVal value As Boolean)
            _IsReferenceTimePeriod = value
        End Set
        Get
            Return _IsReferenceTimePeriod
        End Get
    End Property


    Private Sub InitializeSelection(ByVal Selectedxml As String)
        Try
            Dim i As Int32
            Dim StrItem As String = String.Empty
            For i = 0 To TimePeriodList.Items.Count - 1
                StrItem = String.Empty
                ' Items are expected to be strings. A non-string item throws here, the error is
                ' swallowed and the rest are left unchanged.
                StrItem = TimePeriodList.Items.Item(i)
                ' Items are matched by text, so another item with the same text stays checked.
                If (String.Equals(StrItem, Selectedxml) = False) Then
                    TimePeriodList.SetItemChecked(i, False)
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

#End Region

End Class
End Namespace
