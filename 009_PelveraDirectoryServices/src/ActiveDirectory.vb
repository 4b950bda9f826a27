Imports System.DirectoryServices
Imports ReportViewerManager = Pelvera.ReportViewer.Manager

''' <summary>
''' Looks up the accounts of the current domain over LDAP: the display name of each name typed in
''' a recipients box, and the e-mail address of one name. Errors are written to the log file.
''' </summary>
Public Class ActiveDirectory

	Private Const ClassName As String = " Pelvera.DirectoryServices.ActiveDirectory"
	Private ProductLongName As String
	Private ProductShortName As String
	Private ErrorLogFileName As String

	Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ErrorLogFileName As String)
		Me.ProductLongName = ProductLongName
		Me.ProductShortName = ProductShortName
		Me.ErrorLogFileName = ErrorLogFileName
	End Sub

	''' <summary>
	''' Replaces each ";"-separated name in the box by the display name of the account it names;
	''' a name that no account has is kept as typed and shown in red.
	''' </summary>
	Public Sub GetDisplayNames(ByVal NamesTextBox As System.Windows.Forms.RichTextBox)
		Try
			Dim Names As New List(Of String)
			Dim Unresolved As New List(Of String)
			For Each Name As String In NamesTextBox.Text.Split(";"c)
				Name = Name.Trim()
				If Not String.IsNullOrEmpty(Name) Then
					Dim Account As SearchResult = FindAccount(Name)
					If Account IsNot Nothing AndAlso Account.Properties("displayName").Count > 0 Then
						Names.Add(CStr(Account.Properties("displayName")(0)))
					Else
						Names.Add(Name)
						If Account Is Nothing Then Unresolved.Add(Name)
					End If
				End If
			Next
			NamesTextBox.Text = String.Join("; ", Names)
			For Each Name As String In Unresolved
				NamesTextBox.Select(NamesTextBox.Text.IndexOf(Name), Name.Length)
				NamesTextBox.SelectionColor = System.Drawing.Color.Red
			Next
			NamesTextBox.Select(NamesTextBox.TextLength, 0)
		Catch ex As Exception
			ReportViewerManager.I2CLB.WriteToLogFile(ActiveDirectory.ClassName, "GetDisplayNames", ex.Message, Me.ErrorLogFileName, 0)
		End Try
	End Sub

	''' <summary>
	''' Sets EMailAddress to the mail of the account named Name (its display name, common name,
	''' logon name or mail); it stays unchanged when no account with a mail is found.
	''' </summary>
	Public Sub GetEMailAddressForADObjects(ByVal Name As String, ByRef EMailAddress As String)
		Try
			Dim Account As SearchResult = FindAccount(Name.Trim())
			If Account IsNot Nothing AndAlso Account.Properties("mail").Count > 0 Then
				EMailAddress = CStr(Account.Properties("mail")(0))
			End If
		Catch ex As Exception
			ReportViewerManager.I2CLB.WriteToLogFile(ActiveDirectory.ClassName, "GetEMailAddressForADObjects", ex.Message, Me.ErrorLogFileName, 0)
		End Try
	End Sub

	Private Function FindAccount(ByVal Name As String) As SearchResult
		Dim RootDSE As New DirectoryEntry("LDAP://RootDSE")
		Dim NamingContext As String = CStr(RootDSE.Properties("defaultNamingContext").Value)
		Dim Searcher As New DirectorySearcher(New DirectoryEntry("LDAP://" & NamingContext))
		Dim Value As String = EscapeFilterValue(Name)
		Searcher.Filter = "(&(|(objectClass=user)(objectClass=group)(objectClass=contact))(|(displayName=" & Value & ")(cn=" & Value & ")(sAMAccountName=" & Value & ")(mail=" & Value & ")))"
		Searcher.PropertiesToLoad.Add("displayName")
		Searcher.PropertiesToLoad.Add("mail")
		Return Searcher.FindOne()
	End Function

	' An LDAP filter value escapes \ * ( ) and NUL (RFC 4515).
	Private Shared Function EscapeFilterValue(ByVal Value As String) As String
		Return Value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
	End Function

End Class
