' Stand-in for the maker's error log in Pelvera.Office.Application.Logging (not served by any
' registry): ErrorLog.CreateErrorLogWriter / ActiveErrorLogWriter / CloseErrorLogWriter and the
' text writer, which appends one line per call to <ErrorLogPath>\<ProductName>ErrorLog.txt.
' Written from the callers in 002 and 007.
Imports System.IO

Namespace Pelvera.Office.Application.Logging

    Public Enum LogFileType
        Text
    End Enum

    Public Interface IErrorLogWriter
        Property ProductName As String
        Property ProductLongName As String
        Property ProductVersion As String
        Property ErrorLogPath As String
        ''' <summary>Appends a line: time, module, procedure and the details, tab separated.</summary>
        Sub WriteToLog(ByVal moduleName As String, ByVal procedureName As String, ByVal ParamArray details() As String)
        ''' <summary>Appends the exception's message and stack trace.</summary>
        Sub WriteToLog(ByVal moduleName As String, ByVal procedureName As String, ByVal exception As Exception)
    End Interface

    Public NotInheritable Class ErrorLog

        Private Shared _active As IErrorLogWriter

        Private Sub New()
        End Sub

        ''' <summary>Creates a writer and makes it the active one.</summary>
        Public Shared Function CreateErrorLogWriter(ByVal fileType As LogFileType) As IErrorLogWriter
            _active = New TextErrorLogWriter()
            Return _active
        End Function

        ''' <summary>
        ''' The writer last created; a program that created none logs under its own name in its
        ''' own folder.
        ''' </summary>
        Public Shared ReadOnly Property ActiveErrorLogWriter() As IErrorLogWriter
            Get
                If _active Is Nothing Then
                    Dim writer As New TextErrorLogWriter()
                    writer.ProductName = AppDomain.CurrentDomain.FriendlyName.Replace(".exe", "")
                    writer.ErrorLogPath = AppDomain.CurrentDomain.BaseDirectory
                    _active = writer
                End If
                Return _active
            End Get
        End Property

        Public Shared Sub CloseErrorLogWriter(ByVal writer As IErrorLogWriter)
            If writer Is _active Then _active = Nothing
        End Sub

        Private Class TextErrorLogWriter
            Implements IErrorLogWriter

            Public Property ProductName As String = String.Empty Implements IErrorLogWriter.ProductName
            Public Property ProductLongName As String = String.Empty Implements IErrorLogWriter.ProductLongName
            Public Property ProductVersion As String = String.Empty Implements IErrorLogWriter.ProductVersion
            Public Property ErrorLogPath As String = String.Empty Implements IErrorLogWriter.ErrorLogPath

            Public Sub WriteToLog(ByVal moduleName As String, ByVal procedureName As String, ByVal ParamArray details() As String) Implements IErrorLogWriter.WriteToLog
                Dim parts As New List(Of String) From {DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), moduleName, procedureName}
                If details IsNot Nothing Then parts.AddRange(details)
                Try
                    If Not String.IsNullOrEmpty(ErrorLogPath) Then Directory.CreateDirectory(ErrorLogPath)
                    SyncLock Me
                        File.AppendAllText(Path.Combine(ErrorLogPath, ProductName & "ErrorLog.txt"), String.Join(vbTab, parts) & Environment.NewLine)
                    End SyncLock
                Catch ex As IOException
                    ' A log that cannot be written must not break the caller's error path.
                Catch ex As UnauthorizedAccessException
                End Try
            End Sub

            Public Sub WriteToLog(ByVal moduleName As String, ByVal procedureName As String, ByVal exception As Exception) Implements IErrorLogWriter.WriteToLog
                WriteToLog(moduleName, procedureName, exception.Message, exception.StackTrace)
            End Sub
        End Class
    End Class

End Namespace
