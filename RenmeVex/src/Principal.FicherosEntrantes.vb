Imports Anoto.Live.InkConverter
Imports System.Xml
Imports SignLib
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Drawing.Printing
Imports System.Text

Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs for each file created in the watched folder. It waits until the file can be read and
    ''' may restart the application when the grid has grown too large. It then handles the file
    ''' according to its lowercased extension. A Word file that converts successfully is replaced in
    ''' ficheroEntrante by its PDF, so the PDF block further down handles it in the same call. Any
    ''' exception that no inner Try catches ends in the outer Catch, where it is only logged.
    ''' </summary>
    Private Sub FSWSplit_Created(sender As Object, e As System.IO.FileSystemEventArgs) Handles FSWSplit.Created
        Try
            ' Called first on every event, before the new file is even checked; pgcOK is the same
            ' folder that MoverAOK and lanzarimprimirPDF write into.
            BorrarPGCsViejos("pgcOK")
            EscribirLogFicheros("FSWSplit_Created", "Inicio " & e.FullPath)
            ' FicheroDescargado is polled once a second. The counter reaches 6 after the sixth
            ' failed wait, which makes 6 > 5 true, so after roughly six seconds the event is
            ' dropped and the file is left untouched in the folder.
            Dim intentosLectura = 0
            While Not FicheroDescargado(e.FullPath)
                Threading.Thread.Sleep(1000)
                intentosLectura = intentosLectura + 1
                If intentosLectura > 5 Then
                    EscribirLogFicheros("FSWSplit_Created", "Fichero imposible de leer, puede que otro proceso lo esté usando " & e.FullPath)
                    Exit Sub
                End If
            End While

            EscribirLogFicheros("FSWSplit_Created", "Fichero Descargado ")

            ' txtLimpiar holds a row limit and is compared with dgv.RowCount through VB's implicit
            ' string-to-number conversion. For example, a limit of "50" with 51 rows clears the
            ' table, restarts the application and exits with code 1. The file that triggered the
            ' event is then not processed by this instance.
            If Not String.Compare(txtLimpiar.Text, String.Empty) = 0 Then
                If dgv.RowCount > txtLimpiar.Text Then
                    BorrarDT()
                    Application.Restart()
                    ' Application.Restart launches a new instance, and Environment.Exit ends this
                    ' process at once, so none of the code after this line runs.
                    System.Environment.Exit(1)
                End If
            End If

            Dim ficheroPdfConvertido As String = String.Empty
            Dim ficheroEntrante As New System.IO.FileInfo(e.FullPath)

            ' The extension is lowercased before each comparison, so ".DOCX", ".Doc" and ".RTF"
            ' all take this path.
            If String.Compare(ficheroEntrante.Extension.ToLower(), ".docx") = 0 _
            Or String.Compare(ficheroEntrante.Extension.ToLower(), ".doc") = 0 _
            Or String.Compare(ficheroEntrante.Extension.ToLower(), ".rtf") = 0 Then
                ' A file whose name starts with "~$" is only logged. Its extension is still a Word
                ' extension, so none of the later blocks match it either.
                If ficheroEntrante.Name.StartsWith("~$") Then
                    'Posible fichero temporal de word
                    EscribirLogFicheros("FICHERO TEMPORAL DETECTADO, SERÁ IGNORADO", e.FullPath)
                Else
                    EscribirLogFicheros("FICHERO WORD DETECTADO", e.FullPath)
                    ' The PDF path is built by replacing the extension text inside the name, so
                    ' "informe.docx" becomes "informe.pdf" in the same directory.
                    ficheroPdfConvertido = ficheroEntrante.DirectoryName & "\" & ficheroEntrante.Name.Replace(ficheroEntrante.Extension, ".pdf")

                    'Convertir en pdf
                    Try
                        ' Success is judged only by whether the expected PDF exists afterwards,
                        ' not by anything WordToPdf returns.
                        WordToPdf(ficheroEntrante.FullName, ficheroPdfConvertido)

                        'Si el fichero fue convertido, lo borramos
                        If File.Exists(ficheroPdfConvertido) Then
                            EscribirLogFicheros("FICHERO PDF CONVERTIDO", ficheroPdfConvertido)
                            File.Delete(e.FullPath)
                            ' Pointing ficheroEntrante at the converted PDF is what lets the .pdf
                            ' block below pick it up within this same call.
                            ficheroEntrante = New System.IO.FileInfo(ficheroPdfConvertido)
                        Else
                            ' When no PDF appears, the Word file stays in the folder, and because
                            ' ficheroEntrante is unchanged no later block handles it.
                            EscribirLogFicheros("NO SE PUDO CONVERTIR A PDF, NO BORRAMOS WORD", "")
                        End If

                    Catch ex As Exception
                        ' A conversion exception is only logged. ficheroEntrante still refers to
                        ' the Word file, so the PDF block is skipped.
                        EscribirLogFicheros("ERROR CONVIRTIENDO PDF", "ERROR CONVIRTIENDO PDF")
                    End Try
                End If
            End If

            ' The PDF block works in two modes, chosen by txtURLImpresion. A value starting with
            ' "http" queues the file for the web upload in lanzarimprimirPDF. Any other value is
            ' run as an executable, once per file.
            If String.Compare(ficheroEntrante.Extension.ToLower(), ".pdf") = 0 Then
                EscribirLogFicheros("FICHERO PDF DETECTADO ", ficheroEntrante.FullName)

                If txtURLImpresion.Text.StartsWith("http") Then
                    ' miColaPDF is shared with lanzarimprimirPDF, and buclePDF is True while a
                    ' print cycle is running. Only a file that arrives while the flag is False
                    ' starts a cycle here; lanzarimprimirPDF takes one file per call and sets the
                    ' flag back to False only when it finds the queue empty.
                    miColaPDF.Enqueue(ficheroEntrante.FullName)
                    EscribirLogFicheros("FICHERO PDF EN COLA ", ficheroEntrante.FullName)
                    If Not buclePDF Then
                        lanzarimprimirPDF()
                    End If
                Else

                    'Como el nombre del exe que imprime los pdfs es fijo, podemos lanzar un proceso nuevo para imprimir un pdf sin que afecte a las demás impresiones
                    Dim PSImprimirPDF As New Process()
                    PSImprimirPDF.StartInfo.UseShellExecute = False
                    PSImprimirPDF.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    PSImprimirPDF.StartInfo.FileName = txtURLImpresion.Text
                    ' The path is wrapped in quotes so that a path containing spaces reaches the
                    ' program as a single argument.
                    PSImprimirPDF.StartInfo.Arguments = """" & e.FullPath & """"
                    PSImprimirPDF.StartInfo.RedirectStandardError = False
                    PSImprimirPDF.StartInfo.RedirectStandardOutput = False
                    PSImprimirPDF.StartInfo.UseShellExecute = False
                    PSImprimirPDF.StartInfo.CreateNoWindow = True
                    PSImprimirPDF.StartInfo.Verb = "runas"
                    PSImprimirPDF.Start()
                    lblProgreso.Text = "Arrancando Impresión"
                    ' Blocks the handler until the external program ends. Each second the label is
                    ' updated from Responding, and WaitForExit(1000) returns True once the process
                    ' has exited, which ends the loop.
                    Do
                        If Not PSImprimirPDF.HasExited Then
                            PSImprimirPDF.Refresh()
                            If PSImprimirPDF.Responding Then
                                lblProgreso.Text = "Imprimiendo"
                            Else
                                lblProgreso.Text = "Impresión no responde"
                            End If
                        End If
                    Loop Until PSImprimirPDF.WaitForExit(1000)

                    'Si el código de salida es -1 hubo una excepción en el proceso del genps, el resto de codigos de salida los definiremos nosotros (0 si no hubo ningún problema)
                    If PSImprimirPDF.ExitCode = -1 Then
                        ' An exit code of -1 only shows a message box. The original PDF is not
                        ' moved or deleted in that case.
                        PSImprimirPDF.Close()
                        MsgBox("Error en la generación del fichero con trama")
                    Else
                        ' The trama path comes from swapping "genps.exe" in the executable path
                        ' (case-sensitive). For example, "C:\app\genps.exe" with "doc.pdf" gives
                        ' "C:\app\\trama\trama_doc.pdf". If the text does not contain "genps.exe",
                        ' Replace changes nothing and the check below tests the executable itself.
                        PSImprimirPDF.Close()

                        'Definimos el nombre del fichero que debe ser generado por el genps que lanzado anteriormente
                        Dim ficheroTrama As String = txtURLImpresion.Text.Replace("genps.exe", "\trama\trama_" & ficheroEntrante.Name)

                        'Si el fichero con trama existe, no hemos tenido problemas con el genps, lo imprimimos
                        If File.Exists(ficheroTrama) Then
                            lblProgreso.Text = "Fichero con trama generado"
                            ' The generated trama file is what gets printed; the incoming PDF is
                            ' only moved into pgcOK afterwards.
                            impresion(ficheroTrama, 0, 0)
                            ' The loop ends as soon as MoverAOK has moved the file, or once the
                            ' file no longer exists. MoverAOK itself deletes the source after an
                            ' IOException, so a failed move normally ends the loop on the next
                            ' File.Exists check.
                            While Not MoverAOK(e.FullPath) And System.IO.File.Exists(e.FullPath)
                                Threading.Thread.Sleep(1000)
                            End While
                        Else
                            MsgBox("ERROR GENPS: Fichero con trama no generado")
                        End If

                        'Borramos el documento original
                        Try
                            ' When the trama file was generated, the source has normally been
                            ' moved already; File.Delete does not throw for a missing file. When
                            ' it was not generated, this call is what removes the source PDF. Any
                            ' error here is swallowed.
                            File.Delete(e.FullPath)
                        Catch ex As Exception
                        End Try
                    End If

                End If

            End If

            ' A text file is posted through the embedded browser: its raw bytes become the request
            ' body, and the query string carries txt=1 and the workstation id from settings.
            If String.Compare(ficheroEntrante.Extension.ToLower(), ".txt") = 0 Then
                WebBrowser1.Navigate(My.Settings.URLImpresion _
                                     & "?txt=1" _
                                     & "&idpuesto=" & My.Settings.IDPuesto, "", File.ReadAllBytes(e.FullPath), "Content-Type: multipart/form-data")
                While Not MoverAOK(e.FullPath) And System.IO.File.Exists(e.FullPath)
                    Threading.Thread.Sleep(1000)
                End While
                ' After the move loop the file is usually gone, and File.Delete does nothing for a
                ' missing path. Any exception here goes to the outer Catch.
                File.Delete(e.FullPath)
            End If

            If String.Compare(ficheroEntrante.Extension.ToLower(), ".wacom") = 0 Then
                EscribirLogFicheros("FICHERO WACOM DETECTADO", e.FullPath)
                ' Inserts the current tick count before the extension so each capture gets a
                ' unique name. For example, "Firma.WACOM" becomes "firma" + ticks + ".wacom", all
                ' in lowercase because the name is lowercased first.
                Dim nuevoNombreOrigen As String = Path.Combine(ficheroEntrante.DirectoryName, ficheroEntrante.Name.ToLower().Replace(".wacom", Date.Now.Ticks & ".wacom"))
                System.IO.File.Move(e.FullPath, nuevoNombreOrigen)

                ' Called with the renamed path, which is also the path every later Wacom step
                ' uses.
                ActualizarFormularioEnviando(nuevoNombreOrigen)

                ' The signature form is loaded by reflection from HDWacom.dll in the application
                ' folder. If the DLL or the type is missing, the exception reaches the outer
                ' Catch.
                Dim assembly = System.Reflection.Assembly.LoadFile(PathAplicacion & "HDWacom.dll")

                'Sacamos el tipo TForm1(La clase del formulario)
                Dim type As Type = assembly.GetType("HDWacom.HDWacomForm")

                Dim contenidoFicheroWacom As String = My.Computer.FileSystem.ReadAllText(nuevoNombreOrigen)
                Dim formWacom As Form

                ' Everything after this point uses the file text read above and the firmaWacom.txt
                ' file in the application folder.
                EscribirLogFicheros("LANZANDO FIRMA WACOM", "")

                'Con esto obtenemos un objeto de tipo Form(El formulario perteneciente a la dll)
                Try
                    ' Removing any leftover firmaWacom.txt means the existence check below can
                    ' only see a file written while this form was being created. A failed delete
                    ' is ignored.
                    File.Delete(PathAplicacion & "firmaWacom.txt")
                Catch ex As Exception
                End Try

                ' CreateInstance picks the constructor that takes one String, namely the content
                ' of the .wacom file. Nothing here shows the form or waits for it; the next step
                ' only checks whether firmaWacom.txt exists once the constructor has returned.
                formWacom = Activator.CreateInstance(type, contenidoFicheroWacom)

                'Incluimos el ficheroTrazos en nuevoNombreOrigen y obtenemos el nombre del nuevo fichero
                Try
                    If File.Exists(PathAplicacion & "firmaWacom.txt") Then
                        ' crearFicheroWacom joins the renamed .wacom file with the captured
                        ' strokes, moves or deletes the source, and returns the new .twacom path,
                        ' which is then posted by enviarWacom. The Boolean result of the send is
                        ' not used here.
                        Dim ficheroTrazos As String = crearFicheroWacom(nuevoNombreOrigen, PathAplicacion & "firmaWacom.txt")
                        enviarWacom(ficheroTrazos)
                    End If
                Catch ex As Exception
                    ' Exceptions from building or sending the file are logged with an empty title
                    ' and do not stop the handler.
                    EscribirLogFicheros("", ex.Message)
                End Try
            End If

            If String.Compare(ficheroEntrante.Extension.ToLower(), ".stf2cifrado") = 0 Then
                Try
                    ' The file is only queued here, and productor is called straight away. Queue
                    ' errors are logged together with the file name.
                    miCola.Enqueue(ficheroEntrante.FullName)
                    EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt") & " " & ficheroEntrante.FullName, "FICHERO EN COLA PARA SER ENVIADO")

                    productor()

                Catch ex As Exception
                    EscribirLogFicheros("STF2 procesado incorrectamente " & ficheroEntrante.FullName, ex.Message)
                End Try
            End If

            If String.Compare(ficheroEntrante.Extension.ToLower(), ".stf2") = 0 Then
                ' When the VisorTrazos setting is non-empty, the STF2 file goes to that external
                ' program. Otherwise it is converted locally into a PGC file.
                If Not String.Compare(My.Settings.VisorTrazos, String.Empty) = 0 Then

                    Dim PSVisorTrazos As New Process()
                    PSVisorTrazos.StartInfo.UseShellExecute = False
                    PSVisorTrazos.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    PSVisorTrazos.StartInfo.FileName = My.Settings.VisorTrazos
                    PSVisorTrazos.StartInfo.Arguments = """" & e.FullPath & """"
                    PSVisorTrazos.StartInfo.RedirectStandardError = False
                    PSVisorTrazos.StartInfo.RedirectStandardOutput = False
                    PSVisorTrazos.StartInfo.UseShellExecute = False
                    PSVisorTrazos.StartInfo.CreateNoWindow = True
                    PSVisorTrazos.StartInfo.Verb = "runas"
                    PSVisorTrazos.Start()
                    lblProgreso.Text = "Enviando firma"
                    ' The external program is not waited on. After a fixed one-second pause the
                    ' file is moved away from the path that was passed to it.
                    Threading.Thread.Sleep(1000)
                    lblProgreso.Text = "Firma enviada"

                    While Not MoverAOK(e.FullPath) And System.IO.File.Exists(e.FullPath)
                        Threading.Thread.Sleep(1000)
                    End While
                    Try
                        File.Delete(e.FullPath)
                    Catch ex As Exception

                    End Try

                    ' Close only frees this Process object; the external program keeps running.
                    PSVisorTrazos.Close()
                Else
                    ' BloqueoSTF2 lets only one STF-to-PGC conversion run at a time across
                    ' overlapping handler calls.
                    SyncLock BloqueoSTF2
                        ' File.Open with only a FileMode opens the file for read/write with no
                        ' sharing, so another process holding it open makes this throw, and the
                        ' outer Catch logs it.
                        Using stf2 As System.IO.FileStream = File.Open(ficheroEntrante.FullName, IO.FileMode.Open)
                            ' Converts every stroke, with the pen model given by name, into an
                            ' in-memory PGC stream. A zero length means the STF file contained no
                            ' strokes.
                            Dim ms As System.IO.MemoryStream = Anoto.Live.InkConverter.InkConverter.ConvertStfToPgc11(stf2, Anoto.Live.Ink.ConversionOptions.ConvertAllStrokes, "Anoto Live Pen 2")

                            If ms.Length = 0 Then
                                EscribirLogFicheros("FSWSplit_Created", " Conversión a PGC No strokes en el fichero stf file")
                            Else
                                ' The output name replaces the extension with "converted.pgc", so
                                ' "firma.stf2" becomes "firmaconverted.pgc" in the same folder.
                                ' The source .stf2 file is left in place.
                                Dim fs2 As New System.IO.FileStream(ficheroEntrante.FullName.Replace(ficheroEntrante.Extension, "converted.pgc"), IO.FileMode.Create)
                                'move to BOF to enable copy of the bytes from Start of the stream:
                                ms.Position = 0
                                ms.CopyTo(fs2)
                                EscribirLogFicheros("FSWSplit_Created", "Conversión a pgc realizada " & ficheroEntrante.FullName.Replace(ficheroEntrante.Extension, "converted.pgc"))
                                'close the memorystream:
                                stf2.Close()
                                fs2.Close()
                                ms.Close()
                            End If
                        End Using
                    End SyncLock
                End If
            End If

            ' The choice between splitting and the external viewer depends on the checkbox here,
            ' whereas the .stf2 block tests the setting. Either way, the program launched is
            ' My.Settings.VisorTrazos.
            If String.Compare(ficheroEntrante.Extension.ToLower(), ".pgc") = 0 Then
                If (chkVisorTrazos.Checked = False) Then
                    ' The file is passed by its event path, and no move or delete follows in this
                    ' method.
                    SplitPGC(e.FullPath)
                Else
                    'Como el nombre del exe que muestra los trazos es fijo, podemos lanzar un proceso nuevo para cada visualización de firma sin que afecte a las demás
                    Dim PSVisorTrazos As New Process()
                    PSVisorTrazos.StartInfo.UseShellExecute = False
                    PSVisorTrazos.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    PSVisorTrazos.StartInfo.FileName = My.Settings.VisorTrazos
                    PSVisorTrazos.StartInfo.Arguments = """" & e.FullPath & """"
                    PSVisorTrazos.StartInfo.RedirectStandardError = False
                    PSVisorTrazos.StartInfo.RedirectStandardOutput = False
                    PSVisorTrazos.StartInfo.UseShellExecute = False
                    PSVisorTrazos.StartInfo.CreateNoWindow = True
                    PSVisorTrazos.StartInfo.Verb = "runas"
                    PSVisorTrazos.Start()
                    lblProgreso.Text = "Enviando firma"
                    Threading.Thread.Sleep(1000)
                    lblProgreso.Text = "Firma enviada"

                    While Not MoverAOK(e.FullPath) And System.IO.File.Exists(e.FullPath)
                        Threading.Thread.Sleep(1000)
                    End While
                    Try
                        File.Delete(e.FullPath)
                    Catch ex As Exception

                    End Try

                    PSVisorTrazos.Close()
                End If
            End If
        Catch ex As Exception
            ' Only the message is logged. The file stays wherever the last completed step left it.
            EscribirLogFicheros("FSWSplit_Created", " Error al procesar fichero entrante " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Builds a new file from the bytes of ficheroOrigen, then CR LF, then the bytes of the strokes
    ''' file, writes it under tmp with a tick-based name, and moves or deletes the source. It
    ''' returns the new path, and every error is rethrown to the caller.
    ''' </summary>
    Private Function crearFicheroWacom(ficheroOrigen As String, ficheroTrazosRecibido As String) As String
        Dim nuevoFichero As String = String.Empty

        Try
            Dim contenidoficheroOrigen() As Byte
            Dim contenidoficheroTrazosRecibido() As Byte
            contenidoficheroOrigen = File.ReadAllBytes(ficheroOrigen)
            contenidoficheroTrazosRecibido = File.ReadAllBytes(ficheroTrazosRecibido)

            ' New Byte(1) creates two elements, because VB array bounds are upper indices; they
            ' hold CR and LF as the separator.
            Dim array As Byte() = New Byte(1) {}
            array(0) = &HD
            array(1) = &HA
            Dim ficheroNuevoByteArray() As Byte
            ' The size is the sum of the three parts; the - 1 turns that length into an upper
            ' bound. For example, 100 + 2 + 50 bytes gives New Byte(151), which is 152 elements.
            ficheroNuevoByteArray = New Byte(contenidoficheroOrigen.Length + array.Length + contenidoficheroTrazosRecibido.Length - 1) {}

            Buffer.BlockCopy(contenidoficheroOrigen, 0, ficheroNuevoByteArray, 0, contenidoficheroOrigen.Length)
            Buffer.BlockCopy(array, 0, ficheroNuevoByteArray, contenidoficheroOrigen.Length, array.Length)
            ' The strokes start right after the source bytes and the two separator bytes, at
            ' offset 102 in the example above.
            Buffer.BlockCopy(contenidoficheroTrazosRecibido, 0, ficheroNuevoByteArray, contenidoficheroOrigen.Length + array.Length, contenidoficheroTrazosRecibido.Length)

            ' The tmp folder under PathAplicacion must already exist; otherwise WriteAllBytes
            ' throws and the exception is rethrown to the caller.
            nuevoFichero = PathAplicacion & "tmp\firmaWacom" & Date.Now.Ticks & ".twacom"
            File.WriteAllBytes(nuevoFichero, ficheroNuevoByteArray)

            contenidoficheroOrigen = Nothing
            contenidoficheroTrazosRecibido = Nothing

            ' The source .wacom file is moved into pgcOK, or deleted after an IOException, once
            ' the combined file has been written.
            While Not MoverAOK(ficheroOrigen) And System.IO.File.Exists(ficheroOrigen)
                Threading.Thread.Sleep(1000)
            End While
            If System.IO.File.Exists(ficheroOrigen) Then System.IO.File.Delete(ficheroOrigen)
        Catch ex As Exception
            'El que llama registra el error y no envía nada
            Throw
        End Try

        ' This is reached only when every step succeeded, so a normal return always carries the
        ' path of the written .twacom file.
        Return nuevoFichero
    End Function

    ''' <summary>
    ''' Posts a signed file to recFirmaDigital.aspx, located beside URLImpresion. Only a reply
    ''' starting with "002" counts as success; any other reply raises an exception for the caller to
    ''' handle.
    ''' </summary>
    Private Sub enviarCertificado(ficheroOrigen As String, lblRutaFichero As String)
        'leemos el .pdf.p7s binario para pasar de string a byteArray
        Dim ficheroLeido() As Byte = File.ReadAllBytes(ficheroOrigen)


        'mostramos en el formulario el estado actual
        mostrarTextoCertificado("Enviando fichero firmado..")

        ' Everything up to the last "/" of URLImpresion is kept, so ".../app/imprimir.aspx"
        ' becomes ".../app/recFirmaDigital.aspx". A URL with no "/" makes LastIndexOf return -1,
        ' and Substring then throws.
        Dim request As Net.HttpWebRequest = DirectCast(System.Net.WebRequest.Create(My.Settings.URLImpresion.Substring(0, My.Settings.URLImpresion.LastIndexOf("/")) & "/recFirmaDigital.aspx?lblRutaFichero=" & lblRutaFichero), HttpWebRequest)

        ' If the proxy details has been filled in on the config screen
        If Not String.Compare(txtUrlProxy.Text, String.Empty) = 0 Then
            ' Create new instance of WebProxy and store in request object
            Dim myProxy As New WebProxy()
            ' Set proxy address from the config screen
            myProxy.Address = New Uri(txtUrlProxy.Text)
            ' Set proxy credentials from the config screen
            myProxy.Credentials = New NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
            ' Apply our WebProxy instance
            request.Proxy = myProxy
            ' Only when going through the proxy is the body sent without first waiting for a
            ' 100-Continue reply.
            request.ServicePoint.Expect100Continue = False
        Else
            ' Without a proxy, the request authenticates as the current Windows user.
            request.UseDefaultCredentials = True
            request.Credentials = CredentialCache.DefaultCredentials
        End If

        request.Method = "POST"
        request.ContentLength = ficheroLeido.Length

        ' Timeout (600000 ms, ten minutes) covers getting the request stream and the response;
        ' ReadWriteTimeout (500000 ms, about 8.3 minutes) covers each stream read or write.
        request.Timeout = 600000
        request.ReadWriteTimeout = 500000

        ' The workstation id is sent as a header taken from the text box, while the URL-based
        ' calls read it from My.Settings.
        request.Headers.Add("IDPUESTO", txtIDPuesto.Text)

        Dim requestStream As Stream = request.GetRequestStream()
        'escribimos en la peticion web, el contenido del pdf.p7s leido antes
        requestStream.Write(ficheroLeido, 0, ficheroLeido.Length)
        requestStream.Close()

        'enviamos la petición web
        Dim response As WebResponse = request.GetResponse()

        ' Replies are decoded with code page 1252 (Windows Western European).
        Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
        Dim reader As New StreamReader(response.GetResponseStream(), encoding)

        'obtenemos la respuesta
        Dim Respuesta As String
        Respuesta = reader.ReadToEnd()

        ' On success, if the reply contains "http" in any letter case, everything from the first
        ' occurrence onward is opened with Process.Start using the default handler. For example,
        ' "002 ok http..." opens the "http..." part.
        If Respuesta.StartsWith("002") Then
            If Respuesta.ToLower.Contains("http") Then
                System.Diagnostics.Process.Start(Respuesta.Substring(Respuesta.ToLower.IndexOf("http")))
                Respuesta = "Enviado Correctamente. Pulse para visualizar"
            End If

            EscribirLogFicheros("RenmeVex.log", "-Envio de fichero firmado correcto " & ficheroOrigen)

        Else
            ' The exception is thrown before the reader and response are closed, and it propagates
            ' to the caller.
            Throw New Exception("No se ha podido enviar correctamente el fichero firmado, vuelva a intentarlo")
        End If

        reader.Close()
        response.Close()

    End Sub

    ''' <summary>
    ''' Sends two files as one multipart/form-data POST: ficheroOrigen in the part "ficheroPdf" and
    ''' ficheroDatos in the part "ficheroFirma". It returns True only when the reply starts with
    ''' "002" or "000"; every caught error returns False after being logged and shown on the form.
    ''' </summary>
    Private Function enviarStepOver(ficheroOrigen As String, ficheroDatos As String) As Boolean
        Dim correcto As Boolean = False
        ' Every part is delimited with this fixed boundary string, which is written verbatim into
        ' the Content-Type and the body.
        Dim MULTIPART_BOUNDARY As String = "*****++++++************++++++++++++"

        Dim ficheroOriginal As Byte()
        ' This read happens outside the Try, so a missing or locked file throws to the caller
        ' instead of being logged. The same file is read again when the body is built.
        ficheroOriginal = File.ReadAllBytes(ficheroOrigen)

        Dim Respuesta As String

        Dim header As String
        Dim headerbytes As Byte()
        Dim trailer As Byte()
        Dim contentbytes As Byte()
        Dim contentstring As String
        Dim contentheader As String

        Try


            ' An empty urlEnviarWacom shows a message box and returns False without sending
            ' anything.
            If (String.Compare(urlEnviarWacom, String.Empty) <> 0) Then
                Dim request As Net.HttpWebRequest = DirectCast(System.Net.WebRequest.Create(urlEnviarWacom & "?wacom=1" _
                                                                                            & "&idpuesto=" & My.Settings.IDPuesto), HttpWebRequest)

                ' If the proxy details has been filled in on the config screen
                If Not String.Compare(txtUrlProxy.Text, String.Empty) = 0 Then
                    ' Create new instance of WebProxy and store in request object
                    Dim myProxy As New WebProxy()
                    ' Set proxy address from the config screen
                    myProxy.Address = New Uri(txtUrlProxy.Text)
                    ' Set proxy credentials from the config screen
                    myProxy.Credentials = New NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
                    ' Apply our WebProxy instance
                    request.Proxy = myProxy
                    request.ServicePoint.Expect100Continue = False
                Else
                    request.UseDefaultCredentials = True
                    request.Credentials = CredentialCache.DefaultCredentials
                End If

                request.Method = "POST"
                request.ContentType = "multipart/form-data; boundary=" & MULTIPART_BOUNDARY
                request.Timeout = 600000
                request.ReadWriteTimeout = 500000

                Dim memStream = New MemoryStream()

                'HEADER 
                header = "--" & MULTIPART_BOUNDARY & vbCrLf
                ' The body is laid out as --boundary CRLF, headers, a blank line, the first file,
                ' CRLF --boundary CRLF, the second part, then CRLF --boundary-- CRLF.
                headerbytes = System.Text.Encoding.ASCII.GetBytes(header)
                memStream.Write(headerbytes, 0, headerbytes.Length)

                'CONTENTHEADER
                contentheader = "Content-Disposition: form-data; name=""{0}"";" & _
                " filename=""{1}""" & vbCrLf & _
                "Content-Length: {2}" & vbCrLf & vbCrLf

                'CONTENIDO 1
                ficheroOriginal = File.ReadAllBytes(ficheroOrigen)
                ' The filename field carries the full path as given, and Content-Length is the
                ' part's size in bytes. All headers are encoded as ASCII.
                contentstring = String.Format(contentheader, "ficheroPdf", ficheroOrigen, ficheroOriginal.Length.ToString())
                contentbytes = System.Text.Encoding.ASCII.GetBytes(contentstring)

                memStream.Write(contentbytes, 0, contentbytes.Length)
                memStream.Write(ficheroOriginal, 0, ficheroOriginal.Length)

                'CONTENIDO 2
                header = vbCrLf & "--" & MULTIPART_BOUNDARY & vbCrLf
                headerbytes = System.Text.Encoding.ASCII.GetBytes(header)
                memStream.Write(headerbytes, 0, headerbytes.Length)

                ficheroOriginal = File.ReadAllBytes(ficheroDatos)
                contentstring = String.Format(contentheader, "ficheroFirma", ficheroDatos, ficheroOriginal.Length.ToString())
                contentbytes = System.Text.Encoding.ASCII.GetBytes(contentstring)

                memStream.Write(contentbytes, 0, contentbytes.Length)
                memStream.Write(ficheroOriginal, 0, ficheroOriginal.Length)

                'TRAILER 
                trailer = System.Text.Encoding.ASCII.GetBytes(vbCrLf & "--" & MULTIPART_BOUNDARY & "--" & vbCrLf)
                memStream.Write(trailer, 0, trailer.Length)

                Dim requestStream As Stream = request.GetRequestStream()

                memStream.Position = 0
                ' The whole body is buffered and copied in one write. CInt limits it to about 2 GB
                ' and throws OverflowException above that, which the Catch handles.
                Dim tempBuffer As Byte() = New Byte(CInt(memStream.Length) - 1) {}
                memStream.Read(tempBuffer, 0, tempBuffer.Length)
                memStream.Close()
                requestStream.Write(tempBuffer, 0, tempBuffer.Length)
                requestStream.Close()

                'enviamos la petición web
                Dim response As WebResponse = request.GetResponse()
                Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
                Dim reader As New StreamReader(response.GetResponseStream(), encoding)


                'obtenemos la respuesta
                Respuesta = reader.ReadToEnd()
                ' The form is updated with the raw reply before the success prefix is checked.
                ActualizarFormularioEnviado(Respuesta, ficheroOrigen, False)

                If Respuesta.StartsWith("002") Or Respuesta.StartsWith("000") Then
                    correcto = True
                End If

                reader.Close()
                response.Close()
            Else
                MsgBox("No se ha especificado ruta de envio Wacom", vbCritical)
            End If
        Catch ex As Exception
            ' Any failure, including the WebException that GetResponse raises for an HTTP error
            ' status, is logged. The form then gets "001" plus the message, and the function
            ' returns False.
            Dim mensaje As String = ex.Message
            EscribirLogFicheros("RenmeVex.log", "-Error en Envio de firma: " & ficheroOrigen & " " & mensaje)

            Respuesta = "001" & ex.Message
            ActualizarFormularioEnviado(Respuesta, ficheroOrigen, False)
            correcto = False


        End Try

        Return correcto
    End Function
    ''' <summary>
    ''' Reads the whole file into memory before encoding it, so a missing file throws to the caller.
    ''' </summary>
    Public Function ConvertirFicheroABase64(ByVal nombreFichero As String) As String
        Return Convert.ToBase64String(File.ReadAllBytes(nombreFichero))
    End Function
    Private Sub mostrarTextoCertificado(ByVal texto As String)
        lblProgresoCert.Text = texto
        lblProgresoCert.Visible = True
        WebBrowserCert.Visible = False
        ' DoEvents repaints the label while the caller keeps the UI thread busy. It also runs any
        ' other pending messages, so other handlers may execute inside this call.
        Application.DoEvents()
    End Sub
    Private Sub mostrarTextoWEB(ByVal texto As String)
        lblProgreso.Text = texto
        lblProgreso.Visible = True
        WebBrowser1.Visible = False
        Application.DoEvents()
    End Sub
    Private Sub mostrarTextoFirmaWacom(ByVal texto As String)
        lblProgresoFirmaWacom.Text = texto
        lblProgresoFirmaWacom.Visible = True
        WebBrowserFirmaWacom.Visible = False
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Posts the file's raw bytes, with an explicit ContentLength and an IDPUESTO header, to
    ''' urlEnviarWacom with wacom=1. Success means a reply starting with "002" or "000". The file is
    ''' not deleted here.
    ''' </summary>
    Private Function enviarWacom(ByVal ficheroOrigen As String) As Boolean
        Dim correcto As Boolean = False

        Dim ficheroOriginal As Byte()
        ' This read happens outside the Try, so a missing file throws to the caller instead of
        ' returning False.
        ficheroOriginal = File.ReadAllBytes(ficheroOrigen)

        Dim Respuesta As String

        Try


            If (String.Compare(urlEnviarWacom, String.Empty) <> 0) Then
                Dim request As Net.HttpWebRequest = DirectCast(System.Net.WebRequest.Create(urlEnviarWacom & "?wacom=1" _
                                                                                            & "&idpuesto=" & My.Settings.IDPuesto), HttpWebRequest)

                ' If the proxy details has been filled in on the config screen
                If Not String.Compare(txtUrlProxy.Text, String.Empty) = 0 Then
                    ' Create new instance of WebProxy and store in request object
                    Dim myProxy As New WebProxy()
                    ' Set proxy address from the config screen
                    myProxy.Address = New Uri(txtUrlProxy.Text)
                    ' Set proxy credentials from the config screen
                    myProxy.Credentials = New NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
                    ' Apply our WebProxy instance
                    request.Proxy = myProxy
                    request.ServicePoint.Expect100Continue = False
                Else
                    request.UseDefaultCredentials = True
                    request.Credentials = CredentialCache.DefaultCredentials
                End If

                request.Method = "POST"
                request.ContentLength = ficheroOriginal.Length
                request.Timeout = 600000
                request.ReadWriteTimeout = 500000
                request.Headers.Add("IDPUESTO", txtIDPuesto.Text)

                Dim requestStream As Stream = request.GetRequestStream()

                'escribimos en la peticion web, el contenido del fichero xml
                requestStream.Write(ficheroOriginal, 0, ficheroOriginal.Length)
                requestStream.Close()

                'enviamos la petición web
                Dim response As WebResponse = request.GetResponse()
                Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
                Dim reader As New StreamReader(response.GetResponseStream(), encoding)


                'obtenemos la respuesta
                Respuesta = reader.ReadToEnd()
                ' The reply is always passed to the form first, whether or not it counts as
                ' success.
                ActualizarFormularioEnviado(Respuesta, ficheroOrigen, False)

                If Respuesta.StartsWith("002") Or Respuesta.StartsWith("000") Then
                    correcto = True
                End If

                reader.Close()
                response.Close()
            Else
                MsgBox("No se ha especificado ruta de envio Wacom", vbCritical)
            End If
        Catch ex As Exception
            Dim mensaje As String = ex.Message
            EscribirLogFicheros("RenmeVex.log", "-Error en Envio de firma: " & ficheroOrigen & " " & mensaje)

            Respuesta = "001" & ex.Message
            ActualizarFormularioEnviado(Respuesta, ficheroOrigen, False)
            correcto = False


        End Try

        Return correcto
    End Function
    ''' <summary>
    ''' Handles at most one queued PDF per call. The file is copied into pgcOK, its bytes are posted
    ''' through WebBrowser1, and the queued original is deleted. Finding the queue empty is what
    ''' clears buclePDF.
    ''' </summary>
    Private Sub lanzarimprimirPDF()
        If miColaPDF.Count > 0 Then
            Dim ficheroQueLeer As String
            buclePDF = True

            EscribirLogFicheros("LANZAR PDF IMPRIMIR", "")

            ficheroQueLeer = miColaPDF.Dequeue
            EscribirLogFicheros(ficheroQueLeer, "Recuperando información")

            Dim filepdf As FileInfo
            filepdf = New FileInfo(ficheroQueLeer)

            Dim copiado As Boolean
            Dim intentos As Integer = 0
            copiado = False

            ' The copy keeps the same file name inside pgcOK, so two PDFs with the same name map
            ' to the same destination.
            Dim nombreFichero As String = PathAplicacion & "pgcOK\" & filepdf.Name

            Do
                Try
                    ' CopyTo without overwrite throws when the destination already exists. The
                    ' Catch deletes that destination, so a leftover copy costs one failed attempt
                    ' and a two-second wait before the next try succeeds.
                    filepdf.CopyTo(nombreFichero)
                    copiado = True
                Catch ex As Exception
                    intentos = intentos + 1
                    Threading.Thread.Sleep(2000)
                    System.IO.File.Delete(nombreFichero)
                    EscribirLogFicheros(nombreFichero, "No se ha podido copiar intento " & intentos)
                End Try
            Loop Until copiado = True Or intentos >= 30

            EscribirLogFicheros(nombreFichero, "Fichero Copiado")

            ' BloqueoPDF serialises reading the copy and starting the navigation.
            SyncLock BloqueoPDF
                EscribirLogFicheros(nombreFichero, "Leer información para enviar a la web")
                Dim ficheroPDFLeido() As Byte = System.IO.File.ReadAllBytes(nombreFichero)
                esperandoImprimir = True
                EscribirLogFicheros(My.Settings.URLImpresion, "Llamada a la url de impresión")
                ' Posts the PDF bytes together with pdf=1, the workstation id, the escaped file
                ' name and the print method. Navigate only starts the request and returns before
                ' it finishes, so the log line after it records the start, not a response.
                WebBrowser1.Navigate(My.Settings.URLImpresion _
                                     & "?pdf=1" _
                                     & "&idpuesto=" & My.Settings.IDPuesto _
                                     & "&nombre=" & Uri.EscapeDataString(filepdf.Name) _
                                     & "&metodoimpresion=" + My.Settings.MetodoImpresion, "", ficheroPDFLeido, "Content-Type: multipart/form-data")
                EscribirLogFicheros(My.Settings.URLImpresion, "Llamada completada a la url de impresión")
            End SyncLock

            Try
                ' Deletes the original queued file and leaves the copy in pgcOK. A failed delete
                ' is only logged.
                System.IO.File.Delete(ficheroQueLeer)
            Catch ex As Exception
                EscribirLogFicheros(filepdf.FullName, "No se ha podido borrar ")
            End Try
        Else
            ' With the queue empty, the flag is reset, so the next PDF that FSWSplit_Created
            ' queues starts a new cycle.
            buclePDF = False
        End If
    End Sub
    ''' <summary>
    ''' Moves the file into pgcOK under its own name and returns True. On any IOException, such as
    ''' an existing destination, a file in use or a missing source, it deletes the source and
    ''' returns False. Exceptions that are not IOExceptions, and any exception from that Delete,
    ''' propagate to the caller.
    ''' </summary>
    Private Function MoverAOK(fichero As String) As Boolean
        Try
            Dim infoFichero As New System.IO.FileInfo(fichero)
            Dim nombreFichero As String = PathAplicacion & "pgcOK\" & infoFichero.Name
            System.IO.File.Move(fichero, nombreFichero)
            Return True
        Catch ex As IOException
            System.IO.File.Delete(fichero)
            Return False
        End Try
    End Function


End Class
