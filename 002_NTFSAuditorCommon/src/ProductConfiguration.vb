' Saves one settings object to an XML file and reads it back. ConfigurationManager keeps the
' shared ProductConfig instance: Serialize writes it to NTFSAuditorConfiguration.xml under
' CommonAppDataPath, and Deserialize replaces it with what that file holds. Both methods catch
' every exception and write it to the active error log instead of throwing, so callers see only
' the resulting state of ProductConfig.
Imports Pelvera.Office.Application.Logging
Imports Pelvera.Office.Application.Text
Imports System.IO
Imports System.Xml.Serialization
Imports System.Configuration

Public Class ProductConfiguration
    ''' <summary>
    ''' The XmlElement name differs from the field name, so the file stores the value as
    ''' CommonAppDataPath; renaming the element would stop existing files from being read back.
    ''' </summary>
    <Serializable()> _
    <XmlRoot()> _
    Public Class Configuration


#Region " Properties "
        'Configuration Properties ...
        <XmlElement("CommonAppDataPath")>
        Public CommonAppPath As String

#End Region

    End Class

    ''' <summary>
    ''' ConfigurationManager Class..
    ''' </summary>
    ''' <remarks>This Class is used to serialize and deserialize the Configuration object ...</remarks>
    Public NotInheritable Class ConfigurationManager
        'Public Singleton ConfigurationManager Object ...
        Public Shared ProductConfig As Configuration = New Configuration
        ''' <summary>
        ''' Private constructor: the class is used only through its shared members.
        ''' </summary>
        Private Sub New()
        End Sub
        ''' <summary>
        ''' Serialize Configuration to Disk ...
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub Serialize()
            Dim strFileName As String = String.Empty
            Try
                If (ProductConfig IsNot Nothing) Then
                    ' The folder comes from CommonAppDataPath, not from
                    ' ProductConfig.CommonAppPath, so the saved value does not change where the
                    ' file is written.
                    strFileName = IO.Path.Combine(CommonAppDataPath, "NTFSAuditorConfiguration.xml")
                    ' IIf evaluates both modes and returns Object, hence the CType. An existing
                    ' file is truncated so a shorter document leaves no stale trailing bytes, and
                    ' a missing file is created.
                    Using fs As System.IO.FileStream = New System.IO.FileStream(strFileName, CType(IIf(IO.File.Exists(strFileName), _
                                                                                IO.FileMode.Truncate, IO.FileMode.CreateNew), IO.FileMode))
                        Dim xmlSerial As XmlSerializer = New XmlSerializer(GetType(Configuration))
                        xmlSerial.Serialize(fs, ProductConfig)
                        fs.Close()
                    End Using
                End If
            Catch ex As Exception
                ErrorLog.ActiveErrorLogWriter.WriteToLog(NameOf(ConfigurationManager), NameOf(Serialize), _
                                                        "Serializing configuration", strFileName, ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Deserialize Configuration from Disk ...
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub Deserialize()
            Dim strFileName As String = String.Empty
            Try
                ' Reset first so that when the file is missing or cannot be parsed, ProductConfig
                ' is a fresh Configuration with CommonAppPath set to Nothing rather than the
                ' earlier values.
                ProductConfig = New Configuration
                strFileName = IO.Path.Combine(CommonAppDataPath, "NTFSAuditorConfiguration.xml")
                If (IO.File.Exists(strFileName)) Then
                    Using fs As System.IO.FileStream = New System.IO.FileStream(strFileName, FileMode.Open, FileAccess.Read)
                        Dim Deserializer As XmlSerializer = Nothing
                        Try
                            'Deserialize the data into a Configuration object ...
                            Deserializer = New XmlSerializer(GetType(Configuration))
                            ' DTDs are rejected and no external resolver is used, so a file
                            ' containing a DTD throws here; that is only logged, and the default
                            ' object is left in place.
                            Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(fs, New System.Xml.XmlReaderSettings With {.DtdProcessing = System.Xml.DtdProcessing.Prohibit, .XmlResolver = Nothing})
                                ProductConfig = CType(Deserializer.Deserialize(reader), Configuration)
                            End Using
                            fs.Close()
                        Catch ex As Exception
                            ErrorLog.ActiveErrorLogWriter.WriteToLog(NameOf(ConfigurationManager), NameOf(Deserialize), _
                                                                            strFileName, ex.Message)
                        End Try
                    End Using
                End If
            Catch ex As Exception
                ' Reached when the file cannot be opened, for example when access is denied;
                ' strFileName is still empty if the failure came before Path.Combine.
                ErrorLog.ActiveErrorLogWriter.WriteToLog(NameOf(ConfigurationManager), NameOf(Deserialize), _
                                                                   strFileName, ex.Message)
            End Try
        End Sub
    End Class

End Class
