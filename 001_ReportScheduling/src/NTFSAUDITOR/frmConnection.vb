Namespace NTFSAUDITOR
''' <summary>
''' Export dialog for choosing the folder and file name of a report. The caller reads the outcome
''' from DialogResult.
''' </summary>
Public Class CustomView
#Region "Internal Member Variables"


#End Region

#Region "INITIALIZE"

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must run after InitializeComponent, because it sets a control that the designer code
        ' creates.
        InitializeDialog()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub InitializeDialog()
        Try
            ' The time-stamped sub-folder option starts checked on every new instance of the
            ' dialog.
            TimestampedExportCheck.CheckState = CheckState.Checked
        Catch ex As Exception
            'Ignore those exceptions whilst initializing the form properties
        End Try
    End Sub
#End Region
#Region "FormEventHandlers"

    Private Sub BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Dim DirChooser As New System.Windows.Forms.FolderBrowserDialog
        Try
            DirChooser.Description = "Select the destination folder to export the data"
            If DirChooser.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If Not DirChooser.SelectedPath Is Nothing Then
                    ' The path box is read-only, so this is the only place the path changes.
                    ' Cancelling the folder browser keeps the previous path.
                    ExportPathBox.Text = DirChooser.SelectedPath
                End If
            End If

        Catch excp As Exception
            'Ignore all the exceptions
        Finally
            ' Disposed in Finally so the folder dialog is released even when ShowDialog throws.
            DirChooser.Dispose()
        End Try

    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' Setting DialogResult closes the form when it is shown modally. The designer gives the
        ' button the same DialogResult.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CancelActionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelActionButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
 
    Private Sub FileNameBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileNameBox.TextChanged
        ' OK is disabled while the file name box is empty. Any character, including a space,
        ' enables it.
        If FileNameBox.TextLength = 0 Then
            OkButton.Enabled = False
        Else
            OkButton.Enabled = True
        End If
    End Sub

   

   
    Private Sub ExportDescriptionLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportDescriptionLabel.Click

    End Sub

    Private Sub CustomView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

   
#End Region
#Region "Private Members"

#End Region
#Region "Public Members"


#End Region
End Class
#Region "Connection-Selection Information Object"
''' <summary>
''' Holds connection choices as plain properties with no validation. UserName starts empty, while
''' DomainName starts as Nothing.
''' </summary>
Public Class ConnectionSelInfo
    Private m_UserName As String = String.Empty
    Private m_Connect As Boolean = False
    Private m_SelectDomain As Boolean
    Private m_EnterDomainName As Boolean
    Private m_StoreApplet As Boolean
    Private m_OperationMode As Integer
    Private m_DomainName As String
#Region "Public Properties"


    Public Property DomainName() As String
        Get
            Return m_DomainName
        End Get
        Set(ByVal Value As String)
            m_DomainName = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property
    Public Property SelectDomain() As Boolean
        Get
            Return m_SelectDomain
        End Get
        Set(ByVal Value As Boolean)
            m_SelectDomain = Value
        End Set
    End Property
    Public Property EnterDomainName() As Boolean
        Get
            Return m_EnterDomainName
        End Get
        Set(ByVal Value As Boolean)
            m_EnterDomainName = Value
        End Set
    End Property
    Public Property StoreApplet() As Boolean
        Get
            Return m_StoreApplet
        End Get
        Set(ByVal Value As Boolean)
            m_StoreApplet = Value
        End Set
    End Property
    Public Property OperationMode() As Integer
        Get
            Return m_OperationMode
        End Get
        Set(ByVal Value As Integer)
            m_OperationMode = Value
        End Set
    End Property
    Public Property Connect() As Boolean
        Get
            Return m_Connect
        End Get
        Set(ByVal Value As Boolean)
            m_Connect = Value
        End Set
    End Property

#End Region

End Class
#End Region
''' <summary>
''' Forest connection choices. DCName and UserName start as empty strings rather than Nothing.
''' </summary>
Public Class ForestConnectSelInfo
    Private m_DCName As String = String.Empty
    Private m_UserName As String = String.Empty
    Private m_StoreApplet As Boolean
    Private m_OperationMode As Integer
    Private m_Connect As Boolean = False
#Region "Public Properties"

    Public Property DCName() As String
        Get
            Return m_DCName
        End Get
        Set(ByVal Value As String)
            m_DCName = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property
    Public Property StoreApplet() As Boolean
        Get
            Return m_StoreApplet
        End Get
        Set(ByVal Value As Boolean)
            m_StoreApplet = Value
        End Set
    End Property
    Public Property OperationMode() As Integer
        Get
            Return m_OperationMode
        End Get
        Set(ByVal Value As Integer)
            m_OperationMode = Value
        End Set
    End Property
    Public Property Connect() As Boolean
        Get
            Return m_Connect
        End Get
        Set(ByVal Value As Boolean)
            m_Connect = Value
        End Set
    End Property
#End Region
End Class
End Namespace
