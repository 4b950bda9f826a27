Imports System.Net.Mail
Imports System.Collections.Generic

Imports System.IO

Imports ReportViewerManager = Pelvera.ReportViewer.Manager


''' <summary>
''' Shows the e-mail dialog for a report table, or exports and mails it in scheduled mode,
''' logging errors to ErrorLogFileName.
''' </summary>
Public Class Mailer

	'' Contains Class Name in which the code is written
	Private Const ClassName As String = " Pelvera.DirectoryServices.Mailer"

	'' sets/ gets the flag 
	'' it is to check the eval period of Product to get field value
	'' ISeValVersion = True, it is in Eval period
	'' ISeValVersion = False, it is not in eval period
	Private ISeValVersion As Boolean

	'' Sets / gets the number of records that can be processed and holds any
	'' positive numeric value
	'' Meaning- (-1)=No limitation, (0)=No output, and the rest of X will 
	'' indicates only X number of records to be generated. X is any positive 
	'' numeric value
	Private evalRecordCount As Integer

	'' Sets/gets the name of the error log file to log error information
	Private ErrorLogFileName As String

	'' Sets/gets the path where the report should be generated
	Private ExportPath As String

	'' Sets/gets the name of the report Output file
	Private ReportName As String

	'' sets/ gets name of the product
	Private ProductLongName As String

	'' sets/ gets name of the product
	Private ProductShortName As String

	'' sets/gets product short version
	Private ProductShortVersion As String

	'' Sets the server name(Ip address) of the Smtp server and gets 
	Private m_SMTPServerName As String

	'' Sets the Form address of the mail id
	Private m_FromAddress As String

	'' To add any report header with column name and column values.
	Private ReportHeaderList As Dictionary(Of String, String)


	''' <summary>
	''' Mailer constructor
	''' </summary>
	''' <remarks>
	''' This constructor is used to Set report properties.
	''' </remarks>
	Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ProductShortVersion As String, ByVal ReportName As String, ByVal ExportPath As String, ByVal ErrorLogFileName As String, ByVal ISeValVersion As Boolean, ByVal evalRecordCount As Integer)
		Me.ProductLongName = ProductLongName
		Me.ProductShortName = ProductShortName
		Me.ProductShortVersion = ProductShortVersion
		Me.ReportName = ReportName
		Me.ExportPath = ExportPath
		Me.ErrorLogFileName = ErrorLogFileName
		Me.ISeValVersion = ISeValVersion
		Me.evalRecordCount = evalRecordCount
	End Sub

	''' <summary>
	''' The ByRef strings are only read. Without a from address, SendMailInScheduleMode only
	''' logs until FromAddress is set.
	''' </summary>
	Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ProductShortVersion As String, ByVal ReportName As String, ByVal ExportPath As String, ByVal ErrorLogFileName As String, ByVal ISeValVersion As Boolean, ByVal evalRecordCount As Integer, ByRef SMTPServerName As String)
		Me.ProductLongName = ProductLongName
		Me.ProductShortName = ProductShortName
		Me.ProductShortVersion = ProductShortVersion
		Me.ReportName = ReportName
		Me.ExportPath = ExportPath
		Me.ErrorLogFileName = ErrorLogFileName
		Me.ISeValVersion = ISeValVersion
		Me.evalRecordCount = evalRecordCount
		Me.m_SMTPServerName = SMTPServerName
	End Sub

	Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ProductShortVersion As String, ByVal ReportName As String, ByVal ExportPath As String, ByVal ErrorLogFileName As String, ByVal ISeValVersion As Boolean, ByVal evalRecordCount As Integer, ByRef SMTPServerName As String, ByRef FromAddress As String)
		Me.ProductLongName = ProductLongName
		Me.ProductShortName = ProductShortName
		Me.ProductShortVersion = ProductShortVersion
		Me.ReportName = ReportName
		Me.ExportPath = ExportPath
		Me.ErrorLogFileName = ErrorLogFileName
		Me.ISeValVersion = ISeValVersion
		Me.evalRecordCount = evalRecordCount
		Me.m_SMTPServerName = SMTPServerName
		Me.m_FromAddress = FromAddress
	End Sub

	''' <summary>
	''' SMTPServerName method
	''' </summary>
	''' <param name="SMTPServerName"> Name of the Smtp Server.</param>
	''' <returns> None</returns>
	''' <remarks>
	'''Property to set the server name(Ip address) of the Smtp server.
	''' </remarks>
	Public Property SMTPServerName() As String
		Get
			Return Me.m_SMTPServerName
		End Get
		Set(ByVal Value As String)
			Me.m_SMTPServerName = Value
		End Set
	End Property

	''' <summary>
	''' FromAddress method
	''' </summary>
	''' <param name="FromAddress">From Address of the Mail Id.</param>
	''' <returns> None</returns>
	''' <remarks>
	'''Property to set the From Address of the Mail Id.
	''' </remarks>
	Public Property FromAddress() As String
		Get
			Return Me.m_FromAddress
		End Get
		Set(ByVal Value As String)
			Me.m_FromAddress = Value
		End Set
	End Property

	''' <summary>
	''' AddReportHeader function.
	''' </summary>
	''' <param name="HeaderName"> Report Header Name.</param>
	''' <param name="HeaderValue"> Report Header value</param>
	''' <remarks>
	''' This method is used to add any report header with column name and column values.
	''' </remarks>
	Public Sub AddReportHeader(ByVal HeaderName As String, ByVal HeaderValue As String)
		Try
			' An empty name or value is ignored. A duplicate name makes Dictionary.Add throw;
			' that is caught and logged, and the first value is kept.
			If (Not String.IsNullOrEmpty(HeaderName) AndAlso Not String.IsNullOrEmpty(HeaderValue)) Then
				' Created lazily, so the list stays Nothing when no header was added and is
				' passed on as Nothing.
				If Me.ReportHeaderList Is Nothing Then
					Me.ReportHeaderList = New Dictionary(Of String, String)()
				End If
				Me.ReportHeaderList.Add(HeaderName, HeaderValue)
			End If
		Catch ex As Exception
			ReportViewerManager.I2CLB.WriteToLogFile(Mailer.ClassName, "AddReportHeader", ex.Message, Me.ErrorLogFileName, 0)
		End Try
	End Sub

	''' <summary>
	''' ShowEmailDialog function
	''' </summary>
	''' <param name="SourceDataTable"> Datatble parameter.</param>
	''' <returns> The e-mail status</returns>
	''' <remarks>
	''' Creates the e-mail dialog object and sets values for properties.
	''' </remarks>
	Public Function ShowEmailDialog(ByVal SourceDataTable As DataTable) As EMailStaus
		ShowEmailDialog = EMailStaus.None
		Try
			If SourceDataTable IsNot Nothing Then
				Dim obj As New ReportViewerManager.IKYvb()
				With obj
					.IsevalPeriod = Me.ISeValVersion
					.EValRecordCount = Me.evalRecordCount
					.ErrorLogFileName = Me.ErrorLogFileName
					.ExportPath = Me.ExportPath
					.ReportName = Me.ReportName
					.ProductLongName = Me.ProductLongName
					.ProductShortName = Me.ProductShortName
					.ProductShortVersion = Me.ProductShortVersion
					.SMTPServerName = Me.m_SMTPServerName
					.FromAddress = Me.m_FromAddress
					.ReportHeaders = Me.ReportHeaderList
					.ReportDataTable = SourceDataTable
					' Any result other than Cancel counts as success and copies back the
					' server and from address edited in the dialog, so later scheduled sends
					' use them.
					If Not (.ShowDialog() = Windows.Forms.DialogResult.Cancel) Then
						' Get the newly assigned SMTP server name
						Me.m_SMTPServerName = .SMTPServerName
						' Get the newly assigned From Address
						Me.m_FromAddress = .FromAddress
						ShowEmailDialog = EMailStaus.Success
					Else
						ShowEmailDialog = EMailStaus.Cancel
					End If
					' Disposed only after its values are read back.
					obj.Dispose()
				End With
			Else
				ReportViewerManager.I2CLB.WriteToLogFile(Mailer.ClassName, "ShowCheckNameDialog", "Report Datatable cannot be nothing", Me.ErrorLogFileName, 0)
				Return EMailStaus.Failure
			End If
		Catch ex As Exception
			ReportViewerManager.I2CLB.WriteToLogFile(Mailer.ClassName, "ShowCheckNameDialog", ex.Message, Me.ErrorLogFileName, 0)
			Return EMailStaus.Failure
		End Try
	End Function

	''' <summary>
	''' Exports the table to a time-stamped folder under ExportPath, mails the export (zipped if
	''' asked), then deletes that folder. Success is returned only when the mail was sent; an
	''' empty server, empty address or failed send is logged and returns Failure.
	''' </summary>
	Public Function SendMailInScheduleMode(ByVal SourceDataTable As DataTable, ByVal ToAddress As String, ByVal MailSubject As String, ByVal MailBodyText As String, ByVal AttachmentFormat As String, ByVal IsZipNeed As Boolean) As EMailStaus
		Dim AttachmentEx As String = String.Empty
		SendMailInScheduleMode = EMailStaus.Failure
		Try
			Dim AttachmentFormatPath As String
			Dim sExportPath As String
			If Not String.IsNullOrEmpty(Me.m_SMTPServerName) Then
				If Not String.IsNullOrEmpty(Me.m_FromAddress) And Not String.IsNullOrEmpty(ToAddress) Then
					' Folder name has the shape MM-dd-yyyy-HH-mm-ss with one-second
					' resolution, so two runs in the same second share one folder, and the
					' recursive delete below removes it for both.
					Dim FolderName As String = Now.ToString("MM") + "-" + Now.ToString("dd") + "-" + Now.ToString("yyyy") + "-" + Now.ToString("HH") + "-" + Now.ToString("mm") + "-" + Now.ToString("ss")
					If String.IsNullOrEmpty(Me.ReportName) Then
						ReportViewerManager.I2CLB.WriteToLogFile(Mailer.ClassName, "SendMailInScheduleMode", "Report Name cannot be empty.", Me.ErrorLogFileName, 0)
						Return EMailStaus.Failure
					Else
						'to replace the Report name text
						Me.ReportName = Me.ReportName.Replace(":", "-")
						' ReportName is changed on this object, so later calls reuse the
						' replaced name; ':' and '/' cannot appear in a Windows file name used
						' at the next steps.
						Me.ReportName = Me.ReportName.Replace("/", "-")
						Me.ReportName = Me.ReportName.Replace("=", "-")
						Me.ReportName = Me.ReportName.Replace("=", "-")
						' The export must be written before the paths below are built and
						' checked, as they point into this same ExportPath\FolderName folder.
						ReportViewerManager.I2CLB.ShowReportViewerInNonInteractiveMode(SourceDataTable, IO.Path.Combine(Me.ExportPath, FolderName), AttachmentFormat, Me.ProductLongName, Me.ProductShortVersion, Me.ProductShortName, Me.ErrorLogFileName, Me.ExportPath, Me.ReportName, Me.ISeValVersion, Me.evalRecordCount, Me.ReportHeaderList)
					End If
					' With ExportPath "C:\out", ReportName "Sales" and format "pdf" this gives
					' "C:\out\<FolderName>\Sales.pdf", and the zip path
					' "C:\out\<FolderName>\Sales.zip".
					AttachmentFormatPath = Me.ExportPath + "\" + FolderName + "\" + Me.ReportName + "." + AttachmentFormat
					sExportPath = Me.ExportPath + "\" + FolderName + "\" + Me.ReportName + ".zip"
					If Not Directory.Exists(Me.ExportPath) Then
						Directory.CreateDirectory(Me.ExportPath)
					End If
					If Not File.Exists(AttachmentFormatPath) Then
						' If the export used another file name, the first file with the
						' format's extension anywhere under the folder is taken; a missing
						' folder makes GetFiles throw, which ends in Failure.
						Dim s As String() = System.IO.Directory.GetFiles(Me.ExportPath + "\" + FolderName, "*." + AttachmentFormat, System.IO.SearchOption.AllDirectories)
						For Each fi As String In s
							AttachmentFormatPath = fi
							' Swaps the extension for "zip": "C:\out\F\x.pdf" cut after the
							' last "." by the 3 chars of "pdf" gives "C:\out\F\x.zip". The
							' pattern "*.pdf" ensures the extension length equals
							' AttachmentFormat.Length.
							sExportPath = AttachmentFormatPath.Remove(AttachmentFormatPath.LastIndexOf(".") + 1, AttachmentFormat.Length) + "zip"
							Exit For
						Next
					End If
					' The from address is also passed as its display name; on failure
					' AttachmentEx receives the collected error text.
					If SendEmail(Me.m_FromAddress, ToAddress, MailSubject, MailBodyText, AttachmentFormat, Me.SMTPServerName, AttachmentFormatPath, IsZipNeed, sExportPath, AttachmentEx, Me.m_FromAddress) Then
						Me.m_SMTPServerName = Me.SMTPServerName
						Me.m_FromAddress = Me.m_FromAddress
						SendMailInScheduleMode = EMailStaus.Success
					ElseIf Not String.IsNullOrEmpty(AttachmentEx) Then
						ReportViewerManager.I2CLB.WriteToLogFile(Mailer.ClassName, "SendMailInScheduleMode", AttachmentEx, Me.ErrorLogFileName, 0)
					End If
					' Runs whether or not the send worked, removing the export and any zip
					' with it.
					If Directory.Exists(Me.ExportPath + "\" + FolderName) Then
						Directory.Delete(Me.ExportPath + "\" + FolderName, True)
					End If
				Else
					ReportViewerManager.I2CLB.WriteToLogFile(Mailer.ClassName, "SendMailInScheduleMode", "From/To address cannot be empty.", Me.ErrorLogFileName, 0)
				End If
			Else
				ReportViewerManager.I2CLB.WriteToLogFile(Mailer.ClassName, "SendMailInScheduleMode", "SMTP server name cannot be empty.", Me.ErrorLogFileName, 0)
			End If
			Return SendMailInScheduleMode
		Catch ex As Exception
			ReportViewerManager.I2CLB.WriteToLogFile(Mailer.ClassName, "SendMailInScheduleMode", ex.Message, Me.ErrorLogFileName, 0)
			Return EMailStaus.Failure
		End Try

	End Function

	''' <summary>
	''' Returns True only when Send completes without an exception.
	''' </summary>
	Private Function SendEmail(ByVal MailFromAddress As String, ByVal MailToAddress As String, ByVal MailSubject As String, ByVal MailBodyText As String, ByVal ReportFormat As String, ByVal SMTPServerName As String, ByVal AttachmentFile As String, ByVal WithZipFile As Boolean, ByVal AttachmentFormatSupportFile As String, Optional ByRef ErrDescription As String = "", Optional ByVal FromAddressDisplayName As String = "") As Boolean
		Dim szSMTPServerName As String = ""
		Dim SendMail_Success As Boolean = False
		Dim zipFilePath As String = ""
		Dim attachments As Net.Mail.Attachment
		Dim vcSMTPClient As System.Net.Mail.SmtpClient
		Dim bIsZipFile As Boolean
		' Recipients are separated by semicolons; empty entries from input like "a@x;;b@y;"
		' are skipped.
		Dim szChar As Char = ";"
		Dim szFailures As String = ""
		Dim szHtmlBody, szTextBody As String

		'' Body format defined
		szHtmlBody = "<br /><br /><br /><hr color=""#0000ff"" style=""font-size: 12pt; font-family: Times New Roman"" /><span style=""font-size: 10pt; font-family: Tahoma"">This is automatically generated mail from " + Me.ProductLongName + " v" + Me.ProductShortVersion + " (" + Me.ProductShortName + "). Please visit </span><a href=""http://www.productvendor.example/""><span style=""font-size: 10pt; font-family: Tahoma"">www.productvendor.example</span></a><span style=""font-size: 10pt; font-family: Tahoma""> for updates and more products.</span>"
		szTextBody = vbCrLf + vbCrLf + vbCrLf + "This is automatically generated mail from " + Me.ProductLongName + " " + Me.ProductShortVersion + " (" + Me.ProductShortName + "). Please visit www.productvendor.example for updates and more products."

		Try
			bIsZipFile = False
			' An empty server name becomes the host name "Default" for the SmtpClient.
			If String.IsNullOrEmpty(SMTPServerName) Then
				SMTPServerName = "Default"
			End If
			szSMTPServerName = SMTPServerName

			If Not String.IsNullOrEmpty(szSMTPServerName) Then
				'' Setup the message
				Dim msg As New Net.Mail.MailMessage


				If Not String.IsNullOrEmpty(FromAddressDisplayName) Then
					msg.From = New System.Net.Mail.MailAddress(MailFromAddress, FromAddressDisplayName)
				Else
					' Without a display name the address itself is shown as the sender name.
					msg.From = New System.Net.Mail.MailAddress(MailFromAddress, MailFromAddress)
				End If

				For Each ToAddress As String In MailToAddress.Split(szChar)
					If Not String.IsNullOrEmpty(ToAddress) Then
						msg.To.Add(ToAddress)
					End If
				Next
				msg.Subject = MailSubject

				Dim altPlainText As System.Net.Mail.AlternateView = _
				   System.Net.Mail.AlternateView.CreateAlternateViewFromString(MailBodyText + szTextBody, Nothing, "text/plain")
				' Only LF becomes <br /> for the HTML view; the plain-text view keeps the
				' original line breaks.
				Dim szPHMailBodyText As String = MailBodyText.Replace(vbLf, "<br />")
				Dim altHtml As System.Net.Mail.AlternateView = _
				   System.Net.Mail.AlternateView.CreateAlternateViewFromString(szPHMailBodyText + szHtmlBody, Nothing, "text/html")
				' Attach the default logo
				Dim ms As New IO.MemoryStream()
				Dim objEmail As New ReportViewerManager.IKYvb
				Dim memStreamResource As Stream = Nothing
				Try
				objEmail.PicPelveraLogo.Image.Save(ms, objEmail.PicPelveraLogo.Image.RawFormat)
				Dim byteImage As Byte() = ms.ToArray()

				memStreamResource = New IO.MemoryStream(byteImage)

				'' Add the alternative views to the email object
				msg.AlternateViews.Add(altPlainText)
				msg.AlternateViews.Add(altHtml)

				'' Add the body text as an alternative format to cater mails which are 
				'' rejecting others (especially HTML format mails)
				msg.Body = MailBodyText

				' Needs to check the ZIP Flag
				If (WithZipFile) Then
					' If zipping returns False, the unzipped export file is attached instead.
					bIsZipFile = ReportViewerManager.I2CLB.ZipFilesAndFolders(AttachmentFile, AttachmentFormatSupportFile, Me.ErrorLogFileName)
				End If
				'' Add the attachment to the email object
				If (bIsZipFile) Then
					' The Attachment constructor opens the file, so a missing file throws here
					' and is caught by the outer handler.
					attachments = New Net.Mail.Attachment(AttachmentFormatSupportFile)
				Else
					attachments = New Net.Mail.Attachment(AttachmentFile)
				End If

				msg.Attachments.Add(attachments)

				Try

					'' Create the mail object and provide it with valid SMTP
					vcSMTPClient = New System.Net.Mail.SmtpClient(szSMTPServerName)
					'' Send the email
					vcSMTPClient.Send(msg)
					SendMail_Success = True
					' Clearing and disposing the attachment releases the file handle, so the
					' caller can delete the export folder.
					msg.Attachments.Clear()
					vcSMTPClient = Nothing
					attachments.Dispose()

				Catch ef As SmtpFailedRecipientsException
					SendMail_Success = False
					ReportViewerManager.I2CLB.WriteToLogFile(ClassName, "SendEmail - SMTPException", ef.Message, Me.ErrorLogFileName, 0)
					szFailures = "Failed to deliver message to following recipients."
					For index As Integer = 0 To ef.InnerExceptions.Length - 1
						' Indicates unable to deliver to
						ReportViewerManager.I2CLB.WriteToLogFile(ClassName, "SendEmail - Failed to deliver message to " & ef.InnerExceptions(index).FailedRecipient, ef.Message, Me.ErrorLogFileName, 0)
						szFailures += ControlChars.NewLine + ef.InnerExceptions(index).FailedRecipient
					Next

				Catch ex As SmtpException
					SendMail_Success = False
					szFailures += ex.Message
					ReportViewerManager.I2CLB.WriteToLogFile(ClassName, "SendEmail - SMTPException", ex.Message, Me.ErrorLogFileName, 0)
				Catch ex As Exception
					SendMail_Success = False
					szFailures += ex.Message
					ReportViewerManager.I2CLB.WriteToLogFile(ClassName, "SendEmail", ex.Message, Me.ErrorLogFileName, 0)
				Finally
					attachments.Dispose()
					msg.Dispose()
					Dim clientDisposable As IDisposable = TryCast(vcSMTPClient, IDisposable)
					If clientDisposable IsNot Nothing Then clientDisposable.Dispose()
				End Try
				Finally
					If memStreamResource IsNot Nothing Then memStreamResource.Dispose()
					ms.Dispose()
					objEmail.Dispose()
				End Try
			Else
				szFailures += "SMTP Server name is not set. Go to Tools menu and click E-mail Settings to Enter SMTP Server name."
				ReportViewerManager.I2CLB.WriteToLogFile(ClassName, "SendEmail", "SMTP Server name is not set. Go to Tools menu and click E-mail Settings to Enter SMTP Server name.", Me.ErrorLogFileName, 0)
				SendMail_Success = False
			End If

		Catch ex As Exception
			SendMail_Success = False
			szFailures += ex.Message
			ReportViewerManager.I2CLB.WriteToLogFile(ClassName, "SendEmail", ex.Message, Me.ErrorLogFileName, 0)
		Finally
			'' Sets function's return value.
			ErrDescription = szFailures
		End Try

		' Failures were already logged in the catch blocks; this writes the combined text once
		' more.
		If Not String.IsNullOrEmpty(szFailures) Then
			ReportViewerManager.I2CLB.WriteToLogFile(ClassName, "SendEmail", szFailures, Me.ErrorLogFileName, 0)
		End If
		Return SendMail_Success
	End Function

End Class
