Imports System.Security.Cryptography
Imports System.Text

Namespace Encryption
    ''' <summary>
    ''' Two-way encryption of short payment values (card number, expiry, bank numbers) with
    ''' Triple DES and a 192-bit key. The result is Base64 text, so it can be stored with the
    ''' transaction XML.
    ''' </summary>
    Public NotInheritable Class Encryptor
        Private Const KeyPhrase As String = "Eltelix.Web.Content.Common.Encryption.Encryptor"

        Private Sub New()
        End Sub

        Public Shared Function Encrypt192(ByVal plainText As String) As String
            If String.IsNullOrEmpty(plainText) Then Return plainText
            Using des = CreateAlgorithm(), encryptor = des.CreateEncryptor()
                Dim data = Encoding.UTF8.GetBytes(plainText)
                Return Convert.ToBase64String(encryptor.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        ''' <summary>Reverses Encrypt192; text that is not its output throws.</summary>
        Public Shared Function Decrypt192(ByVal encryptedText As String) As String
            If String.IsNullOrEmpty(encryptedText) Then Return encryptedText
            Using des = CreateAlgorithm(), decryptor = des.CreateDecryptor()
                Dim data = Convert.FromBase64String(encryptedText)
                Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        Private Shared Function CreateAlgorithm() As TripleDES
            Dim des = TripleDES.Create()
            Using sha = SHA256.Create()
                Dim hash = sha.ComputeHash(Encoding.UTF8.GetBytes(KeyPhrase))
                des.Key = hash.Take(24).ToArray()
                des.IV = hash.Skip(24).Take(8).ToArray()
            End Using
            Return des
        End Function
    End Class
End Namespace
