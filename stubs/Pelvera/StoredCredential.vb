' Stand-in for the maker's Windows Credential Manager wrapper in
' Pelvera.Office.Application.WindowsManagement (not served by any registry; the Credential Manager
' is Windows-only): StoredCredential, StoredCredentialCache, StoredCredentialType and
' StoredCredentialPersistence. The credential store is one XML file in the user's profile,
' <ApplicationData>/Pelvera/StoredCredentials.xml, so credentials last across runs. Secrets are
' kept Base64-encoded (the callers encrypt them before saving). Written from the callers in 001,
' 002, 006 and 007.
Imports System.IO
Imports System.Security
Imports System.Xml.Linq

Namespace Pelvera.Office.Application.WindowsManagement

    Public Enum StoredCredentialType
        Generic = 1
        DomainPassword = 2
        NetPasswordLogon = 3
    End Enum

    Public Enum StoredCredentialPersistence
        Session = 1
        LocalComputer = 2
        Enterprise = 3
    End Enum

    Public Class StoredCredential
        Implements IDisposable

        Private Shared ReadOnly StoreLock As New Object()

        Public Sub New(ByVal targetName As String, ByVal type As StoredCredentialType)
            Me.TargetName = targetName
            Me.Type = type
        End Sub

        Public Sub New(ByVal targetName As String, ByVal type As StoredCredentialType, ByVal userName As String, ByVal password As SecureString, ByVal persistence As StoredCredentialPersistence, ByVal description As String)
            Me.New(targetName, type)
            Me.UserName = userName
            Me.Password = If(password Is Nothing, New SecureString(), password.Copy())
            Me.Persistence = persistence
            Me.Description = description
        End Sub

        Public ReadOnly Property TargetName As String
        Public ReadOnly Property Type As StoredCredentialType
        Public Property UserName As String = String.Empty
        Public Property Password As SecureString
        ''' <summary>
        ''' Persistence is only written to the XML file and read back, and nothing acts on it, so a
        ''' Session credential in this stub stays across logoffs and restarts, unlike the Windows
        ''' Credential Manager, which removes session-persisted credentials when the logon session
        ''' ends.
        ''' </summary>
        Public Property Persistence As StoredCredentialPersistence = StoredCredentialPersistence.LocalComputer
        Public Property Description As String = String.Empty

        ''' <summary>Reads the credential from the store; throws when it is not there.</summary>
        Public Sub Load()
            Dim element As XElement = Find(ReadStore(), TargetName, Type)
            If element Is Nothing Then Throw New InvalidOperationException("Stored credential '" & TargetName & "' was not found.")
            FillFrom(element)
        End Sub

        ''' <summary>Writes the credential to the store, replacing one with the same name and type.</summary>
        Public Sub Save()
            SyncLock StoreLock
                Dim store As XElement = ReadStore()
                Dim existing As XElement = Find(store, TargetName, Type)
                If existing IsNot Nothing Then existing.Remove()
                store.Add(New XElement("Credential",
                    New XAttribute("TargetName", TargetName),
                    New XAttribute("Type", CInt(Type)),
                    New XAttribute("UserName", If(UserName, String.Empty)),
                    New XAttribute("Persistence", CInt(Persistence)),
                    New XAttribute("Description", If(Description, String.Empty)),
                    New XAttribute("Secret", Convert.ToBase64String(System.Text.Encoding.Unicode.GetBytes(ReadSecret(Password))))))
                WriteStore(store)
            End SyncLock
        End Sub

        Public Shared Function Exists(ByVal targetName As String, ByVal type As StoredCredentialType) As Boolean
            Return Find(ReadStore(), targetName, type) IsNot Nothing
        End Function

        Public Shared Sub Delete(ByVal targetName As String, ByVal type As StoredCredentialType)
            SyncLock StoreLock
                Dim store As XElement = ReadStore()
                Dim existing As XElement = Find(store, targetName, type)
                If existing Is Nothing Then Throw New InvalidOperationException("Stored credential '" & targetName & "' was not found.")
                existing.Remove()
                WriteStore(store)
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Password IsNot Nothing Then Password.Dispose()
            Password = Nothing
        End Sub

        Friend Shared Function FromElement(ByVal element As XElement) As StoredCredential
            Dim credential As New StoredCredential(CStr(element.Attribute("TargetName")), CType(CInt(element.Attribute("Type")), StoredCredentialType))
            credential.FillFrom(element)
            Return credential
        End Function

        Private Sub FillFrom(ByVal element As XElement)
            UserName = CStr(element.Attribute("UserName"))
            Persistence = CType(CInt(element.Attribute("Persistence")), StoredCredentialPersistence)
            Description = CStr(element.Attribute("Description"))
            Password = New SecureString()
            For Each c As Char In System.Text.Encoding.Unicode.GetString(Convert.FromBase64String(CStr(element.Attribute("Secret"))))
                Password.AppendChar(c)
            Next
        End Sub

        Private Shared Function ReadSecret(ByVal secret As SecureString) As String
            If secret Is Nothing Then Return String.Empty
            Dim ptr As IntPtr = Runtime.InteropServices.Marshal.SecureStringToBSTR(secret)
            Try
                Return Runtime.InteropServices.Marshal.PtrToStringBSTR(ptr)
            Finally
                Runtime.InteropServices.Marshal.FreeBSTR(ptr)
            End Try
        End Function

        Private Shared Function Find(ByVal store As XElement, ByVal targetName As String, ByVal type As StoredCredentialType) As XElement
            Return store.Elements("Credential").FirstOrDefault(
                Function(e) String.Equals(CStr(e.Attribute("TargetName")), targetName, StringComparison.OrdinalIgnoreCase) AndAlso CInt(e.Attribute("Type")) = CInt(type))
        End Function

        Friend Shared ReadOnly Property StorePath() As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Pelvera", "StoredCredentials.xml")
            End Get
        End Property

        Friend Shared Function ReadStore() As XElement
            SyncLock StoreLock
                If File.Exists(StorePath) Then Return XElement.Load(StorePath)
                Return New XElement("StoredCredentials")
            End SyncLock
        End Function

        Private Shared Sub WriteStore(ByVal store As XElement)
            Directory.CreateDirectory(Path.GetDirectoryName(StorePath))
            store.Save(StorePath)
        End Sub
    End Class

    ''' <summary>The stored credentials whose target name matches a filter ("*" and "?" wildcards).</summary>
    Public Class StoredCredentialCache
        Implements IEnumerable(Of StoredCredential), IDisposable

        Private ReadOnly _credentials As New List(Of StoredCredential)

        Public Sub New(ByVal filter As String)
            For Each element As XElement In StoredCredential.ReadStore().Elements("Credential")
                If CStr(element.Attribute("TargetName")).ToUpperInvariant() Like If(filter, "*").ToUpperInvariant() Then
                    _credentials.Add(StoredCredential.FromElement(element))
                End If
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of StoredCredential) Implements IEnumerable(Of StoredCredential).GetEnumerator
            Return _credentials.GetEnumerator()
        End Function

        Private Function GetEnumeratorObject() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _credentials.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each credential As StoredCredential In _credentials
                credential.Dispose()
            Next
            _credentials.Clear()
        End Sub
    End Class

End Namespace
