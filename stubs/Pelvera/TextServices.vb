' Stand-in for the maker's text helpers in Pelvera.Office.Application.Text (not served by any
' registry): Cryptographer (Rijndael encryption over .NET's RijndaelManaged, key derived with
' PBKDF2 from pass phrase and salt, Base64 text out) and StringFormat.Quotes. Written from the
' callers in 002, 006 and 007.
Imports System.IO
Imports System.Security.Cryptography

Namespace Pelvera.Office.Application.Text

    Public NotInheritable Class Cryptographer

        Private Sub New()
        End Sub

        Public Shared Function RijndaelEncrypt(ByVal plainText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
            Dim plainBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(plainText)
            Using algorithm As RijndaelManaged = CreateAlgorithm(passPhrase, saltValue, passwordIterations, initVector, keySize),
                  encryptor As ICryptoTransform = algorithm.CreateEncryptor()
                Return Convert.ToBase64String(encryptor.TransformFinalBlock(plainBytes, 0, plainBytes.Length))
            End Using
        End Function

        Public Shared Function RijndaelDecrypt(ByVal cipherText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
            Dim cipherBytes As Byte() = Convert.FromBase64String(cipherText)
            Using algorithm As RijndaelManaged = CreateAlgorithm(passPhrase, saltValue, passwordIterations, initVector, keySize),
                  decryptor As ICryptoTransform = algorithm.CreateDecryptor()
                Return System.Text.Encoding.UTF8.GetString(decryptor.TransformFinalBlock(cipherBytes, 0, cipherBytes.Length))
            End Using
        End Function

        ''' <summary>AES block (128 bits), key of keySize bits; the init vector text is fitted to 16 bytes.</summary>
        Private Shared Function CreateAlgorithm(ByVal passPhrase As String, ByVal saltValue As String, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As RijndaelManaged
            Dim algorithm As New RijndaelManaged()
            algorithm.Mode = CipherMode.CBC
            algorithm.Padding = PaddingMode.PKCS7
            Using derived As New Rfc2898DeriveBytes(passPhrase, System.Text.Encoding.ASCII.GetBytes(saltValue.PadRight(8, "."c)), Math.Max(passwordIterations, 1))
                algorithm.Key = derived.GetBytes(keySize \ 8)
            End Using
            Dim iv(15) As Byte
            Dim ivBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(initVector)
            Array.Copy(ivBytes, iv, Math.Min(ivBytes.Length, iv.Length))
            algorithm.IV = iv
            Return algorithm
        End Function
    End Class

    Public NotInheritable Class StringFormat

        Private Sub New()
        End Sub

        ''' <summary>Wraps the text in single quotes, doubling the quotes inside (SQL literal).</summary>
        Public Shared Function Quotes(ByVal value As String) As String
            Return "'" & If(value, String.Empty).Replace("'", "''") & "'"
        End Function
    End Class

End Namespace
