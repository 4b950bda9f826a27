' Helpers for the scheduling screens. They keep tree check boxes consistent, turn the selected
' tree node into the shared domain and host strings, validate file and server names, remove
' reports from trees and grids, and fill a scheduled task with default settings. SetChildNodes
' pushes a check state down at most three levels, while SetParentNode and SetParentNodeCheckBox
' recompute ancestors from their children's states. GObj_DataHandler is the shared state: its GFrm
' supplies collector settings and its GStr_Domain and GStr_Host receive SetDomain_Host's output.
' The list, grid and collector arguments are late-bound Objects, so a missing member only shows up
' at run time, where several routines log the error or drop it.
Imports NTFSAuditorCommon
Namespace ReportScheduling
Partial Module DatabaseHelper
    '============================================================================================
    ' procedure used to set the child nodes check property 
    '============================================================================================
    Friend Function SetChildNodes(ByRef ANode As System.Windows.Forms.TreeNode, ByRef blnCheck As Boolean) As Short
        ' Any run-time error jumps to the empty ErrHnd and the function returns 0, because its
        ' result is only assigned after the walk completes.
        On Error GoTo ErrHnd

        'this stores the parent node
        Dim objSelParentNode As System.Windows.Forms.TreeNode

        'this helps to iterative thru nodes
        Dim objSelChildNode As System.Windows.Forms.TreeNode
        Dim objGrandChildNode As System.Windows.Forms.TreeNode

        ' Counts the nodes whose Checked value actually changes; nodes already in the requested
        ' state add nothing.
        Dim iIndexValue As Short

        ' A node without children has nothing to cascade to, so the result is 0.
        If ANode.FirstNode Is Nothing Then
            Exit Function
        End If

        ' Walks ANode's direct children through FirstNode/NextNode; nodes more than three levels
        ' below ANode are never visited.
        objSelParentNode = ANode.FirstNode
        Do Until objSelParentNode Is Nothing
            'Check whether the selected node has any child node
            If objSelParentNode.GetNodeCount(False) > 0 Then
                'this marks the top level node
                If objSelParentNode.Checked = True Or objSelParentNode.Checked = False Then
                    ' Worked example: with blnCheck True, an unchecked leaf child A and a checked
                    ' child B whose one child C is unchecked, A and C change and B does not, so
                    ' the function returns 2.
                    If objSelParentNode.Checked <> IIf(blnCheck = True, True, False) Then
                        iIndexValue = iIndexValue + 1
                    End If
                    ' Assigning Checked on a WinForms TreeNode can raise the tree's BeforeCheck
                    ' and AfterCheck events, so check handlers may run once per node during this
                    ' walk.
                    objSelParentNode.Checked = IIf(blnCheck = True, True, False)
                End If

                'this marks the first child node
                objSelChildNode = objSelParentNode.FirstNode
                Do Until objSelChildNode Is Nothing
                    If objSelChildNode.Checked = True Or objSelChildNode.Checked = False Then
                        If objSelChildNode.Checked <> IIf(blnCheck = True, True, False) Then
                            iIndexValue = iIndexValue + 1
                        End If
                        objSelChildNode.Checked = IIf(blnCheck = True, True, False)
                    End If

                    ' Third level: only the children of second-level nodes that have children of
                    ' their own are reached here.
                    If objSelChildNode.GetNodeCount(False) > 0 Then
                        'Set the child node as the current node as start checking its nodes
                        'this marks the 2nd level child nodes
                        'for each grand child node under it
                        objGrandChildNode = objSelChildNode.FirstNode
                        Do Until objGrandChildNode Is Nothing
                            'check the child whether it has any checked
                            If objGrandChildNode.Checked = True Or objGrandChildNode.Checked = False Then
                                If objGrandChildNode.Checked <> IIf(blnCheck = True, True, False) Then
                                    'Dont go below three levels
                                    iIndexValue = iIndexValue + 1
                                End If
                                objGrandChildNode.Checked = IIf(blnCheck = True, True, False)
                            End If
                            objGrandChildNode = objGrandChildNode.NextNode
                        Loop
                    Else
                        ' This second-level leaf was already set just above, so repeating the step
                        ' cannot change the count.
                        If objSelChildNode.Checked = True Or objSelChildNode.Checked = False Then
                            If objSelChildNode.Checked <> IIf(blnCheck = True, True, False) Then
                                iIndexValue = iIndexValue + 1
                            End If
                            objSelChildNode.Checked = IIf(blnCheck = True, True, False)
                        End If
                    End If
                    objSelChildNode = objSelChildNode.NextNode
                Loop
            Else    'no child node for the parent node
                If objSelParentNode.Checked = True Or objSelParentNode.Checked = False Then
                    If objSelParentNode.Checked <> IIf(blnCheck = True, True, False) Then
                        iIndexValue = iIndexValue + 1
                    End If
                    objSelParentNode.Checked = IIf(blnCheck = True, True, False)
                End If
            End If
            objSelParentNode = objSelParentNode.NextNode
        Loop

        SetChildNodes = iIndexValue
        Exit Function
