' Validates typed user or group account names and keeps a list view of the accounts chosen on a
' form. The add button trims the text box entry and runs it through IsValidAccountName, which
' calls HasInvalidAccountNameChars. It then checks ListItemPresent for a duplicate before adding
' the entry. The remove button drops the selected item and reselects the last one. Feedback
' appears through ShowToolTip as a balloon on the text box, and the handlers and validators pass
' caught errors to WriteToLog.
Imports NTFSAuditorCommon.mGlob
Imports DomainTreeForms.DomainScanFunctions


Namespace NTFSAuditorDomainScanner
Public Class frmUserProfileNew

    ''' <summary>
    ''' Passed as the module argument to every WriteToLog call in this class, so logged errors can
    ''' be traced to this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "frmUserProfileNew"

    ''' <summary>
    ''' Accepts only a prefix\name form with exactly one backslash and no space beside it, a name
    ''' other than ".", none of the characters HasInvalidAccountNameChars rejects, and a name that
    ''' differs from its prefix. For example "CORP\jsmith" passes, while "CORP\CORP", "\jsmith",
    ''' "CORP\" and "CORP \jsmith" all fail.
    ''' </summary>
    Public Function IsValidAccountName(ByVal strAccountName As String) As Boolean
        Try
            'Purpose : To checks AccountName  For Valid Characters
            'Input   : strAccountName - 
            'Output  : Boolean
            'Note    :
            Dim intSpacer As Int16
            Dim strDomainTmp, strMachTemp As String
            Dim strTmpAccountName As String
            ' Starts False, so any rule that fails simply skips the later assignment to True.
            IsValidAccountName = False

            strTmpAccountName = Trim(strAccountName)
            ' Only the first backslash is found here; the single-backslash check further down
            ' rejects inputs such as "a\b\c".
            intSpacer = strTmpAccountName.IndexOf("\")
            'If Server is specified in Account name then there should be a domain name/workgroup name also specified
            If (Not String.IsNullOrEmpty(strTmpAccountName) AndAlso (intSpacer > 0) AndAlso (intSpacer <> strTmpAccountName.Length - 1)) Then

                ' The position tests guarantee both parts are non-empty; for "CORP\jsmith"
                ' intSpacer is 4, giving "CORP" and "jsmith".
                strMachTemp = strTmpAccountName.Substring(0, intSpacer)
                strDomainTmp = strTmpAccountName.Substring(intSpacer + 1)

                ' Blank username is not allowed
                If (Not strMachTemp.EndsWith(Space(1)) AndAlso Not strDomainTmp.StartsWith(Space(1))) Then

                    ' Rejoins the trimmed parts around one backslash, and every remaining check
                    ' works on this rebuilt string.
                    strDomainTmp = Trim(strMachTemp) & "\" & Trim(strDomainTmp)
                    'Has only one "\" character in Account Name
                    If strDomainTmp.IndexOf("\") = strDomainTmp.LastIndexOf("\") Then
                        'If the account name is only "." then it is not valid
                        If strDomainTmp.Substring(strDomainTmp.IndexOf("\") + 1) <> "." Then
                            'Has valid characters in the User profile name e.g. "_"," ","a" etc
                            If Not HasInvalidAccountNameChars(strDomainTmp) Then
                                'The part "machinename\" of the *strAccountNAme* must not be same as "\accountName"
                                If Mid$(strDomainTmp, 1, InStr(1, strDomainTmp, "\") - 1) <> Mid$(strDomainTmp, InStrRev(strDomainTmp, "\") + 1) Then
                                    ' Reached only when all nested checks pass. The last check
                                    ' compares the text before the first backslash with the text
                                    ' after the last one, which are the two halves because only
                                    ' one backslash exists.
                                    IsValidAccountName = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidAccountNamer")
            ' Ensures a False result after any exception, so a failed check never admits the name.
            IsValidAccountName = False

        End Try


    End Function

    ''' <summary>
    ''' Backslash, space, period and underscore are not in the set, so they pass here and are judged
    ''' by IsValidAccountName instead.
    ''' </summary>
    Public Function HasInvalidAccountNameChars(ByVal strAccountName As String) As Boolean
        Try
            '
            ' Purpose : Checks For Invalid Characters in the Account Name
            ' Input   : strAccountName - Account Name or Profile name (string containing accountName)
            ' Output  : Boolean
            ' Note    :
            '
            HasInvalidAccountNameChars = False
            ' IndexOfAny returns -1 only when none of the fifteen characters occur. Any other
            ' position, such as 4 for "CORP@x", means the name contains an invalid character.
            Select Case strAccountName.IndexOfAny(New Char() {"/"c, """"c, "["c, "]"c, ":"c, "|"c, "<"c, ">"c, "+"c, "="c, ";"c, ","c, "?"c, "*"c, "@"c})
                Case -1
                    HasInvalidAccountNameChars = False

                Case Else
                    HasInvalidAccountNameChars = True
            End Select
        Catch ex As Exception
            ' After an exception the result keeps the False assigned at the start.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "HasInvalidAccountNameChars")
        End Try
    End Function

    ''' <summary>
    ''' Looks the name up by item key, which the add handler stores in lower case. The key lookup of
    ''' the ListView item collection ignores case, so "CORP\JSmith" matches a stored "corp\jsmith".
    ''' </summary>
    Public Function ListItemPresent(ByVal objListView As System.Windows.Forms.ListView, ByVal strAccountName As String) As Boolean
        'Purpose : To Determine if the items exists in the list or not...
        'Input   : objListView - A listView, strAccountName - An account Name
        'Output  : True or False
        'Note    :

        On Error Resume Next
        Dim mListViewItm As New ListViewItem
        ' Leaves before the lookup with the default False result when ISEmpty reports the name.
        If DomainTreeForms.DomainScanFunctions.ISEmpty(strAccountName) Then Exit Function
        Call Err.Clear()
        If objListView.Items.ContainsKey(strAccountName) Then
            ListItemPresent = True
        End If

    End Function

    ''' <summary>
    ''' Removes by position, so the index must belong to this same list view, as in cmdRemove_Click,
    ''' which passes its first selected item.
    ''' </summary>
    Private Sub RemoveItemFromList(ByRef lvwSelected As System.Windows.Forms.ListView, ByRef objIndex As Integer)
        'Purpose : To Remove the Item from the List
        'Input   : lvwSelected - Listview, objIndex - Index of the list item
        'Output  : Removes the item from the listview
        'Note    :
        lvwSelected.Items.RemoveAt(objIndex)
    End Sub

    Private Sub cmdAddAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddAccount.Click
        Dim blnTemp As Boolean
        Dim strTemp As String = String.Empty
        Dim strAccntTmp As String

        Try
            strAccntTmp = Trim(txtSpecifyAccountName.Text)
            ' An empty entry skips validation and leaves blnTemp False, so the format tooltip is
            ' shown instead.
            If Not String.IsNullOrEmpty(strAccntTmp) Then
                blnTemp = IsValidAccountName(strAccntTmp)
            End If
            If blnTemp Then
                If ListItemPresent(lvwSelectedAccounts, strAccntTmp) = False Then
                    ' The key is the lower-cased name and the display text is the name as typed,
                    ' with an empty image key; the uniform lower-case key is what ListItemPresent
                    ' searches.
                    lvwSelectedAccounts.Items.Add(LCase(strAccntTmp), strAccntTmp, "")
                    ' The box is cleared only after a successful add, so a rejected or duplicate
                    ' entry stays there for editing.
                    txtSpecifyAccountName.Text = String.Empty

                Else
                    ShowToolTip(DomainTreeForms.DomainScanFunctions.Quotes(strAccntTmp) & " already exists in the list.", txtSpecifyAccountName, "NTFS Security Auditor", ToolTipIcon.Info)
                    ShowToolTip(DomainTreeForms.DomainScanFunctions.Quotes(strAccntTmp) & " already exists in the list.", txtSpecifyAccountName, "NTFS Security Auditor", ToolTipIcon.Info)
                End If
            Else
                ShowToolTip("Enter a valid account name in Domain Name\Account Name format.", txtSpecifyAccountName, "NTFS Security Auditor", ToolTipIcon.Info)
                ShowToolTip("Enter a valid account name in Domain Name\Account Name format.", txtSpecifyAccountName, "NTFS Security Auditor", ToolTipIcon.Info)
            End If

            ' Runs after every attempt, successful or not, so the remove button follows whether
            ' the list has items and the first item is selected for it.
            If lvwSelectedAccounts.Items.Count > 0 Then
                cmdRemoveAccntFromList.Enabled = True
                lvwSelectedAccounts.Items.Item(0).Selected = True
            Else
                cmdRemoveAccntFromList.Enabled = False
            End If
            If txtSpecifyAccountName.Enabled Then
                txtSpecifyAccountName.Focus()
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddAccount_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Removes only the first selected item, then selects the last remaining item so the remove
    ''' button can be pressed again at once. The button is not disabled here when the list becomes
    ''' empty.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveAccntFromList.Click

        Try
            If lvwSelectedAccounts.Items.Count > 0 Then
                If lvwSelectedAccounts.SelectedItems.Count > 0 Then
                    Call RemoveItemFromList(lvwSelectedAccounts, lvwSelectedAccounts.SelectedItems(0).Index)
                    If lvwSelectedAccounts.Items.Count > 0 Then
                        lvwSelectedAccounts.Items.Item(lvwSelectedAccounts.Items.Count - 1).Selected = True
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdRemove_Click")
        End Try
    End Sub

    Private Sub ShowToolTip(ByVal Message As String, ByVal mControl As System.Windows.Forms.IWin32Window, _
                                Optional ByVal ToolTipTitle As String = "", Optional ByRef TipIcon As System.Windows.Forms.ToolTipIcon = System.Windows.Forms.ToolTipIcon.None)

        ' Resets title, icon and style of the shared ToolTip1 on every call, so nothing from an
        ' earlier message carries over. The balloon shows next to mControl for 10000 ms.
        With ToolTip1
            .ToolTipTitle = ToolTipTitle
            .ToolTipIcon = TipIcon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = Color.AliceBlue
            .Show(Message, mControl, 10000)
        End With

    End Sub

    ''' <summary>
    ''' Shows a help balloon on the text box with example name formats matching what
    ''' IsValidAccountName accepts.
    ''' </summary>
    Private Sub cmdInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdInfo.Click
        ShowToolTip("Enter user or group account names for which you" & vbNewLine & _
                    "would like to view permissions on files/folders. " & vbNewLine & vbNewLine & _
                    "Example. " & vbNewLine & _
                    "For Builtin account, BUILTIN\Administrators" & vbNewLine & _
                    "For domain account, <Domain Name>\<account Name>" & vbNewLine & _
                    "For Local account, <Server Name>\<Account name>" _
                    , txtSpecifyAccountName, "Specify User/Group Accounts", ToolTipIcon.Info)
        ShowToolTip("Enter user or group account names for which you" & vbNewLine & _
                    "would like to view permissions on files/folders. " & vbNewLine & vbNewLine & _
                    "Example. " & vbNewLine & _
                    "For Builtin account, BUILTIN\Administrators" & vbNewLine & _
                    "For domain account, <Domain Name>\<account Name>" & vbNewLine & _
                    "For Local account, <Server Name>\<Account name>" _
                    , txtSpecifyAccountName, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    Public Function ValidateResult() As Boolean
    End Function

End Class
End Namespace
