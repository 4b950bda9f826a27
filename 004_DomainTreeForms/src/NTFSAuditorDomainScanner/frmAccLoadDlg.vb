Option Strict Off
Option Explicit On
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.ADConnectionManager
Imports Pelvera.Office.Application.UI
Namespace NTFSAuditorDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The constructor only builds the controls. The tree is filled later, by LoadAccountTree when
    ''' the form's Load event fires, so it has no nodes before the form is first shown.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The ImageList img16by16 was created with _components as its container, so disposing
            ' the container also releases that list. When disposing is False, managed components
            ' are left alone and only the base class runs.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' This sits in Finally so the base form is still disposed if disposing the component
            ' container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccLoadDlg))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.tvwUserListServers = New System.Windows.Forms.TreeView
        Me.pnldescription = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtSearch = New System.Windows.Forms.TextBox
        Me.cmdFind = New System.Windows.Forms.Button
        Me.cmdClear = New System.Windows.Forms.Button
        Me.tsAdd = New System.Windows.Forms.Button
        Me.img16by16 = New System.Windows.Forms.ImageList(Me._components)
        Me.pnldescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdOK.Location = New System.Drawing.Point(341, 321)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(412, 321)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(65, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Cancel"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 41)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(0, 13)
        Me.Label5.TabIndex = 110
        '
        'tvwUserListServers
        '
        Me.tvwUserListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwUserListServers.HideSelection = False
        Me.tvwUserListServers.Indent = 24
        Me.tvwUserListServers.ItemHeight = 20
        Me.tvwUserListServers.Location = New System.Drawing.Point(7, 77)
        Me.tvwUserListServers.Name = "tvwUserListServers"
        Me.tvwUserListServers.Size = New System.Drawing.Size(470, 226)
        Me.tvwUserListServers.TabIndex = 107
        '
        'pnldescription
        '
        Me.pnldescription.BackColor = System.Drawing.SystemColors.Window
        Me.pnldescription.Controls.Add(Me.Label2)
        Me.pnldescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnldescription.Location = New System.Drawing.Point(0, 0)
        Me.pnldescription.Name = "pnldescription"
        Me.pnldescription.Size = New System.Drawing.Size(481, 38)
        Me.pnldescription.TabIndex = 111
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(461, 21)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "View and Select Accounts (Users/Groups) available from computers displayed below." & _
            "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(0, 41)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(555, 3)
        Me.GroupBox2.TabIndex = 113
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "GroupBox2"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(0, 308)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(555, 3)
        Me.GroupBox1.TabIndex = 114
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 324)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 115
        Me.Label1.Text = "Find:"
        '
        'txtSearch
        '
        Me.txtSearch.Location = New System.Drawing.Point(51, 321)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(154, 20)
        Me.txtSearch.TabIndex = 116
        '
        'cmdFind
        '
        Me.cmdFind.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.cmdFind.Location = New System.Drawing.Point(211, 315)
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.Size = New System.Drawing.Size(32, 29)
        Me.cmdFind.TabIndex = 117
        Me.cmdFind.UseVisualStyleBackColor = True
        '
        'cmdClear
        '
        Me.cmdClear.Location = New System.Drawing.Point(248, 321)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(44, 23)
        Me.cmdClear.TabIndex = 118
        Me.cmdClear.Text = "Cl&ear"
        Me.cmdClear.UseVisualStyleBackColor = True
        '
        'tsAdd
        '
        Me.tsAdd.Image = CType(resources.GetObject("tsAdd.Image"), System.Drawing.Image)
        Me.tsAdd.Location = New System.Drawing.Point(377, 51)
        Me.tsAdd.Name = "tsAdd"
        Me.tsAdd.Size = New System.Drawing.Size(100, 23)
        Me.tsAdd.TabIndex = 121
        Me.tsAdd.Text = "Add &Domains"
        Me.tsAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.tsAdd.UseVisualStyleBackColor = True
        '
        'img16by16
        '
        Me.img16by16.ImageStream = CType(resources.GetObject("img16by16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img16by16.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.img16by16.Images.SetKeyName(0, "computers")
        Me.img16by16.Images.SetKeyName(1, "report")
        Me.img16by16.Images.SetKeyName(2, "new")
        Me.img16by16.Images.SetKeyName(3, "refresh1")
        Me.img16by16.Images.SetKeyName(4, "export_old")
        Me.img16by16.Images.SetKeyName(5, "ipsecurity")
        Me.img16by16.Images.SetKeyName(6, "password")
        Me.img16by16.Images.SetKeyName(7, "lockout")
        Me.img16by16.Images.SetKeyName(8, "saasanam")
        Me.img16by16.Images.SetKeyName(9, "key")
        Me.img16by16.Images.SetKeyName(10, "printer")
        Me.img16by16.Images.SetKeyName(11, "print")
        Me.img16by16.Images.SetKeyName(12, "props")
        Me.img16by16.Images.SetKeyName(13, "net1")
        Me.img16by16.Images.SetKeyName(14, "preview_old")
        Me.img16by16.Images.SetKeyName(15, "event")
        Me.img16by16.Images.SetKeyName(16, "net")
        Me.img16by16.Images.SetKeyName(17, "computer")
        Me.img16by16.Images.SetKeyName(18, "user")
        Me.img16by16.Images.SetKeyName(19, "share")
        Me.img16by16.Images.SetKeyName(20, "share1")
        Me.img16by16.Images.SetKeyName(21, "users12")
        Me.img16by16.Images.SetKeyName(22, "close_all")
        Me.img16by16.Images.SetKeyName(23, "minimize_all")
        Me.img16by16.Images.SetKeyName(24, "service")
        Me.img16by16.Images.SetKeyName(25, "restore_all")
        Me.img16by16.Images.SetKeyName(26, "print_setup")
        Me.img16by16.Images.SetKeyName(27, "props1")
        Me.img16by16.Images.SetKeyName(28, "torch")
        Me.img16by16.Images.SetKeyName(29, "computererror")
        Me.img16by16.Images.SetKeyName(30, "stand")
        Me.img16by16.Images.SetKeyName(31, "domainerror")
        Me.img16by16.Images.SetKeyName(32, "custom")
        Me.img16by16.Images.SetKeyName(33, "filter_old")
        Me.img16by16.Images.SetKeyName(34, "filterold1")
        Me.img16by16.Images.SetKeyName(35, "customize")
        Me.img16by16.Images.SetKeyName(36, "exportplus")
        Me.img16by16.Images.SetKeyName(37, "printplus")
        Me.img16by16.Images.SetKeyName(38, "favorites")
        Me.img16by16.Images.SetKeyName(39, "warn")
        Me.img16by16.Images.SetKeyName(40, "clock")
        Me.img16by16.Images.SetKeyName(41, "unchecked1")
        Me.img16by16.Images.SetKeyName(42, "checked1")
        Me.img16by16.Images.SetKeyName(43, "greencomputersel")
        Me.img16by16.Images.SetKeyName(44, "greencomputer")
        Me.img16by16.Images.SetKeyName(45, "dots")
        Me.img16by16.Images.SetKeyName(46, "dotsexp")
        Me.img16by16.Images.SetKeyName(47, "branch_old")
        Me.img16by16.Images.SetKeyName(48, "value")
        Me.img16by16.Images.SetKeyName(49, "error")
        Me.img16by16.Images.SetKeyName(50, "cancelled")
        Me.img16by16.Images.SetKeyName(51, "export1")
        Me.img16by16.Images.SetKeyName(52, "preview1")
        Me.img16by16.Images.SetKeyName(53, "branch")
        Me.img16by16.Images.SetKeyName(54, "systeminfo")
        Me.img16by16.Images.SetKeyName(55, "preview3")
        Me.img16by16.Images.SetKeyName(56, "filter2")
        Me.img16by16.Images.SetKeyName(57, "email")
        Me.img16by16.Images.SetKeyName(58, "find")
        Me.img16by16.Images.SetKeyName(59, "filter1")
        Me.img16by16.Images.SetKeyName(60, "refresh")
        Me.img16by16.Images.SetKeyName(61, "filter")
        Me.img16by16.Images.SetKeyName(62, "export")
        Me.img16by16.Images.SetKeyName(63, "preview")
        Me.img16by16.Images.SetKeyName(64, "Forest")
        Me.img16by16.Images.SetKeyName(65, "checkednew")
        Me.img16by16.Images.SetKeyName(66, "uncheckednew")
        Me.img16by16.Images.SetKeyName(67, "line")
        Me.img16by16.Images.SetKeyName(68, "users")
        '
        'frmAccLoadDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(481, 347)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.tsAdd)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.cmdFind)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.pnldescription)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.tvwUserListServers)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccLoadDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Accounts"
        Me.pnldescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    ''' <summary>
    ''' Unlike most controls here, the tree is Public. Code outside this assembly can therefore read
    ''' its nodes and check states directly, for example after ShowDialog returns.
    ''' </summary>
    Public WithEvents tvwUserListServers As System.Windows.Forms.TreeView
    Friend WithEvents pnldescription As System.Windows.Forms.Panel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents cmdFind As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents tsAdd As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    ''' <summary>
    ''' The list is Public. Its images are addressed by the key names assigned to indexes 0 through
    ''' 68 in InitializeComponent.
    ''' </summary>
    Public WithEvents img16by16 As System.Windows.Forms.ImageList

#Region "Constants"

    Public Const MODULE_NAME As String = "frmAccLoadDlg"
    Public Const ENUMERATION As String = "Enumeration.ark"
    ''' <summary>
    ''' The field starts as an empty string, not Nothing, and only the SelectedOption property
    ''' changes it. Nothing in this form reads it back.
    ''' </summary>
    Private _selectedOption As String = String.Empty

#End Region

#Region "Private Variables"

    Private _ignoreNodeClick As Boolean
    Private _checkedCount As Short
    Private _nodeCollapsed As Boolean
    Private _nodeExpanded As Boolean

#End Region

#Region "Public Constants"

    Public Const SERVER_PROFILE As String = "Load Accounts from Server"
    Public Const SCAN_PROFILE_SERVERS As String = "Load Accounts from a Scan Profile (Computers)"
    Public Const SCAN_PROFILE_USERS As String = "Load Accounts from a Scan Profile (Users/Groups)"
    Public Const SHARE_TAG As String = "#SHARE#"
    Public Const USER_TAG As String = "#USER_NAME#"

    ''' <summary>
    ''' DC_KEY and WK_KEY are short key strings. DC_TEXT and WK_TEXT are their matching display
    ''' texts, declared in pairs.
    ''' </summary>
    Public Const DC_KEY As String = "DC"
    Public Const WK_KEY As String = "WKC"

    Public Const DC_TEXT As String = "Domain Controllers"
    Public Const WK_TEXT As String = "Servers/Workstations"

    Public Const SCANPROFILE_ROOT As String = "SCANROOT"
    Public Const SCANPROFILE_USER_ROOT As String = "SCANUSERROOT"
    Public Const ROOT_SCAN As String = "rootscan"

    Public Const EMPTY_PROFILE As String = "<No Profile found.>"

#End Region

#Region "Public Variables"

    ''' <summary>
    ''' In Visual Basic, field initializers run before the rest of the constructor body. So the
    ''' status updater exists before InitializeComponent is called, and it is created with the
    ''' argument True.
    ''' </summary>
    Dim WithEvents objStatusUpdater As New ProcessStatusUpdater(True)
    Private _cancelRequested As Boolean = False
    Private _isScanProfile As Boolean = False
    ''' <summary>
    ''' This starts as a new empty node, so it is not Nothing unless a caller assigns Nothing.
    ''' </summary>
    Private _referenceNode As New TreeNode()
    ''' <summary>
    ''' Like _selectedOption, this starts empty, so ServerName returns an empty string rather than
    ''' Nothing until a caller sets it.
    ''' </summary>
    Private _serverName As String = String.Empty

#End Region

#Region "Private Events"

    ''' <summary>
    ''' OK has no DialogResult set in the designer, so the form stays open unless this handler
    ''' closes it. It closes with OK only when HasCheckedServerNode is true; otherwise the message
    ''' shows and the dialog stays open.
    ''' </summary>
    Private Sub OnOkClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' A modal dialog ends once DialogResult is assigned. The explicit Close also ends the form
        ' when it is shown modelessly, where assigning DialogResult alone would not close it.
        If HasCheckedServerNode() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else

            MessageBox.Show("Select at least one user/group account.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' The designer already gives cmdCancel a DialogResult of Cancel, so a modal dialog would close
    ''' with Cancel even without this handler. The handler makes the result and the close explicit.
    ''' </summary>
    Private Sub OnCancelClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Any exception here is only logged, so the dialog still opens, possibly with a partly filled
    ''' or empty tree.
    ''' </summary>
    Private Sub LoadAccountTree(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The order matters. Tree filling runs after the button's visibility is set and before the
        ' OK check, so cmdOK.Enabled reflects the nodes that were just added.
        Try
            ' Adding domains is offered only in SINGLE_DOMAIN mode.
            If EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                tsAdd.Visible = True
            Else
                tsAdd.Visible = False
            End If
            ' Clearing first keeps a repeated Load from adding the roots twice.
            tvwUserListServers.Nodes.Clear()
            ' Scan profile computers are added before the domains, so they come first among the
            ' root nodes.
            FillTreeWithScanProfileComputersWithDomains(tvwUserListServers, False, False, "computers", True, True)

            ' The domains are added to the same tree, with the same two False flags and the same
            ' "computers" key as the scan profile call. The difference is that the last argument
            ' is False here instead of True.
            FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)
            ' OK starts disabled when no node is checked at load time.
            cmdOK.Enabled = HasCheckedServerNode()
        Catch ex As Exception
            ' Inside a Catch block, Visual Basic fills Err from the caught exception, so
            ' Err.Number and Err.Description describe ex.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmAccLoadDlg_Load")
        End Try
    End Sub

    ''' <summary>
    ''' The two flags are kept opposite, so only the most recent collapse or expand reads as true.
    ''' </summary>
    Private Sub OnTreeAfterCollapse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterCollapse
        _nodeCollapsed = True
        _nodeExpanded = False
    End Sub

#End Region

#Region "ProgressBar Events & Functions"

    ''' <summary>
    ''' The property only stores the flag. LoadAccountTree does not read it, so changing it has no
    ''' effect on the tree this form builds.
    ''' </summary>
    Public Property ISScanProfile() As Boolean
        Get
            Return _isScanProfile
        End Get
        Set(ByVal Value As Boolean)
            _isScanProfile = Value
        End Set
    End Property

    ''' <summary>
    ''' TreeNode is a reference type. The getter therefore returns the stored node itself, and
    ''' changes made through the returned node also appear in _referenceNode.
    ''' </summary>
    Public Property ReferenceTreeNode() As TreeNode
        Get
            Return _referenceNode
        End Get
        Set(ByVal Value As TreeNode)
            _referenceNode = Value
        End Set
    End Property

    Public Property ServerName() As String
        Get
            Return _serverName
        End Get
        Set(ByVal Value As String)
            _serverName = Value
        End Set
    End Property

    Public Property SelectedOption() As String
        Get
            Return _selectedOption
        End Get
        Set(ByVal Value As String)
            _selectedOption = Value
        End Set
    End Property

#End Region

End Class
End Namespace
