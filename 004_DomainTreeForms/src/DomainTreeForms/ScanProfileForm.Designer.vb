Namespace DomainTreeForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ScanProfileForm
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents _cmdVerifyImportedList_0 As System.Windows.Forms.Button
	Public WithEvents _cmdImportEntries_0 As System.Windows.Forms.Button
	Public WithEvents _cmdBrowseFile_0 As System.Windows.Forms.Button
	Public WithEvents txtComputerListFileName As System.Windows.Forms.TextBox
	Public WithEvents lblComputerListSample As System.Windows.Forms.Label
	Public WithEvents lblComputerNote As System.Windows.Forms.Label
	Public WithEvents lblTextFileName As System.Windows.Forms.Label
	Public WithEvents _fraProfileCriteria_2 As System.Windows.Forms.GroupBox
    Public WithEvents chkSelectDomains As System.Windows.Forms.CheckBox
	Public WithEvents lstDomainList As System.Windows.Forms.CheckedListBox
	Public WithEvents lstOSVersions As System.Windows.Forms.CheckedListBox
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents _fraProfileCriteria_1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdRemove As System.Windows.Forms.Button
	Public WithEvents lstComputers As System.Windows.Forms.ListBox
	Public WithEvents txtComputer As System.Windows.Forms.TextBox
	Public WithEvents cmdAddFrom As System.Windows.Forms.Button
    Public WithEvents cmdAdd As System.Windows.Forms.Button
	Public WithEvents lblComputerName As System.Windows.Forms.Label
	Public WithEvents _fraProfileCriteria_0 As System.Windows.Forms.GroupBox
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public dlgOpenOpen As System.Windows.Forms.OpenFileDialog
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents fraSeperater As System.Windows.Forms.GroupBox
	Public WithEvents _optProfileType_3 As System.Windows.Forms.RadioButton
	Public WithEvents _optProfileType_2 As System.Windows.Forms.RadioButton
	Public WithEvents _optProfileType_1 As System.Windows.Forms.RadioButton
	Public WithEvents _optProfileType_0 As System.Windows.Forms.RadioButton
	Public WithEvents fraProfileType As System.Windows.Forms.Panel
    Public WithEvents txtProfileName As System.Windows.Forms.TextBox
	Public WithEvents _cmdVerifyImportedList_1 As System.Windows.Forms.Button
    Public WithEvents _cmdImportEntries_1 As System.Windows.Forms.Button
	Public WithEvents txtIPAddressListFileName As System.Windows.Forms.TextBox
	Public WithEvents _cmdBrowseFile_1 As System.Windows.Forms.Button
	Public WithEvents lblIPAddrListSample As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents lblIPAddrNote As System.Windows.Forms.Label
	Public WithEvents _fraProfileCriteria_3 As System.Windows.Forms.GroupBox
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Public WithEvents lblProfileType As System.Windows.Forms.Label
    Public WithEvents lblProfileName As System.Windows.Forms.Label
    Public WithEvents cmdBrowseFile As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
    Public WithEvents cmdImportEntries As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
    Public WithEvents cmdVerifyImportedList As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
    Public WithEvents fraProfileCriteria As Microsoft.VisualBasic.Compatibility.VB6.GroupBoxArray
    Public WithEvents optProfileType As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me._fraProfileCriteria_2 = New System.Windows.Forms.GroupBox()
        Me._cmdVerifyImportedList_0 = New System.Windows.Forms.Button()
        Me._cmdImportEntries_0 = New System.Windows.Forms.Button()
        Me._cmdBrowseFile_0 = New System.Windows.Forms.Button()
        Me.txtComputerListFileName = New System.Windows.Forms.TextBox()
        Me.lblComputerListSample = New System.Windows.Forms.Label()
        Me.lblComputerNote = New System.Windows.Forms.Label()
        Me.lblTextFileName = New System.Windows.Forms.Label()
        Me._fraProfileCriteria_1 = New System.Windows.Forms.GroupBox()
        Me.chkSelectDomains = New System.Windows.Forms.CheckBox()
        Me.lstDomainList = New System.Windows.Forms.CheckedListBox()
        Me.lstOSVersions = New System.Windows.Forms.CheckedListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._fraProfileCriteria_0 = New System.Windows.Forms.GroupBox()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.lstComputers = New System.Windows.Forms.ListBox()
        Me.txtComputer = New System.Windows.Forms.TextBox()
        Me.cmdAddFrom = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.lblComputerName = New System.Windows.Forms.Label()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.dlgOpenOpen = New System.Windows.Forms.OpenFileDialog()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.fraSeperater = New System.Windows.Forms.GroupBox()
        Me.fraProfileType = New System.Windows.Forms.Panel()
        Me._optProfileType_3 = New System.Windows.Forms.RadioButton()
        Me._optProfileType_2 = New System.Windows.Forms.RadioButton()
        Me._optProfileType_1 = New System.Windows.Forms.RadioButton()
        Me._optProfileType_0 = New System.Windows.Forms.RadioButton()
        Me.txtProfileName = New System.Windows.Forms.TextBox()
        Me._fraProfileCriteria_3 = New System.Windows.Forms.GroupBox()
        Me._cmdVerifyImportedList_1 = New System.Windows.Forms.Button()
        Me._cmdImportEntries_1 = New System.Windows.Forms.Button()
        Me.txtIPAddressListFileName = New System.Windows.Forms.TextBox()
        Me._cmdBrowseFile_1 = New System.Windows.Forms.Button()
        Me.lblIPAddrListSample = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblIPAddrNote = New System.Windows.Forms.Label()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.lblProfileType = New System.Windows.Forms.Label()
        Me.lblProfileName = New System.Windows.Forms.Label()
        Me.cmdBrowseFile = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.cmdImportEntries = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.cmdVerifyImportedList = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.fraProfileCriteria = New Microsoft.VisualBasic.Compatibility.VB6.GroupBoxArray(Me.components)
        Me.optProfileType = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me._fraProfileCriteria_2.SuspendLayout()
        Me._fraProfileCriteria_1.SuspendLayout()
        Me._fraProfileCriteria_0.SuspendLayout()
        Me.fraProfileType.SuspendLayout()
        Me._fraProfileCriteria_3.SuspendLayout()
        CType(Me.cmdBrowseFile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdImportEntries, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdVerifyImportedList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fraProfileCriteria, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.optProfileType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_fraProfileCriteria_2
        '
        Me._fraProfileCriteria_2.BackColor = System.Drawing.SystemColors.Control
        Me._fraProfileCriteria_2.Controls.Add(Me._cmdVerifyImportedList_0)
        Me._fraProfileCriteria_2.Controls.Add(Me._cmdImportEntries_0)
        Me._fraProfileCriteria_2.Controls.Add(Me._cmdBrowseFile_0)
        Me._fraProfileCriteria_2.Controls.Add(Me.txtComputerListFileName)
        Me._fraProfileCriteria_2.Controls.Add(Me.lblComputerListSample)
        Me._fraProfileCriteria_2.Controls.Add(Me.lblComputerNote)
        Me._fraProfileCriteria_2.Controls.Add(Me.lblTextFileName)
        Me._fraProfileCriteria_2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._fraProfileCriteria_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraProfileCriteria.SetIndex(Me._fraProfileCriteria_2, CType(2, Short))
        Me._fraProfileCriteria_2.Location = New System.Drawing.Point(6, 164)
        Me._fraProfileCriteria_2.Name = "_fraProfileCriteria_2"
        Me._fraProfileCriteria_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._fraProfileCriteria_2.Size = New System.Drawing.Size(403, 155)
        Me._fraProfileCriteria_2.TabIndex = 2
        Me._fraProfileCriteria_2.TabStop = False
        '
        '_cmdVerifyImportedList_0
        '
        Me._cmdVerifyImportedList_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdVerifyImportedList_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdVerifyImportedList_0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdVerifyImportedList_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdVerifyImportedList.SetIndex(Me._cmdVerifyImportedList_0, CType(0, Short))
        Me._cmdVerifyImportedList_0.Location = New System.Drawing.Point(142, 94)
        Me._cmdVerifyImportedList_0.Name = "_cmdVerifyImportedList_0"
        Me._cmdVerifyImportedList_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdVerifyImportedList_0.Size = New System.Drawing.Size(112, 23)
        Me._cmdVerifyImportedList_0.TabIndex = 41
        Me._cmdVerifyImportedList_0.Text = "&Verify Imported List..."
        Me._cmdVerifyImportedList_0.UseVisualStyleBackColor = False
        '
        '_cmdImportEntries_0
        '
        Me._cmdImportEntries_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdImportEntries_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdImportEntries_0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdImportEntries_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportEntries.SetIndex(Me._cmdImportEntries_0, CType(0, Short))
        Me._cmdImportEntries_0.Location = New System.Drawing.Point(60, 94)
        Me._cmdImportEntries_0.Name = "_cmdImportEntries_0"
        Me._cmdImportEntries_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdImportEntries_0.Size = New System.Drawing.Size(69, 23)
        Me._cmdImportEntries_0.TabIndex = 40
        Me._cmdImportEntries_0.Text = "Impor&t"
        Me._cmdImportEntries_0.UseVisualStyleBackColor = False
        '
        '_cmdBrowseFile_0
        '
        Me._cmdBrowseFile_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdBrowseFile_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdBrowseFile_0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdBrowseFile_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBrowseFile.SetIndex(Me._cmdBrowseFile_0, CType(0, Short))
        Me._cmdBrowseFile_0.Location = New System.Drawing.Point(371, 16)
        Me._cmdBrowseFile_0.Name = "_cmdBrowseFile_0"
        Me._cmdBrowseFile_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdBrowseFile_0.Size = New System.Drawing.Size(23, 21)
        Me._cmdBrowseFile_0.TabIndex = 9
        Me._cmdBrowseFile_0.Text = "..."
        Me._cmdBrowseFile_0.UseVisualStyleBackColor = False
        '
        'txtComputerListFileName
        '
        Me.txtComputerListFileName.AcceptsReturn = True
        Me.txtComputerListFileName.BackColor = System.Drawing.SystemColors.Window
        Me.txtComputerListFileName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtComputerListFileName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComputerListFileName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtComputerListFileName.Location = New System.Drawing.Point(60, 16)
        Me.txtComputerListFileName.MaxLength = 256
        Me.txtComputerListFileName.Name = "txtComputerListFileName"
        Me.txtComputerListFileName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtComputerListFileName.Size = New System.Drawing.Size(307, 21)
        Me.txtComputerListFileName.TabIndex = 1
        Me.txtComputerListFileName.TabStop = False
        '
        'lblComputerListSample
        '
        Me.lblComputerListSample.AutoSize = True
        Me.lblComputerListSample.BackColor = System.Drawing.SystemColors.Control
        Me.lblComputerListSample.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblComputerListSample.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComputerListSample.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblComputerListSample.Location = New System.Drawing.Point(178, 59)
        Me.lblComputerListSample.Name = "lblComputerListSample"
        Me.lblComputerListSample.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblComputerListSample.Size = New System.Drawing.Size(142, 14)
        Me.lblComputerListSample.TabIndex = 39
        Me.lblComputerListSample.Text = "Click here to view a sample."
        '
        'lblComputerNote
        '
        Me.lblComputerNote.BackColor = System.Drawing.SystemColors.Control
        Me.lblComputerNote.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblComputerNote.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComputerNote.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblComputerNote.Location = New System.Drawing.Point(6, 46)
        Me.lblComputerNote.Name = "lblComputerNote"
        Me.lblComputerNote.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblComputerNote.Size = New System.Drawing.Size(381, 31)
        Me.lblComputerNote.TabIndex = 35
        Me.lblComputerNote.Text = "Note: The file should contain computer names in the format 'Domain\Computer' with" & _
            " each entry in a separate line."
        '
        'lblTextFileName
        '
        Me.lblTextFileName.BackColor = System.Drawing.SystemColors.Control
        Me.lblTextFileName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTextFileName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTextFileName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTextFileName.Location = New System.Drawing.Point(6, 18)
        Me.lblTextFileName.Name = "lblTextFileName"
        Me.lblTextFileName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTextFileName.Size = New System.Drawing.Size(49, 21)
        Me.lblTextFileName.TabIndex = 8
        Me.lblTextFileName.Text = "File &name:"
        '
        '_fraProfileCriteria_1
        '
        Me._fraProfileCriteria_1.BackColor = System.Drawing.SystemColors.Control
        Me._fraProfileCriteria_1.Controls.Add(Me.chkSelectDomains)
        Me._fraProfileCriteria_1.Controls.Add(Me.lstDomainList)
        Me._fraProfileCriteria_1.Controls.Add(Me.lstOSVersions)
        Me._fraProfileCriteria_1.Controls.Add(Me.Label2)
        Me._fraProfileCriteria_1.Controls.Add(Me.Label1)
        Me._fraProfileCriteria_1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._fraProfileCriteria_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraProfileCriteria.SetIndex(Me._fraProfileCriteria_1, CType(1, Short))
        Me._fraProfileCriteria_1.Location = New System.Drawing.Point(6, 164)
        Me._fraProfileCriteria_1.Name = "_fraProfileCriteria_1"
        Me._fraProfileCriteria_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._fraProfileCriteria_1.Size = New System.Drawing.Size(403, 155)
        Me._fraProfileCriteria_1.TabIndex = 26
        Me._fraProfileCriteria_1.TabStop = False
        '
        'chkSelectDomains
        '
        Me.chkSelectDomains.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelectDomains.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelectDomains.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectDomains.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelectDomains.Location = New System.Drawing.Point(206, 14)
        Me.chkSelectDomains.Name = "chkSelectDomains"
        Me.chkSelectDomains.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectDomains.Size = New System.Drawing.Size(185, 15)
        Me.chkSelectDomains.TabIndex = 17
        Me.chkSelectDomains.Text = "Select specific &domains"
        Me.chkSelectDomains.UseVisualStyleBackColor = False
        '
        'lstDomainList
        '
        Me.lstDomainList.BackColor = System.Drawing.SystemColors.Window
        Me.lstDomainList.CheckOnClick = True
        Me.lstDomainList.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstDomainList.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstDomainList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstDomainList.IntegralHeight = False
        Me.lstDomainList.Items.AddRange(New Object() {"HIDDEN CONTROL STORES DOMAIN LIS"})
        Me.lstDomainList.Location = New System.Drawing.Point(203, 32)
        Me.lstDomainList.Name = "lstDomainList"
        Me.lstDomainList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstDomainList.Size = New System.Drawing.Size(191, 115)
        Me.lstDomainList.Sorted = True
        Me.lstDomainList.TabIndex = 18
        '
        'lstOSVersions
        '
        Me.lstOSVersions.BackColor = System.Drawing.SystemColors.Window
        Me.lstOSVersions.CheckOnClick = True
        Me.lstOSVersions.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstOSVersions.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstOSVersions.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstOSVersions.IntegralHeight = False
        Me.lstOSVersions.Location = New System.Drawing.Point(6, 32)
        Me.lstOSVersions.Name = "lstOSVersions"
        Me.lstOSVersions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstOSVersions.Size = New System.Drawing.Size(191, 115)
        Me.lstOSVersions.TabIndex = 16
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(206, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(147, 13)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "Domains"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(6, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(147, 13)
        Me.Label1.TabIndex = 31
        Me.Label1.Text = "Windows Versions"
        '
        '_fraProfileCriteria_0
        '
        Me._fraProfileCriteria_0.BackColor = System.Drawing.SystemColors.Control
        Me._fraProfileCriteria_0.Controls.Add(Me.cmdRemove)
        Me._fraProfileCriteria_0.Controls.Add(Me.lstComputers)
        Me._fraProfileCriteria_0.Controls.Add(Me.txtComputer)
        Me._fraProfileCriteria_0.Controls.Add(Me.cmdAddFrom)
        Me._fraProfileCriteria_0.Controls.Add(Me.cmdAdd)
        Me._fraProfileCriteria_0.Controls.Add(Me.lblComputerName)
        Me._fraProfileCriteria_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._fraProfileCriteria_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraProfileCriteria.SetIndex(Me._fraProfileCriteria_0, CType(0, Short))
        Me._fraProfileCriteria_0.Location = New System.Drawing.Point(6, 164)
        Me._fraProfileCriteria_0.Name = "_fraProfileCriteria_0"
        Me._fraProfileCriteria_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._fraProfileCriteria_0.Size = New System.Drawing.Size(403, 155)
        Me._fraProfileCriteria_0.TabIndex = 28
        Me._fraProfileCriteria_0.TabStop = False
        Me._fraProfileCriteria_0.Text = "Criteria"
        '
        'cmdRemove
        '
        Me.cmdRemove.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemove.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemove.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemove.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemove.Location = New System.Drawing.Point(285, 76)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemove.Size = New System.Drawing.Size(116, 23)
        Me.cmdRemove.TabIndex = 15
        Me.cmdRemove.Text = "&Remove"
        Me.cmdRemove.UseVisualStyleBackColor = True
        '
        'lstComputers
        '
        Me.lstComputers.BackColor = System.Drawing.SystemColors.Window
        Me.lstComputers.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstComputers.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstComputers.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstComputers.IntegralHeight = False
        Me.lstComputers.ItemHeight = 14
        Me.lstComputers.Items.AddRange(New Object() {"ABCDEFGHIJKLMNOPQRSTUVWXYZABCDEFGHIJKLMN"})
        Me.lstComputers.Location = New System.Drawing.Point(6, 42)
        Me.lstComputers.Name = "lstComputers"
        Me.lstComputers.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstComputers.Size = New System.Drawing.Size(273, 110)
        Me.lstComputers.Sorted = True
        Me.lstComputers.TabIndex = 14
        '
        'txtComputer
        '
        Me.txtComputer.AcceptsReturn = True
        Me.txtComputer.BackColor = System.Drawing.SystemColors.Window
        Me.txtComputer.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtComputer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComputer.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtComputer.Location = New System.Drawing.Point(6, 18)
        Me.txtComputer.MaxLength = 0
        Me.txtComputer.Name = "txtComputer"
        Me.txtComputer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtComputer.Size = New System.Drawing.Size(259, 20)
        Me.txtComputer.TabIndex = 11
        Me.txtComputer.Text = "ABCDEDGHIJKLMNOPQRSTUVWXYZ"
        '
        'cmdAddFrom
        '
        Me.cmdAddFrom.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFrom.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFrom.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFrom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFrom.Location = New System.Drawing.Point(285, 47)
        Me.cmdAddFrom.Name = "cmdAddFrom"
        Me.cmdAddFrom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFrom.Size = New System.Drawing.Size(116, 23)
        Me.cmdAddFrom.TabIndex = 13
        Me.cmdAddFrom.Text = "Browse and Select"
        Me.cmdAddFrom.UseVisualStyleBackColor = True
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAdd.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAdd.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAdd.Location = New System.Drawing.Point(270, 18)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAdd.Size = New System.Drawing.Size(59, 21)
        Me.cmdAdd.TabIndex = 12
        Me.cmdAdd.Text = "&Add"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'lblComputerName
        '
        Me.lblComputerName.AutoSize = True
        Me.lblComputerName.BackColor = System.Drawing.SystemColors.Control
        Me.lblComputerName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblComputerName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComputerName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblComputerName.Location = New System.Drawing.Point(6, 0)
        Me.lblComputerName.Name = "lblComputerName"
        Me.lblComputerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblComputerName.Size = New System.Drawing.Size(223, 14)
        Me.lblComputerName.TabIndex = 10
        Me.lblComputerName.Text = "Enter Computer &Name (Domain\Server Name)"
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(-6, 33)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(455, 2)
        Me.Frame1.TabIndex = 34
        Me.Frame1.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(336, 326)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 23)
        Me.cmdCancel.TabIndex = 25
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(258, 326)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(73, 23)
        Me.cmdOk.TabIndex = 24
        Me.cmdOk.Text = "&OK"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'fraSeperater
        '
        Me.fraSeperater.BackColor = System.Drawing.SystemColors.Control
        Me.fraSeperater.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraSeperater.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraSeperater.Location = New System.Drawing.Point(-4, 322)
        Me.fraSeperater.Name = "fraSeperater"
        Me.fraSeperater.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraSeperater.Size = New System.Drawing.Size(707, 2)
        Me.fraSeperater.TabIndex = 29
        Me.fraSeperater.TabStop = False
        Me.fraSeperater.Visible = False
        '
        'fraProfileType
        '
        Me.fraProfileType.BackColor = System.Drawing.SystemColors.Control
        Me.fraProfileType.Controls.Add(Me._optProfileType_3)
        Me.fraProfileType.Controls.Add(Me._optProfileType_2)
        Me.fraProfileType.Controls.Add(Me._optProfileType_1)
        Me.fraProfileType.Controls.Add(Me._optProfileType_0)
        Me.fraProfileType.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraProfileType.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraProfileType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraProfileType.Location = New System.Drawing.Point(6, 88)
        Me.fraProfileType.Name = "fraProfileType"
        Me.fraProfileType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraProfileType.Size = New System.Drawing.Size(403, 71)
        Me.fraProfileType.TabIndex = 30
        Me.fraProfileType.Text = "Profile Type"
        '
        '_optProfileType_3
        '
        Me._optProfileType_3.BackColor = System.Drawing.SystemColors.Control
        Me._optProfileType_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._optProfileType_3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optProfileType_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optProfileType.SetIndex(Me._optProfileType_3, CType(3, Short))
        Me._optProfileType_3.Location = New System.Drawing.Point(0, 54)
        Me._optProfileType_3.Name = "_optProfileType_3"
        Me._optProfileType_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optProfileType_3.Size = New System.Drawing.Size(297, 17)
        Me._optProfileType_3.TabIndex = 7
        Me._optProfileType_3.TabStop = True
        Me._optProfileType_3.Text = "Import list of &IP addresses from text file"
        Me._optProfileType_3.UseVisualStyleBackColor = False
        '
        '_optProfileType_2
        '
        Me._optProfileType_2.BackColor = System.Drawing.SystemColors.Control
        Me._optProfileType_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._optProfileType_2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optProfileType_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optProfileType.SetIndex(Me._optProfileType_2, CType(2, Short))
        Me._optProfileType_2.Location = New System.Drawing.Point(0, 36)
        Me._optProfileType_2.Name = "_optProfileType_2"
        Me._optProfileType_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optProfileType_2.Size = New System.Drawing.Size(297, 17)
        Me._optProfileType_2.TabIndex = 6
        Me._optProfileType_2.TabStop = True
        Me._optProfileType_2.Text = "Import list of co&mputers from text file"
        Me._optProfileType_2.UseVisualStyleBackColor = False
        '
        '_optProfileType_1
        '
        Me._optProfileType_1.BackColor = System.Drawing.SystemColors.Control
        Me._optProfileType_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optProfileType_1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optProfileType_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optProfileType.SetIndex(Me._optProfileType_1, CType(1, Short))
        Me._optProfileType_1.Location = New System.Drawing.Point(0, 18)
        Me._optProfileType_1.Name = "_optProfileType_1"
        Me._optProfileType_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optProfileType_1.Size = New System.Drawing.Size(297, 17)
        Me._optProfileType_1.TabIndex = 5
        Me._optProfileType_1.TabStop = True
        Me._optProfileType_1.Text = "Select specific &Windows version(s)"
        Me._optProfileType_1.UseVisualStyleBackColor = False
        '
        '_optProfileType_0
        '
        Me._optProfileType_0.BackColor = System.Drawing.SystemColors.Control
        Me._optProfileType_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optProfileType_0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optProfileType_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optProfileType.SetIndex(Me._optProfileType_0, CType(0, Short))
        Me._optProfileType_0.Location = New System.Drawing.Point(0, 0)
        Me._optProfileType_0.Name = "_optProfileType_0"
        Me._optProfileType_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optProfileType_0.Size = New System.Drawing.Size(297, 17)
        Me._optProfileType_0.TabIndex = 4
        Me._optProfileType_0.TabStop = True
        Me._optProfileType_0.Text = "&Select computers from network"
        Me._optProfileType_0.UseVisualStyleBackColor = False
        '
        'txtProfileName
        '
        Me.txtProfileName.AcceptsReturn = True
        Me.txtProfileName.BackColor = System.Drawing.SystemColors.Window
        Me.txtProfileName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtProfileName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProfileName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtProfileName.Location = New System.Drawing.Point(83, 41)
        Me.txtProfileName.MaxLength = 50
        Me.txtProfileName.Name = "txtProfileName"
        Me.txtProfileName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtProfileName.Size = New System.Drawing.Size(324, 21)
        Me.txtProfileName.TabIndex = 3
        '
        '_fraProfileCriteria_3
        '
        Me._fraProfileCriteria_3.BackColor = System.Drawing.SystemColors.Control
        Me._fraProfileCriteria_3.Controls.Add(Me._cmdVerifyImportedList_1)
        Me._fraProfileCriteria_3.Controls.Add(Me._cmdImportEntries_1)
        Me._fraProfileCriteria_3.Controls.Add(Me.txtIPAddressListFileName)
        Me._fraProfileCriteria_3.Controls.Add(Me._cmdBrowseFile_1)
        Me._fraProfileCriteria_3.Controls.Add(Me.lblIPAddrListSample)
        Me._fraProfileCriteria_3.Controls.Add(Me.Label4)
        Me._fraProfileCriteria_3.Controls.Add(Me.lblIPAddrNote)
        Me._fraProfileCriteria_3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._fraProfileCriteria_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraProfileCriteria.SetIndex(Me._fraProfileCriteria_3, CType(3, Short))
        Me._fraProfileCriteria_3.Location = New System.Drawing.Point(6, 164)
        Me._fraProfileCriteria_3.Name = "_fraProfileCriteria_3"
        Me._fraProfileCriteria_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._fraProfileCriteria_3.Size = New System.Drawing.Size(403, 155)
        Me._fraProfileCriteria_3.TabIndex = 36
        Me._fraProfileCriteria_3.TabStop = False
        '
        '_cmdVerifyImportedList_1
        '
        Me._cmdVerifyImportedList_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmdVerifyImportedList_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdVerifyImportedList_1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdVerifyImportedList_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdVerifyImportedList.SetIndex(Me._cmdVerifyImportedList_1, CType(1, Short))
        Me._cmdVerifyImportedList_1.Location = New System.Drawing.Point(142, 94)
        Me._cmdVerifyImportedList_1.Name = "_cmdVerifyImportedList_1"
        Me._cmdVerifyImportedList_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdVerifyImportedList_1.Size = New System.Drawing.Size(112, 23)
        Me._cmdVerifyImportedList_1.TabIndex = 23
        Me._cmdVerifyImportedList_1.Text = "&Verify Imported List..."
        Me._cmdVerifyImportedList_1.UseVisualStyleBackColor = False
        '
        '_cmdImportEntries_1
        '
        Me._cmdImportEntries_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmdImportEntries_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdImportEntries_1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdImportEntries_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportEntries.SetIndex(Me._cmdImportEntries_1, CType(1, Short))
        Me._cmdImportEntries_1.Location = New System.Drawing.Point(60, 94)
        Me._cmdImportEntries_1.Name = "_cmdImportEntries_1"
        Me._cmdImportEntries_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdImportEntries_1.Size = New System.Drawing.Size(69, 23)
        Me._cmdImportEntries_1.TabIndex = 22
        Me._cmdImportEntries_1.Text = "Impor&t"
        Me._cmdImportEntries_1.UseVisualStyleBackColor = False
        '
        'txtIPAddressListFileName
        '
        Me.txtIPAddressListFileName.AcceptsReturn = True
        Me.txtIPAddressListFileName.BackColor = System.Drawing.SystemColors.Window
        Me.txtIPAddressListFileName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtIPAddressListFileName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIPAddressListFileName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtIPAddressListFileName.Location = New System.Drawing.Point(60, 16)
        Me.txtIPAddressListFileName.MaxLength = 256
        Me.txtIPAddressListFileName.Name = "txtIPAddressListFileName"
        Me.txtIPAddressListFileName.ReadOnly = True
        Me.txtIPAddressListFileName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtIPAddressListFileName.Size = New System.Drawing.Size(307, 20)
        Me.txtIPAddressListFileName.TabIndex = 21
        Me.txtIPAddressListFileName.TabStop = False
        '
        '_cmdBrowseFile_1
        '
        Me._cmdBrowseFile_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmdBrowseFile_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdBrowseFile_1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdBrowseFile_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBrowseFile.SetIndex(Me._cmdBrowseFile_1, CType(1, Short))
        Me._cmdBrowseFile_1.Location = New System.Drawing.Point(371, 16)
        Me._cmdBrowseFile_1.Name = "_cmdBrowseFile_1"
        Me._cmdBrowseFile_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdBrowseFile_1.Size = New System.Drawing.Size(23, 21)
        Me._cmdBrowseFile_1.TabIndex = 20
        Me._cmdBrowseFile_1.Text = "..."
        Me._cmdBrowseFile_1.UseVisualStyleBackColor = False
        '
        'lblIPAddrListSample
        '
        Me.lblIPAddrListSample.AutoSize = True
        Me.lblIPAddrListSample.BackColor = System.Drawing.SystemColors.Control
        Me.lblIPAddrListSample.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblIPAddrListSample.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIPAddrListSample.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIPAddrListSample.Location = New System.Drawing.Point(30, 60)
        Me.lblIPAddrListSample.Name = "lblIPAddrListSample"
        Me.lblIPAddrListSample.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblIPAddrListSample.Size = New System.Drawing.Size(142, 14)
        Me.lblIPAddrListSample.TabIndex = 38
        Me.lblIPAddrListSample.Text = "Click here to view a sample."
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(6, 18)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(49, 21)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "File &name:"
        '
        'lblIPAddrNote
        '
        Me.lblIPAddrNote.BackColor = System.Drawing.SystemColors.Control
        Me.lblIPAddrNote.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIPAddrNote.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIPAddrNote.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIPAddrNote.Location = New System.Drawing.Point(6, 46)
        Me.lblIPAddrNote.Name = "lblIPAddrNote"
        Me.lblIPAddrNote.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblIPAddrNote.Size = New System.Drawing.Size(381, 27)
        Me.lblIPAddrNote.TabIndex = 37
        Me.lblIPAddrNote.Text = "Note: The file should contain valid IP addresses with each entry in a separate lin" & _
            "e."
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.SystemColors.Control
        Me.lblBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBanner.Location = New System.Drawing.Point(2, 2)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBanner.Size = New System.Drawing.Size(411, 31)
        Me.lblBanner.TabIndex = 33
        Me.lblBanner.Text = "You can specify a computer list by using either the Import option or by selecting" & _
            " computers from the network. Or you may select specific versions of Windows."
        '
        'lblProfileType
        '
        Me.lblProfileType.BackColor = System.Drawing.SystemColors.Control
        Me.lblProfileType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProfileType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProfileType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProfileType.Location = New System.Drawing.Point(6, 70)
        Me.lblProfileType.Name = "lblProfileType"
        Me.lblProfileType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProfileType.Size = New System.Drawing.Size(67, 15)
        Me.lblProfileType.TabIndex = 27
        Me.lblProfileType.Text = "Profile Type:"
        '
        'lblProfileName
        '
        Me.lblProfileName.BackColor = System.Drawing.SystemColors.Control
        Me.lblProfileName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProfileName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProfileName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProfileName.Location = New System.Drawing.Point(6, 43)
        Me.lblProfileName.Name = "lblProfileName"
        Me.lblProfileName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProfileName.Size = New System.Drawing.Size(71, 17)
        Me.lblProfileName.TabIndex = 0
        Me.lblProfileName.Text = "P&rofile Name:"
        '
        'ScanProfileForm
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(416, 352)
        Me.Controls.Add(Me._fraProfileCriteria_0)
        Me.Controls.Add(Me._fraProfileCriteria_1)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.fraSeperater)
        Me.Controls.Add(Me.fraProfileType)
        Me.Controls.Add(Me.txtProfileName)
        Me.Controls.Add(Me._fraProfileCriteria_3)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.lblProfileType)
        Me.Controls.Add(Me.lblProfileName)
        Me.Controls.Add(Me._fraProfileCriteria_2)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmScanProfile"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Scan Profile"
        Me._fraProfileCriteria_2.ResumeLayout(False)
        Me._fraProfileCriteria_2.PerformLayout()
        Me._fraProfileCriteria_1.ResumeLayout(False)
        Me._fraProfileCriteria_0.ResumeLayout(False)
        Me._fraProfileCriteria_0.PerformLayout()
        Me.fraProfileType.ResumeLayout(False)
        Me._fraProfileCriteria_3.ResumeLayout(False)
        Me._fraProfileCriteria_3.PerformLayout()
        CType(Me.cmdBrowseFile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdImportEntries, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdVerifyImportedList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fraProfileCriteria, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.optProfileType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
End Namespace