ErrHnd:
    End Function

    '============================================================================================
    ' procedure used to set the parent node 
    '============================================================================================
    Friend Sub SetParentNode(ByRef ANode As System.Windows.Forms.TreeNode)
        Dim objAParentNode As System.Windows.Forms.TreeNode

        'If Selected node is the topmost node ,the exit
        If ANode.Parent Is Nothing Then
            Exit Sub
        End If

        If ANode.Checked = True And ANode.Checked = False Then
        Else
            ' Climbs from the immediate parent up to the root. Each ancestor is checked only when
            ' its direct-child count equals what GetChildSelCount returns for it, and unchecked
            ' otherwise. Going nearest-first means a parent updated in one pass is already set
            ' when its own parent is evaluated next. There is no error handler, so exceptions
            ' reach the caller.
            objAParentNode = ANode.Parent
            Do Until objAParentNode Is Nothing
                If objAParentNode.GetNodeCount(False) = GetChildSelCount(objAParentNode) Then
                    objAParentNode.Checked = True
                Else
                    objAParentNode.Checked = False
                End If
                objAParentNode = objAParentNode.Parent
            Loop
        End If
    End Sub
    '============================================================================================
    ' procedure used to set the parent node 
    '============================================================================================
    Friend Sub SetParentNodeCheckBox(ByRef ANode As System.Windows.Forms.TreeNode)
        Dim iCount As Integer

        'If Selected node is the topmost node ,the exit
        If ANode.Parent Is Nothing Then
            Exit Sub
        End If

        ' Unlike SetParentNode, only the immediate parent is recomputed and grandparents keep
        ' their state. Example: a parent with three children, two of them checked, gives 3 ≠ 2 and
        ' is unchecked.
        iCount = ANode.Parent.GetNodeCount(False)
        If iCount = GetChildSelCountForCheckedTree(ANode.Parent) Then
            ANode.Parent.Checked = True
        Else
            ANode.Parent.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Counts only direct children whose Checked is True, not deeper descendants.
    ''' </summary>
    Friend Function GetChildSelCountForCheckedTree(ByRef ANode As System.Windows.Forms.TreeNode) As Short

        Dim objSelChildNode As System.Windows.Forms.TreeNode
        Dim sNum As Short
        objSelChildNode = ANode.FirstNode

        ' The loop body runs before the Nothing test, so ANode must have at least one child.
        ' SetParentNodeCheckBox meets this because it passes a parent of an existing node.
        Do
            If objSelChildNode.Checked = True Then sNum = sNum + 1
            objSelChildNode = objSelChildNode.NextNode
        Loop Until objSelChildNode Is Nothing

        GetChildSelCountForCheckedTree = sNum
    End Function

    ''' <summary>
    ''' Copies settings from the shared form GObj_DataHandler.GFrm onto a late-bound collector
    ''' object; which settings are copied depends on the resource kind.
    ''' </summary>
    Friend Sub SetResourceProperties(ByRef LObj_Collector As Object, ByRef AStr_Resource As String)
        On Error GoTo ErrHnd
        Dim LStr_Resource As String
        LStr_Resource = AStr_Resource

        Select Case LStr_Resource
            Case "Resources"
                ' Properties are assigned in order. If one is missing on the collector, the error
                ' jumps to ErrHnd, leaving the earlier properties set and the later ones not.
                With LObj_Collector
                    .ListOfShares = GObj_DataHandler.GFrm.ListOfShares
                    .ListOption = GObj_DataHandler.GFrm.ListOption
                    .ListWhat = GObj_DataHandler.GFrm.ListWhat
                    .Enumerate = GObj_DataHandler.GFrm.Enumerate
                    .SubFolderLevel = GObj_DataHandler.GFrm.SubFolderLevel
                    .HideIdenticalPermissions = GObj_DataHandler.GFrm.HideIdenticalPermissions
                End With
            Case "Registrys"

                With LObj_Collector
                    .RegDisplayType = GObj_DataHandler.GFrm.DisplayType
                End With

            ' Any other resource kind leaves the collector untouched.
            Case Else

        End Select
        Exit Sub
ErrHnd:
        ' Errors are only logged, not rethrown, so callers cannot tell whether the copy finished.
        WriteToLog(Err.Number, Err.Description, "mGlob", "SetResourceProperties")

    End Sub


    ''' <summary>
    ''' Derives GStr_Domain and GStr_Host from the tree's selected node. A Nothing SelectedNode or a
    ''' missing Parent raises an error that ErrHnd only logs, leaving the globals partly or wholly
    ''' unchanged.
    ''' </summary>
    Friend Sub SetDomain_Host(ByRef ATree As System.Windows.Forms.TreeView, ByRef AStr_Resource As String)
        On Error GoTo ErrHnd
        '=========================================================================================
        'this procedurs sets the domain name and host name based on AStr_Resource
        '=========================================================================================
        If ATree Is Nothing Then
            Exit Sub
        End If

        With ATree

            If AStr_Resource = "Registrys" Then
                ' Default for registry nodes: the node text is the domain and the host is cleared.
                ' Only the greencomputer branch overrides this.
                GObj_DataHandler.GStr_Domain = .SelectedNode.Text
                GObj_DataHandler.GStr_Host = ""
                If .SelectedNode.Name = "" And .SelectedNode.ImageKey = "computers" Then
                    GObj_DataHandler.GStr_Domain = .SelectedNode.Text
                    GObj_DataHandler.GStr_Host = ""
                ElseIf .SelectedNode.ImageKey = "greencomputer" Then
                    ' The host is the text after the first backslash, or the whole text when there
                    ' is none: "DOM\PC1" gives "PC1", and "PC1" gives "PC1".
                    GObj_DataHandler.GStr_Host = IIf(InStr(.SelectedNode.Text, "\") = 0, .SelectedNode.Text, Mid(.SelectedNode.Text, InStr(.SelectedNode.Text, "\") + 1))
                    ' The domain comes from the node Name, skipping its first character and
                    ' stopping before the first backslash. Name "xDOM\PC1" has its backslash at 5,
                    ' so Mid(Name, 2, 3) gives "DOM". With the backslash at position 1, or no
                    ' backslash at all, the length is negative and Mid raises an error after the
                    ' host was already set.
                    GObj_DataHandler.GStr_Domain = Mid(.SelectedNode.Name, 2, InStr(.SelectedNode.Name, "\") - 2)
                End If

            ElseIf AStr_Resource = "Domains" Or AStr_Resource = "EnvironmentInfos" Then
                GObj_DataHandler.GStr_Domain = .SelectedNode.Text
                GObj_DataHandler.GStr_Host = ""

            ElseIf AStr_Resource = "Policies" Then
                ' The parent node's text becomes the domain and the node's own text the host; a
                ' root node has no Parent and the resulting error is only logged.
                GObj_DataHandler.GStr_Domain = .SelectedNode.Parent.Text
                GObj_DataHandler.GStr_Host = .SelectedNode.Text

            ElseIf AStr_Resource = "Users" Then
                ' A top-level node under Users leaves both globals as they were, unlike the other
                ' branches, which overwrite them.
                If .SelectedNode.Parent Is Nothing Then
                Else
                    GObj_DataHandler.GStr_Domain = .SelectedNode.Parent.Text
                    GObj_DataHandler.GStr_Host = .SelectedNode.Text

                End If
            Else
                ' Every other resource kind is host-only: the same after-first-backslash rule
                ' applies and the domain is cleared.
                GObj_DataHandler.GStr_Host = IIf(InStr(.SelectedNode.Text, "\") = 0, .SelectedNode.Text, Mid(.SelectedNode.Text, InStr(.SelectedNode.Text, "\") + 1))
                GObj_DataHandler.GStr_Domain = ""

            End If
        End With
        Exit Sub
ErrHnd:
        WriteToLog(Err.Number, Err.Description, "mGlob", "SetDomain_Host")

    End Sub

    ''' <summary>
    ''' Counts matches by restarting InStr one character after each match start, so overlapping
    ''' matches count: Occurs("aaa", "aa") finds positions 1 and 2 and returns 2.
    ''' </summary>
    Friend Function Occurs(ByVal AStr_Source As String, ByVal AStr_Search As String) As Short
        Dim j As Short
        Dim k As Short

        j = 0
        k = 0
        Do
            j = InStr(j + 1, AStr_Source, AStr_Search)
            ' k is also incremented for the final failing search, hence the k - 1 below; an empty
            ' source returns 0.
            k = k + 1

        Loop Until j = 0

        Occurs = k - 1
    End Function
    '========================================================================================================
    '   USAGE           : returns boolean
    '   DESCRIPTION     : Tests whether the file name is valid.
    '   RETURNS         : TRUE - if valid 
    '                   : FALSE - otherwise
    '========================================================================================================
    Friend Function IsValidFileName(ByRef strFileName As String) As Boolean


        ' Each check below exits early with this False. Chr(34) is the double quote, and any
        ' character not listed passes.
        IsValidFileName = False

        If Len(strFileName) = 0 Then Exit Function
        If InStr(strFileName, "\") <> 0 Then Exit Function
        If InStr(strFileName, "/") <> 0 Then Exit Function
        If InStr(strFileName, ":") <> 0 Then Exit Function
        If InStr(strFileName, "*") <> 0 Then Exit Function
        If InStr(strFileName, "?") <> 0 Then Exit Function
        If InStr(strFileName, Chr(34)) <> 0 Then Exit Function
        If InStr(strFileName, "<") <> 0 Then Exit Function
        If InStr(strFileName, ">") <> 0 Then Exit Function
        If InStr(strFileName, "|") <> 0 Then Exit Function

        IsValidFileName = True

    End Function

    '============================================================================================================
    '   USAGE           : boolean
    '   DESCRIPTION     : To check whether entered server name is valid or not
    '                     by checking the occurance of '\'  and '/' in sever name.
    '   RETURNS         : TRUE
    '                   : FALSE   
    '=============================================================================================================
    Friend Function IsValidServerName(ByVal AStr_ServerName As String) As Boolean
        Dim iOccurs_ForWard As Short
        Dim iOccurs_BackWard As Short
        Dim iCharIndex As Short

        IsValidServerName = False
        ' AStr_ServerName is ByVal, so the trim does not reach the caller.
        AStr_ServerName = Trim(AStr_ServerName)
        If Len(AStr_ServerName) = 0 Then
            Exit Function
        End If
        ' Despite its name, iOccurs_ForWard counts backslashes and iOccurs_BackWard counts forward
        ' slashes. Up to two backslashes are allowed, as in "\\SRV", but no forward slash at all.
        iOccurs_ForWard = Occurs(AStr_ServerName, "\")
        iOccurs_BackWard = Occurs(AStr_ServerName, "/")
        If iOccurs_ForWard > 2 Or iOccurs_BackWard > 0 Then
            Exit Function
        End If
        ' Only the first backslash is tested: "SRV\" has it at 4, which equals Len, so it fails,
        ' while "\\SRV" has it at 1 and passes. With no backslash, InStr gives 0, which never
        ' equals a non-zero length.
        iCharIndex = InStr(AStr_ServerName, "\")
        If iCharIndex = Len(AStr_ServerName) Then
            Exit Function
        End If
        IsValidServerName = True
    End Function

    '=============================================================================================================
    '   USAGE           : boolean
    '   DESCRIPTION     : IgnoreKeyboardInputForNodeSelection()
    '  ARGUMENTS       : IN       SHORT(KeyCode) : KeyCode value obtained from KeyDown event
    '   RETURNS         :        Boolean       : False for Enter and Space, True otherwise
    '=============================================================================================================
    Friend Function IgnoreKeyboardInputForNodeSelection(ByRef KeyCode As Short) As Boolean
        Select Case KeyCode

            Case System.Windows.Forms.Keys.Enter, System.Windows.Forms.Keys.Space
                IgnoreKeyboardInputForNodeSelection = False
            Case Else
                IgnoreKeyboardInputForNodeSelection = True
        End Select
    End Function

    '******************************************************************************************
    ' Procedure     : RemoveReportFromTree
    ' Purpose       : Remove the particular Report from the TreeView
    ' Parameters    : TreeView    (Reference)
    '               : strReportName  (Reference)
    ' Return        : None
    '******************************************************************************************
    Friend Sub RemoveReportFromTree(ByRef TreeView As Object, ByRef strReportName As String)
        Dim iCount As Short
        Dim strNode As String

        ' TreeView is late-bound and only its top-level Nodes are searched, so reports nested
        ' under other nodes are not removed.
        With TreeView
            ' find the report in the list
            iCount = 0
            ' Count is re-read on each pass, so the bound shrinks as entries are removed.
            Do While iCount <= .Nodes.Count - 1
                strNode = .Nodes(iCount).Text
                If strNode = strReportName Then
                    ' file found remove it from the list
                    .Nodes.Remove(iCount)
                    ' Restarting at 0 after a removal avoids skipping entries when indexes shift.
                    ' It also removes every duplicate with that text, at the cost of rescanning
                    ' from the top.
                    iCount = 0
                Else
                    iCount = iCount + 1
                End If
            Loop
        End With
    End Sub
    '******************************************************************************************
    ' Procedure     : RemoveReportFromGrid
    ' Purpose       : Remove the particular Report from the grid.
    ' Parameters    : Grd             (Reference)
    '               : strReportName   (Reference)
    ' Return        : None
    '******************************************************************************************
    Friend Sub RemoveReportFromGrid(ByRef Grd As Object, ByRef strReportName As String)
        Dim iCount As Short

        With Grd
            ' find the report in the list
            iCount = 1
            Do While iCount < .Rows
                If .TextMatrix(iCount, 0) = strReportName Then
                    ' file found remove it from the list
                    .RemoveItem(iCount)
                    ' As in RemoveReportFromTree, scanning restarts after each removal so every
                    ' matching row goes, and Rows is re-read on every test.
                    iCount = 1
                Else
                    iCount = iCount + 1
                End If
            Loop
        End With
    End Sub

    ' ***************************************************************************
    ' Procedure      :  SetSelected()               (strIn)
    ' Purpose        :  This sub sets the property 'Selected' of ListBox intems
    '                :  to True/False depends on what passed in blnSelect
    ' ***************************************************************************
    Friend Sub SetSelected(ByRef ListBox As Object, ByRef blnSelect As Boolean)
        ' Errors jump to an empty handler and are dropped; items already processed keep their new
        ' state.
        On Error GoTo ErrHnd
        Dim iIndex As Short
        ' Despite its name, this sets each item's check state through SetItemChecked rather than
        ' its selection. The upper bound is evaluated once, when the For starts.
        For iIndex = 0 To ListBox.Items.Count - 1
            ListBox.SetItemChecked(iIndex, blnSelect)
        Next
        Exit Sub
ErrHnd:
    End Sub
    ' ***************************************************************************
    ' Procedure      : IsItemPresentInList()
    ' Purpose        : Checks whether the string passed in strItem is present in
    '                  Listbox SourceControl
    '                  Optional parameter varIndex, if passed will return the
    '                  index of item which has to be set
    ' Parameters     : (strIn)    - SourceControl (ListBox)
    '                              - strItem
    ' Returns        : boolean
    ' ***************************************************************************
    Friend Function IsItemPresentInList(ByRef SourceControl As Object, ByVal strItem As String, Optional ByRef varIndex As Object = Nothing) As Boolean
        Dim iIndex As Short

        ' The default True is only kept if a match exits early; falling off the loop, including
        ' for an empty list, yields False.
        IsItemPresentInList = True
        For iIndex = 0 To SourceControl.Items.Count - 1
            'comparing item with strItem
            If UCase(SourceControl.Items(iIndex).ToString) = UCase(strItem) Then
                ' varIndex receives the index of the match; on no match varIndex is never
                ' touched.
                varIndex = iIndex
                Exit Function
            End If
        Next
        IsItemPresentInList = False
    End Function

    Friend Function GetDefaultSchedule(ByRef ATaskInfo As ScheduledTaskSettings) As Boolean


        ' Resume Next lets each default below be attempted even if an earlier one fails; errors in
        ' these assignments are not reported.
        On Error Resume Next


        GetDefaultSchedule = False
        ' A Nothing task returns False with nothing filled in.
        If ATaskInfo Is Nothing Then Exit Function
        Dim iIndex As Short
        Dim iCount As Short
        Dim aMonthNames As Object

        With ATaskInfo
            .m_strRunAs = Environ("USERDOMAIN") & "\" & Environ("USERNAME")
            ' The start time is five minutes (300 seconds) from now; the start date is today in
            ' general date format.
            .m_strStartTime = DateAdd(Microsoft.VisualBasic.DateInterval.Second, 5 * 60, Now)
            .m_strStartDate = FormatDateTime(Today, DateFormat.GeneralDate)
            .m_blnEndDate = False
            .m_blnRepeat = False
            .m_varMonthsSel = ""
            .m_lScheduleType = SCHEDULE_TYPE.ONCE

            'get the month names
            aMonthNames = GetMonthNames()
            If Not IsNothing(aMonthNames) Then
                ' UBound gives the last index, so " | " goes between names but not after the last:
                ' {"Jan","Feb"} becomes "JAN | FEB". If GetMonthNames returns Nothing, the months
                ' stay empty.
                iCount = UBound(aMonthNames)
                For iIndex = 0 To iCount
                    .m_varMonthsSel = .m_varMonthsSel & UCase(aMonthNames(iIndex))
                    If iIndex < iCount Then
                        .m_varMonthsSel = .m_varMonthsSel & " | "
                    End If
                Next
            End If

            'password
            .m_strPassword = "."
        End With

        Dim objNSADoc As Object

        ' Clearing Err first means the test below sees only a failure of CreateObject, not
        ' leftovers from the defaults above.
        Err.Clear()
        ' Creating the scheduler COM object by ProgID checks that the component can be created.
        ' The defaults on ATaskInfo stay filled in even when this fails and False is returned.
        objNSADoc = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        If Err.Number <> 0 Then
            MsgBox("Unable to create schedule component.", MsgBoxStyle.Critical, "NTFS Security Auditor")
            WriteToLog(Err.Number, Err.Description, "ModGlob", "GetDefaultSchedule")
            Err.Clear()
            GetDefaultSchedule = False
            Exit Function
        End If

        objNSADoc.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
        ' This Clear discards any error from the ScheduleHandle assignment, so reaching this point
        ' always ends in True.
        Err.Clear()

        ' The object is released at once; only whether it could be created affects the result.
        objNSADoc = Nothing
        GetDefaultSchedule = True
    End Function

End Module
End Namespace
