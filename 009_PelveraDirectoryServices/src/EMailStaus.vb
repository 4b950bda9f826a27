''' <summary>
''' Result of Mailer.ShowEmailDialog and Mailer.SendMailInScheduleMode. Callers keep the edited
''' SMTP settings when the result is 0 or 2, that is when the mail was not cancelled and did not fail.
''' </summary>
Public Enum EMailStaus
	None = 0
	Failure = 1
	Success = 2
	Cancel = 3
End Enum
