' Sustituto de XCrypt, que no se puede obtener aquí. Cifra de verdad con AES-256: la clave
' es el SHA-256 del texto Key y el vector inicial, aleatorio, va delante del cifrado en Base64.
Imports System.Security.Cryptography
Imports System.Text

Namespace Global.XCrypt
    Public Class XCryptEngine
        Public Enum AlgorithmType
            AES256
        End Enum

        Public Property Key As String

        Public Sub InitializeEngine(algoritmo As AlgorithmType)
        End Sub

        Private Function Motor() As Aes
            Dim aes As Aes = Aes.Create()
            aes.KeySize = 256
            Using sha As SHA256 = SHA256.Create()
                aes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(Key))
            End Using
            Return aes
        End Function

        Public Function Encrypt(texto As String) As String
            Using aes As Aes = Motor()
                Dim datos() As Byte = Encoding.UTF8.GetBytes(texto)
                Dim cifrado() As Byte = aes.CreateEncryptor().TransformFinalBlock(datos, 0, datos.Length)
                Return Convert.ToBase64String(aes.IV.Concat(cifrado).ToArray())
            End Using
        End Function

        Public Function Decrypt(texto As String) As String
            Dim datos() As Byte = Convert.FromBase64String(texto)
            Using aes As Aes = Motor()
                aes.IV = datos.Take(16).ToArray()
                Return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(datos, 16, datos.Length - 16))
            End Using
        End Function
    End Class
End Namespace
