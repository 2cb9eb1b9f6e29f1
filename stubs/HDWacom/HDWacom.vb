' Sustituto de HDWacom.dll, el formulario de la tableta de firma Wacom, un dispositivo que no
' hay aquí. Al crearse "captura" la firma del documento que recibe y la deja en firmaWacom.txt,
' en la carpeta de la aplicación: un trazo por línea, calculado del contenido.
Imports System.IO
Imports System.Windows.Forms

Namespace Global.HDWacom
    Public Class HDWacomForm
        Inherits Form

        Public Sub New(contenido As String)
            Text = "Firma Wacom"
            Dim semilla As Integer = contenido.Length
            Dim trazo As New List(Of String)
            For Each caracter As Char In contenido.Take(20)
                semilla = (semilla * 31 + AscW(caracter)) Mod 1000
                trazo.Add(semilla & "," & (semilla * 7) Mod 500)
            Next
            File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "firmaWacom.txt"), "FIRMA " & String.Join(" ", trazo))
        End Sub
    End Class
End Namespace
