' Sustituto de genps.exe, el programa que prepara un PDF con trama para imprimirlo. Escribe
' trama\trama_<nombre del PDF> junto a sí mismo con el contenido del PDF, y termina con -1
' si no puede leerlo.
Imports System.IO

Module GenPS
    Function Main(args() As String) As Integer
        Try
            Dim datos() As Byte = File.ReadAllBytes(args(0))
            Dim trama As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "trama")
            Directory.CreateDirectory(trama)
            File.WriteAllBytes(Path.Combine(trama, "trama_" & Path.GetFileName(args(0))), datos)
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return -1
        End Try
    End Function
End Module
