' Stands in for the Marlin library's DES text encryption (Marlin.Criptografia.Marlin.DESCrypt):
' DES CBC, PKCS7, UTF-8 text, Base64 output; key/iv Nothing means the built-in key.
Imports System.Security.Cryptography
Imports System.Text

Namespace Marlin.Criptografia.Marlin
    ''' <summary>
    ''' Encrypt turns UTF-8 text into Base64 DES-CBC ciphertext with PKCS7 padding, and Decrypt
    ''' reverses it; a Nothing key or IV falls back to the class's constants.
    ''' </summary>
    Public Class DESCrypt
        Private Const ChavePadrao As String = "Mnt#2026"
        Private Const VetorPadrao As String = "Evimail1"

        Public Function Encrypt(ByVal text As String, ByVal key As String, ByVal iv As String) As String
            Dim dados As Byte() = Encoding.UTF8.GetBytes(text)
            Return Convert.ToBase64String(Transformar(dados, key, iv, True))
        End Function

        Public Function Decrypt(ByVal text As String, ByVal key As String, ByVal iv As String) As String
            Return Encoding.UTF8.GetString(Transformar(Convert.FromBase64String(text), key, iv, False))
        End Function

        Private Shared Function Transformar(ByVal dados As Byte(), ByVal key As String, ByVal iv As String, ByVal cifrar As Boolean) As Byte()
            Using des As DES = DES.Create()
                des.Mode = CipherMode.CBC
                des.Padding = PaddingMode.PKCS7
                des.Key = Encoding.ASCII.GetBytes(If(key, ChavePadrao))
                des.IV = Encoding.ASCII.GetBytes(If(iv, VetorPadrao))
                Using t As ICryptoTransform = If(cifrar, des.CreateEncryptor(), des.CreateDecryptor())
                    Return t.TransformFinalBlock(dados, 0, dados.Length)
                End Using
            End Using
        End Function
    End Class
End Namespace
