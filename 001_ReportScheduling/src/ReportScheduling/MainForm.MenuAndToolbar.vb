Namespace ReportScheduling
Partial Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Menu Creation"
    ''' <summary>
    ''' Every field here is WithEvents, so Handles clauses follow the field. Assigning a new control
    ''' moves those handlers to it, and setting the field to Nothing detaches them.
    ''' </summary>
    Public WithEvents SbrMain As System.Windows.Forms.StatusStrip

    ''' <summary>
    ''' Each separator needs its own field because a ToolStripItem belongs to one strip at a time.
    ''' Adding the same instance to a second strip or menu removes it from the first.
    ''' </summary>
    Public WithEvents _TbrMain_Button8 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Position on the toolbar comes from the order of its Items collection, not from the number in
    ''' a separator's field name.
    ''' </summary>
    Public WithEvents _TbrMain_Button10 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents _TbrMain_Button12 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' A ToolStripMenuItem can raise Click and also hold its own DropDownItems; when it has
    ''' children, clicking it opens the submenu as well as raising Click.
    ''' </summary>
    Public WithEvents builtinreports As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents standardreports As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _TbrMain_Button13_ButtonMenu3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents scheduledtasks As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripDropDownButton opens its DropDownItems when clicked, and each menu item in that
    ''' list raises its own Click separately from the button's.
    ''' </summary>
    Public WithEvents powerexport As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents _TbrMain_Button14 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents customize As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _TbrMain_Button15_ButtonMenu2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents filter As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _TbrMain_Button15_ButtonMenu4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents preview As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _TbrMain_Button15_ButtonMenu6 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents export As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents exportplus As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents printplus As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _TbrMain_Button15_ButtonMenu10 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents schedule As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents compare As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents customreport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _TbrMain_Button15_ButtonMenu14 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents favorites As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents tools As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents _TbrMain_Button16 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' A ToolStripButton has no child items, unlike the drop-down buttons, so its Click is the
    ''' whole command.
    ''' </summary>
    Public WithEvents print As System.Windows.Forms.ToolStripButton
    Public WithEvents _TbrMain_Button18 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' A ToolStrip draws its items in Items collection order, and when CanOverflow is True it moves
    ''' items that do not fit into an overflow menu instead of hiding them.
    ''' </summary>
    Public WithEvents TbrMain As System.Windows.Forms.ToolStrip
    ''' <summary>
    ''' An ImageList draws every image at its single ImageSize. Icons needed at a different size
    ''' must go in a separate list rather than share this one.
    ''' </summary>
    Public WithEvents BitmapImageList16x16 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Images added to a list are resized to its ImageSize, so a source bitmap of another size is
    ''' scaled rather than clipped.
    ''' </summary>
    Public WithEvents ImageList64x64 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' The drawing size comes from each list's ImageSize property, not from the digits in the field
    ''' name.
    ''' </summary>
    Public WithEvents img13by13 As System.Windows.Forms.ImageList
    Public WithEvents img16by16 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Controls that use an ImageList refer to images by index or by key, and inserting or removing
    ''' an image shifts every later index while keys stay the same.
    ''' </summary>
    Public WithEvents ImgEvent As System.Windows.Forms.ImageList
    ''' <summary>
    ''' A PictureBox shows one Image at a time and is not an image list, even though it is declared
    ''' among them.
    ''' </summary>
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents ImgPolicy As System.Windows.Forms.ImageList

    ''' <summary>
    ''' Until a control is assigned, each field here is Nothing, and reading any member of it throws
    ''' a NullReferenceException.
    ''' </summary>
    Public WithEvents MnuReportRefresh As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuReportPrint As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuReportSep1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents MnuReportExit As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' An item whose Enabled is False raises no Click, so a disabled parent also blocks access to
    ''' its whole submenu.
    ''' </summary>
    Public WithEvents MnuFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuNewDomains As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuNewResources As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuNewReports As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuReport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuToolCustomize As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuToolSep1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents MnuToolFilter As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuToolSep2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents MnuToolExport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuToolSep3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents MnuToolScanProfiles As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuToolS As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuViewTree As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' When CheckOnClick is True, a ToolStripMenuItem toggles Checked before it raises Click, so a
    ''' handler reads the new state.
    ''' </summary>
    Public WithEvents MnuViewToolbar As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuView As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuWindowTileHoriz As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuWindowTileVert As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuWindowCascade As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuWindowArrange As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuWindow As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuHelpContents As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A separator cannot be selected and is never clicked as a command, so it needs no handler
    ''' even though it is declared WithEvents.
    ''' </summary>
    Public WithEvents MnuHelpSep1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents MnuHelpTips As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuHelpSep2 As System.Windows.Forms.ToolStripSeparator

#End Region
End Class
End Namespace
