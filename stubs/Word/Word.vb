' Sustituto de Microsoft Word (Microsoft.Office.Interop.Word), que no hay en este equipo.
' Solo tiene los miembros que llama RenmeVex; la exportación a PDF la hace LibreOffice
' (soffice --headless --convert-to pdf).
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Word
    Public Enum WdPaperSize
        wdPaperA4 = 7
    End Enum

    Public Enum WdExportFormat
        wdExportFormatPDF = 17
    End Enum

    <ComVisible(True), ProgId("Word.Application")>
    Public Class Application
        Public ReadOnly Property Documents As New Documents

        ''' <summary>
        ''' Empty here; Word's Quit closes the application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Documents
        Public Function Open(FileName As Object) As Document
            Return New Document(CStr(FileName))
        End Function
    End Class

    Public Class PageSetup
        Public Property PaperSize As WdPaperSize
    End Class

    Public Class Document
        Private ReadOnly ruta As String

        Friend Sub New(fichero As String)
            ruta = Local(fichero)
            If Not IO.File.Exists(ruta) Then Throw New COMException("No se encuentra el documento " & fichero)
        End Sub

        Public ReadOnly Property PageSetup As New PageSetup

        ''' <summary>Las rutas con "\" se pasan a LibreOffice con el separador de este sistema.</summary>
        Private Shared Function Local(ruta As String) As String
            Return ruta.Replace("\"c, Path.DirectorySeparatorChar)
        End Function

        ''' <summary>
        ''' ExportFormat is ignored: this stub always makes a PDF through LibreOffice, whereas Word
        ''' exports the format asked for, PDF or XPS.
        ''' </summary>
        Public Sub ExportAsFixedFormat(OutputFileName As String, ExportFormat As WdExportFormat)
            Dim destino As String = Local(OutputFileName)
            Dim carpeta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
            Directory.CreateDirectory(carpeta)
            Try
                Dim inicio As New ProcessStartInfo("soffice", "--headless --convert-to pdf --outdir """ & carpeta & """ """ & ruta & """")
                inicio.UseShellExecute = False
                Using proceso As Process = Process.Start(inicio)
                    proceso.WaitForExit()
                End Using
                Dim pdf As String = Path.Combine(carpeta, Path.GetFileNameWithoutExtension(ruta) & ".pdf")
                If Not IO.File.Exists(pdf) Then Throw New COMException("LibreOffice no generó " & OutputFileName)
                IO.File.Copy(pdf, destino, True)
            Finally
                Directory.Delete(carpeta, True)
            End Try
        End Sub

        ''' <summary>
        ''' Empty here, unlike Word, where Close closes the document.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class
End Namespace
