' Sends queued files to a web service one at a time on a background worker, records each outcome
' in the send history table dt, and deletes old files from the working folders. productor starts
' BackgroundWorker2. Its DoWork drains the shared queue miCola: it POSTs each file, answers any
' confirmation round-trips through a Yes/No dialog, and passes the reply text to
' ActualizarFormularioEnviado. That method runs on the window's thread, turns the reply's
' three-digit code into a status, renames failed files with a retry counter, moves each file to
' pgcOK or pgcKO and saves dt to Envios.xml. A reply that asks for photos stops the queue and
' hands its interaction URL to RunWorkerCompleted through the fields urlInteraccionFoto and
' elementoAfectado.
Option Compare Text

Imports System.ComponentModel
Imports System.Net
Imports System.IO
Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading.Thread
Imports Anoto.Live
Imports System.Security


Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Records the result of one send. respuesta starts with a code: 000 is success, 002 is success
    ''' that may open a page, 003 is success with a message, and 001 is failure. nombre is the sent
    ''' file's path, and Reintento asks to update the file's existing history row instead of adding
    ''' one.
    ''' </summary>
    Private Sub ActualizarFormularioEnviado(ByVal respuesta As String, ByVal nombre As String, Optional ByVal Reintento As Boolean = False)
        ' DoWork calls this from the worker thread. Invoke is synchronous, so the worker waits
        ' until the row, the file move and any message box on the window's thread are done.
        If Me.InvokeRequired Then
            Me.Invoke(New actualizarFormularioEnviadoD(AddressOf ActualizarFormularioEnviado), New Object() {respuesta, nombre, Reintento})
        Else
            oTimer.Stop()

            Dim drFila As DataRow
            Dim aLinEnvio As DataRow
            Dim iReintentos As Integer = 0
            Dim iNuevoReintento As Integer = 0
            If Reintento Then
                For Each aLinEnvio In dt.Rows
                    ' String.Compare is case-sensitive whatever Option Compare says. If several
                    ' rows hold the same path, the last one wins.
                    If String.Compare(CType(aLinEnvio("Fichero"), String), nombre) = 0 Then
                        drFila = aLinEnvio
                    End If
                Next
                ' Un reintento cuya fila ya no está en el historial recibe una fila nueva.
                If drFila Is Nothing Then Reintento = False
            End If
            If Not Reintento Then
                'En el segundo envio de fotos solo busca las fotos, hay que crearlas nuevas
                If drFila Is Nothing Then
                    drFila = dt.NewRow
                    ' The new row is not in the table until it is added further down, so with 5
                    ' rows it gets ID 6.
                    drFila("ID") = dt.Rows.Count + 1
                End If
            End If

            Dim fiNombre As New FileInfo(nombre)
            drFila("FechaEnvio") = Format(Now(), "dd/MM/yyyy HH:mm:ss")
            ' The URL setting is recorded even for .twacom files, which DoWork posts to URLWacom
            ' instead.
            drFila("RespuestaCompleta") = respuesta & vbNewLine & "Fichero: " & fiNombre.Name & vbNewLine & "URL:" & My.Settings.URL
            drFila("EnvioOK") = False
            ' For example, "000OK" becomes "Enviado Correctamente OK". After this rewrite the text
            ' no longer starts with a code, so the 001 and 003 checks below cannot also match.
            If respuesta.StartsWith("000") Then
                respuesta = respuesta.Substring(3)
                respuesta = "Enviado Correctamente " & respuesta
                drFila("EnvioOK") = True
            ElseIf respuesta.StartsWith("002") Then
                drFila("EnvioOK") = True
                Dim oUriRespuesta As Uri = Nothing
                ' The URL is taken from the first "http", in any case, to the end of the reply.
                ' The page opens only if that text parses as an absolute http or https URI.
                ' Otherwise the code is stripped as for 000.
                If respuesta.ToLower.Contains("http") AndAlso Uri.TryCreate(respuesta.Substring(respuesta.ToLower.IndexOf("http")), UriKind.Absolute, oUriRespuesta) AndAlso (oUriRespuesta.Scheme = Uri.UriSchemeHttp OrElse oUriRespuesta.Scheme = Uri.UriSchemeHttps) Then
                    Principal.EscribirLogFicheros(respuesta.ToLower, "Respuesta recibida, lanzando página")
                    System.Diagnostics.Process.Start(oUriRespuesta.AbsoluteUri)
                    respuesta = "Enviado Correctamente. Pulse para visualizar"
                Else
                    respuesta = respuesta.Substring(3)
                    respuesta = "Enviado Correctamente " & respuesta
                End If

            End If
            ' A reply with no known code keeps EnvioOK False and its text unchanged, so its file
            ' goes to pgcKO without the retry counter.
            If respuesta.StartsWith("001") Then
                drFila("EnvioOK") = False
                'Almacenar el numero de reintentos
                Try
                    ' The counter is the two characters after the first "(" in the file name. For
                    ' example, a.pgc fails and becomes a(00).pgc, and its next failure makes it
                    ' a(01).pgc.
                    If fiNombre.Name.IndexOf("(") > -1 And fiNombre.Name.IndexOf(")") > -1 Then
                        iReintentos = CType(fiNombre.Name.Substring(fiNombre.Name.IndexOf("(") + 1, 2), Integer)
                        iNuevoReintento = iReintentos + 1
                        File.Move(nombre, nombre.Replace("(" & iReintentos.ToString.PadLeft(2, "0") & ")" & fiNombre.Extension, "(" & iNuevoReintento.ToString.PadLeft(2, "0") & ")" & fiNombre.Extension))
                        nombre = nombre.Replace("(" & iReintentos.ToString.PadLeft(2, "0") & ")" & fiNombre.Extension, "(" & iNuevoReintento.ToString.PadLeft(2, "0") & ")" & fiNombre.Extension)
                        fiNombre = New FileInfo(nombre)
                    Else
                        File.Move(nombre, nombre.Replace(fiNombre.Extension, "(00)" & fiNombre.Extension))
                        nombre = nombre.Replace(fiNombre.Extension, "(00)" & fiNombre.Extension)
                        fiNombre = New FileInfo(nombre)
                    End If

                    ' The stored count is the new counter, so the first failure records 0. If
                    ' parsing or the rename throws, iNuevoReintento keeps whatever value it reached and
                    ' nombre keeps the old path.
                    drFila("Reintentos") = iNuevoReintento
                Catch
                    drFila("Reintentos") = iNuevoReintento
                End Try

                respuesta = "Envío pendiente"
            End If
            If respuesta.StartsWith("003") Then
                drFila("EnvioOK") = True

                respuesta = respuesta.Substring(3)


                ' MsgBox blocks the window's thread until it is closed, and through Invoke it also
                ' holds the worker.
                MsgBox(respuesta, MsgBoxStyle.Information)

                respuesta = "Enviado Correctamente. " & respuesta

            End If
            drFila("Respuesta") = respuesta
            ' Holds the path after any counter rename but before the move to pgcOK or pgcKO. The
            ' retry lookup above compares against this value.
            drFila("Fichero") = nombre
            ToolStripStatusLabel1.Text = "Enviado " & respuesta

            ' EnvioOK is read back as Object, so this compares loosely against True.
            If drFila("EnvioOK") = True Then
                Try
                    ' The file keeps its name inside pgcOK. If the move fails, only the log and
                    ' status bar report it, and the row still says success.
                    File.Move(nombre, PathAplicacion & "pgcOK\" & fiNombre.Name)
                    CambiarIcono("imagenes\negro.ico")
                Catch ex As Exception
                    EscribirLogFicheros(nombre, "-Error escribiendo pgcOK: ")
                    EscribirLogFicheros(ex.Message, "Excepcion: ")
                    ToolStripStatusLabel1.Text = "Error escribiendo pgcOK: " & fiNombre.Name
                End Try
            Else
                Try
                    ' A failure also brings the window back into view, unless it is maximized, and
                    ' plays the error sound.
                    File.Move(nombre, PathAplicacion & "pgcKO\" & fiNombre.Name)
                    ToolStripStatusLabel1.Text = "Hay Ficheros Sin Enviar. Pulse en Reenviar Pendientes"
                    CambiarIcono("imagenes\red.ico")

                    My.Computer.Audio.Play(PathAplicacion & "sonidos\error.wav", AudioPlayMode.Background)
                    oNotifyIcon.ShowBalloonTip(1000, "Hay Ficheros Sin Enviar", "Pulse en Reenviar Pendientes", ToolTipIcon.Error)
                    Me.Show()
                    If Not Me.WindowState = FormWindowState.Maximized Then
                        Me.WindowState = FormWindowState.Normal
                        Me.BringToFront()
                    End If
                Catch ex As Exception
                    EscribirLogFicheros(nombre, "-Error escribiendo pgcKO: ")
                    EscribirLogFicheros(ex.Message, "Excepcion: ")
                    ToolStripStatusLabel1.Text = "Error escribiendo pgcKO: " & fiNombre.Name
                End Try
            End If
            If Not Reintento Then
                ' A retry's row is already in dt and is edited in place, so only new rows are
                ' added.
                dt.Rows.Add(drFila)

            End If
            ' The schema is written so the column types survive a reload.
            dt.WriteXml(PathAplicacion & "Envios.xml", XmlWriteMode.WriteSchema)
            ' Rebinding makes the grid show the row just added or changed.
            BindingSource1.DataSource = dt
            dgv.DataSource = BindingSource1.DataSource
            dgv.Refresh()

        End If
    End Sub

    ''' <summary>
    ''' Returns True whatever the state, and takes no arguments.
    ''' </summary>
    Public Function AcceptAllCertifications() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Starts the worker only when it is idle. Files queued while it runs are still sent, because
    ''' DoWork checks miCola.Count on every pass.
    ''' </summary>
    Private Sub productor()
        Try
            If Not (BackgroundWorker2.IsBusy) Then
                BackgroundWorker2.RunWorkerAsync()
            End If
        Catch ex As Exception
            ' Failures are only logged, so a failed start leaves the queue waiting for the next
            ' call.
            EscribirLogFicheros("", "-Error en Productor: " & If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, "") & " " & ex.Message)
            EscribirLogFicheros("", "-BackgroundWorker2.IsBusy: " & BackgroundWorker2.IsBusy.ToString)
        End Try

    End Sub


    ''' <summary>
    ''' ToolStripProgressBar keeps the default maximum of 100, so larger values are clamped instead
    ''' of being assigned.
    ''' </summary>
    Private Sub backgroundWorker2_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker2.ProgressChanged
        If e.ProgressPercentage > 100 Then
            ToolStripProgressBar1.Value = 100
            Return
        End If
        ToolStripProgressBar1.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Runs on the window's thread after DoWork ends, whether it drained the queue or stopped for a
    ''' photo request.
    ''' </summary>
    Private Sub backgroundWorker2_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        Try
            ' DoWork sets urlInteraccionFoto only when a reply asked for photos, and it skipped
            ' recording that file. The result of enviarFoto is recorded here instead.
            If Not String.Compare(urlInteraccionFoto, String.Empty) = 0 Then
                Dim retorno As String = enviarFoto(urlInteraccionFoto)
                ' Called without the retry flag, so this result gets its own history row.
                ActualizarFormularioEnviado(retorno, elementoAfectado)
            End If
            If e.Cancelled = True Then
                MsgBox("Cancelado")
            ElseIf Not e.Error Is Nothing Then
                MsgBox("Error Background: " & e.Error.Message & If(e.Error.InnerException IsNot Nothing, e.Error.InnerException.ToString, ""))
            Else
                EscribirLogFicheros("RenmeVex.log", "-Llamando a Reintentar")
                ' Reintentar runs only when the worker ends without cancellation or error.
                Reintentar()
                Me.ToolStripProgressBar1.Value = 0
                Me.ToolStripStatusLabel1.Text = "Listo"
            End If
        Catch ex As Exception
            EscribirLogFicheros("RenmeVex.log", "-Error en BackgroundWorker2: " & If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, ""))
        End Try

    End Sub

    ''' <summary>
    ''' Works through miCola until it is empty, or until a reply asks for photos. Each file reports
    ''' progress twice, once before sending and once after the reply.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        Dim iContador As Integer
        Dim cFichero As String
        Dim bReintento As Boolean = False
        cFichero = ""
        Dim cRespuesta As String = ""
        Dim iTotal As Integer = miCola.Count
        iContador = 0
        Dim aBytes As Byte()
        Dim oRequest As HttpWebRequest
        Dim oStream As Stream
        Dim oResponse As WebResponse
        Dim oProxy As WebProxy
        Dim cUrlInteraccion As String
        Dim bConfirmacion As Boolean
        Dim iCabecera As Integer
        Dim cInstruccion As String
        Dim cMensaje As String
        Dim bFoto As Boolean
        Dim oEncoding As System.Text.Encoding
        Dim oReader As StreamReader
        Dim oProxyConfirmacion As WebProxy
        Try
            While miCola.Count > 0
                iContador = iContador + 1
                ' If more files were queued than the current total, the total is reset and
                ' counting restarts from zero.
                If iTotal < miCola.Count Then
                    iTotal = miCola.Count
                    iContador = 0
                End If
                ' With 3 files, the first report is 1*100/6, which is about 16.7 and rounds to 17.
                ' After the reply it is 2*100/6, which rounds to 33. The last file ends at 100.
                sender.ReportProgress(iContador * 100 / (iTotal * 2))
                cFichero = CStr(miCola.Dequeue())
                ' Retry entries carry the suffix .Reintento in the queue, which the file on disk
                ' does not have. Each entry starts as a first send.
                bReintento = False
                If cFichero.EndsWith(".Reintento") Then
                    cFichero = cFichero.Replace(".Reintento", "")
                    bReintento = True
                End If
                EscribirLogFicheros(cFichero, "ENVIANDO")
                ActualizarFormularioEnviando(cFichero)
                ' A read failure here is not caught per file. It reaches the outer Catch, which
                ' records this file and ends the whole loop.
                aBytes = File.ReadAllBytes(cFichero)
                ' The callback accepts a server certificate only when there are no policy errors.
                ' It is set on ServicePointManager, so it applies to every request in the process.
                ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(Function(origen, certificado, cadena, errores) errores = System.Net.Security.SslPolicyErrors.None)
                If cFichero.EndsWith(".twacom") Then
                    ' .twacom files go to the Wacom URL with the workstation ID in the query
                    ' string. Every other file goes to the general URL.
                    oRequest = CType(WebRequest.Create(My.Settings.URLWacom & "?wacom=1&idpuesto=" & My.Settings.IDPuesto), HttpWebRequest)
                Else
                    oRequest = CType(WebRequest.Create(My.Settings.URL), HttpWebRequest)
                End If
                If Not String.Compare(txtUrlProxy.Text, String.Empty) = 0 Then
                    oProxy = New WebProxy
                    oProxy.Address = New Uri(txtUrlProxy.Text)
                    oProxy.Credentials = New NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
                    oRequest.Proxy = oProxy
                    ' With a proxy, the body is sent without first waiting for a 100-Continue
                    ' reply.
                    oRequest.ServicePoint.Expect100Continue = False
                Else
                    ' Without a proxy, the request authenticates with the Windows credentials of
                    ' the current user.
                    oRequest.UseDefaultCredentials = True
                    oRequest.Credentials = CredentialCache.DefaultCredentials
                End If
                oRequest.Method = "POST"
                oRequest.ContentLength = aBytes.Length
                ' The limits are in milliseconds: 10 minutes for the response and about 8.3
                ' minutes for each read or write.
                oRequest.Timeout = 600000
                oRequest.ReadWriteTimeout = 500000
                oRequest.Headers.Add("IDPUESTO", txtIDPuesto.Text)
                ' A failure while opening or writing the request stream is outside the inner Try,
                ' so it stops the whole queue.
                oStream = oRequest.GetRequestStream()
                oStream.Write(aBytes, 0, aBytes.Length)
                oStream.Close()
                EscribirLogFicheros(cFichero, "OBTENIENDO RESPUESTA")
                Try
                    oResponse = oRequest.GetResponse()
                    iCabecera = 0
                    ' Each pass scans the headers of the latest reply. A reply that asks for
                    ' confirmation is answered with a new request, and the loop repeats on that
                    ' request's reply.
                    Do
                        cUrlInteraccion = String.Empty
                        cInstruccion = String.Empty
                        bConfirmacion = False
                        bFoto = False
                        cMensaje = String.Empty
                        EscribirLogFicheros("", "Nº de Cabeceras " & oResponse.Headers.Count.ToString)
                        For iCabecera = 0 To oResponse.Headers.Count - 1
                            EscribirLogFicheros("", "Cabecera " & oResponse.Headers.Keys(iCabecera).ToString & " " & oResponse.Headers(iCabecera))
                            ' Header names must match exactly, including case. BaseURL replaces
                            ' the URL, and Actions is appended to it. If Actions comes before
                            ' BaseURL, the Actions part is lost.
                            If String.Compare(oResponse.Headers.Keys(iCabecera).ToString, "Router-Interaction-BaseURL") = 0 Then
                                cUrlInteraccion = oResponse.Headers(iCabecera)
                            End If
                            If String.Compare(oResponse.Headers.Keys(iCabecera).ToString, "Router-Interaction-Actions") = 0 Then
                                cUrlInteraccion &= oResponse.Headers(iCabecera)
                            End If
                            If String.Compare(oResponse.Headers.Keys(iCabecera).ToString, "Router-Commit-Message") = 0 Then
                                cMensaje &= oResponse.Headers(iCabecera)
                            End If
                            ' This check and the CONFIRMATION check below test the header value,
                            ' not its name, so any header with one of these values sets the flag.
                            If String.Compare(oResponse.Headers(iCabecera).ToString, "FILEATTACH") = 0 Or String.Compare(oResponse.Headers(iCabecera).ToString, "IMACQ") = 0 Then
                                bFoto = True
                            End If
                            If String.Compare(oResponse.Headers.Keys(iCabecera).ToString, "Router-Interaction-Instruction") = 0 Then
                                cInstruccion = oResponse.Headers(iCabecera)
                            End If
                            If String.Compare(oResponse.Headers(iCabecera).ToString, "CONFIRMATION") = 0 Then
                                bConfirmacion = True
                            End If
                        Next
                        If bConfirmacion Then
                            ' The instruction header's text is the question. The answer is
                            ' appended to the interaction URL as VALUE=YES or VALUE=NO.
                            If MessageBox.Show(cInstruccion, "Iteración", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                cUrlInteraccion &= "&VALUE=YES"
                            Else
                                cUrlInteraccion &= "&VALUE=NO"
                            End If
                            oRequest = CType(WebRequest.Create(cUrlInteraccion), HttpWebRequest)
                            If Not String.Compare(txtUrlProxy.Text, String.Empty) = 0 Then
                                oProxyConfirmacion = New WebProxy
                                oProxyConfirmacion.Address = New Uri(txtUrlProxy.Text)
                                oProxyConfirmacion.Credentials = New NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
                                oRequest.Proxy = oProxyConfirmacion
                                oRequest.ServicePoint.Expect100Continue = False
                            Else
                                oRequest.UseDefaultCredentials = True
                                oRequest.Credentials = CredentialCache.DefaultCredentials
                            End If
                            oRequest.Method = "POST"
                            oRequest.Timeout = 600000
                            oRequest.ReadWriteTimeout = 500000
                            ' The answer travels only in the URL, so the POST has an empty body.
                            oRequest.ContentLength = 0
                            ' The previous reply is closed before the next request, because its
                            ' body is never read.
                            oResponse.Close()
                            oResponse = oRequest.GetResponse()
                        End If
                        ' The body is always decoded as Windows-1252, whatever charset the reply
                        ' declares. It is read once, from the reply that asks nothing more.
                        If Not bConfirmacion Then
                            oEncoding = System.Text.Encoding.GetEncoding(1252)
                            oReader = New StreamReader(oResponse.GetResponseStream(), oEncoding)
                            cRespuesta = oReader.ReadToEnd()
                            oReader.Close()
                        End If
                    Loop While bConfirmacion
                    oResponse.Close()
                    If bFoto Then
                        urlInteraccionFoto = cUrlInteraccion
                        elementoAfectado = cFichero
                        ' Leaves the loop without recording this file and with the rest of the
                        ' queue unsent. The URL and file go to RunWorkerCompleted through these
                        ' fields.
                        Exit While
                    End If
                    urlInteraccionFoto = ""
                Catch ex As Exception
                    ' GetResponse also throws for HTTP error statuses. Any failure inside this
                    ' block is recorded as a 001 failure, and the queue goes on.
                    cRespuesta = "001" & ex.Message
                End Try
                iContador = iContador + 1
                sender.ReportProgress(iContador * 100 / (iTotal * 2))
                EscribirLogFicheros(cFichero, "RESPUESTA OBTENIDA")
                ' This file's entry is a retry if its queue entry carried the .Reintento suffix.
                ActualizarFormularioEnviado(cRespuesta, cFichero, bReintento)
                aBytes = Nothing
                ' The summary is shown only once the queue is empty, through the window's thread.
                ' VerSiHayPGCsEnPgcKO returns 0 when nothing is pending.
                If miCola.Count = 0 Then
                    Me.Invoke(New MethodInvoker(Sub()
                        If VerSiHayPGCsEnPgcKO() = 0 Then
                            oNotifyIcon.ShowBalloonTip(1000, "Envíos finalizados", "Envíos finalizados", ToolTipIcon.Info)
                            My.Computer.Audio.Play(PathAplicacion & "sonidos\correcto.wav", AudioPlayMode.Background)
                            ToolStripStatusLabel1.Text = "Envíos finalizados"
                        Else
                            oNotifyIcon.ShowBalloonTip(1000, "Envíos finalizados", "Se finalizaron los envíos, pero algunos quedaron pendientes", ToolTipIcon.Error)
                            My.Computer.Audio.Play(PathAplicacion & "sonidos\error.wav", AudioPlayMode.Background)
                            ToolStripStatusLabel1.Text = "Envíos pendientes"
                        End If
                    End Sub))
                End If
            End While
        Catch ex As Exception
            Dim cError As String = ex.Message
            ' Any failure outside the inner Try records a failure for the current file and ends
            ' the loop, leaving any remaining entries in miCola.
            EscribirLogFicheros("RenmeVex.log", "-Error en NuevoEnvio: " & cFichero & " " & cError)
            cRespuesta = "001" & ex.Message
            ActualizarFormularioEnviado(cRespuesta, cFichero, bReintento)
        End Try
    End Sub

    ' Keep track of shift key
    Private Sub Keydetect(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown, Pestañas.KeyDown
        ' The flag is set when any key is pressed while Shift is held.
        If e.Shift Then shiftActivo = True
    End Sub

    Private Sub KeydetectUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp, Pestañas.KeyUp
        ' Releasing another key while Shift stays down leaves the flag set.
        If e.Shift = False Then shiftActivo = False
    End Sub

    ''' <summary>
    ''' Deletes files created more than iTiempoAlmacen days ago from three folders. These are every
    ''' file in ps, the PDFs in the watched folder RutaEscucha, and the PDFs in pgcOK. With 7, the
    ''' cutoff is exactly 7 days before now. With 0, anything created before now is deleted.
    ''' </summary>
    Private Sub BorrarPDFsViejos(ByVal iTiempoAlmacen As Integer)
        Dim dFechaBorrar As New DateTime
        dFechaBorrar = Now
        dFechaBorrar = dFechaBorrar.AddDays(-iTiempoAlmacen)
        Principal.EscribirLogFicheros("", "BORRANDO FICHEROS PS y PDF generados")
        ' GetFiles is outside the Try, so a missing folder throws from this method instead of
        ' being logged.
        For Each cPathFichero As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "ps", FileIO.SearchOption.SearchTopLevelOnly, "*.*")
            Dim fichero As New FileInfo(cPathFichero)

            Try
                Principal.EscribirLogFicheros("Fichero", cPathFichero)
                Principal.EscribirLogFicheros("Fecha creación fichero ", fichero.CreationTime.ToString)

                If fichero.CreationTime < dFechaBorrar Then
                    fichero.Delete()

                    Principal.EscribirLogFicheros("Fichero Borrado", "")
                End If
            Catch ex As Exception
                ' Per-file failures are written straight to RenmeVex.log, and the loop goes on
                ' with the next file.
                Dim sw As New System.IO.StreamWriter(PathAplicacion & "RenmeVex.log", True)
                sw.WriteLine(Format(Now(), "yyyy/MM/dd-HH:mm") & "-Error borrando fichero " & cPathFichero)
                sw.WriteLine(Format(Now(), "yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()
            End Try


        Next


        For Each cPathFichero As String In My.Computer.FileSystem.GetFiles(My.Settings.RutaEscucha, FileIO.SearchOption.SearchTopLevelOnly, "*.pdf")
            Dim fichero As New FileInfo(cPathFichero)

            Try
                Principal.EscribirLogFicheros("Fichero", cPathFichero)
                Principal.EscribirLogFicheros("Fecha creación fichero " & fichero.CreationTime.ToString, "Fecha Actual " & dFechaBorrar.ToString)

                If fichero.CreationTime < dFechaBorrar Then
                    fichero.Delete()

                    Principal.EscribirLogFicheros("Fichero Borrado", "")
                End If
            Catch ex As Exception
                Dim sw As New System.IO.StreamWriter(PathAplicacion & "RenmeVex.log", True)
                sw.WriteLine(Format(Now(), "yyyy/MM/dd-HH:mm") & "-Error borrando fichero pdf: " & cPathFichero)
                sw.WriteLine(Format(Now(), "yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()
            End Try

        Next


        ' Old PDFs in pgcOK are deleted silently. Only failures are logged.
        For Each cPathFichero As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pgcOK", FileIO.SearchOption.SearchTopLevelOnly, "*.pdf")
            Dim fichero As New FileInfo(cPathFichero)
            Try
                If fichero.CreationTime < dFechaBorrar Then

                    fichero.Delete()

                End If
            Catch ex As Exception
                Dim sw As New System.IO.StreamWriter(PathAplicacion & "RenmeVex.log", True)
                sw.WriteLine(Format(Now(), "yyyy/MM/dd-HH:mm") & "-Error borrando fichero pdf: " & cPathFichero)
                sw.WriteLine(Format(Now(), "yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Uses the TiempoAlmacen setting as the age limit in days, and applies it to the given folder
    ''' and to pgcOriginal. Only the four listed extensions are deleted. Other files in those
    ''' folders stay.
    ''' </summary>
    Private Sub BorrarPGCsViejos(ByVal carpetaPGC As String)
        Dim dFechaBorrar As New DateTime
        dFechaBorrar = Now
        Dim iTiempoAlmacen As Integer
        ' A setting that does not convert to Integer throws before any file is touched.
        iTiempoAlmacen = CType(My.Settings.TiempoAlmacen, Integer)

        dFechaBorrar = dFechaBorrar.AddDays(-iTiempoAlmacen)
        Dim filetypes As String() = {"*.pgc", "*.twacom", "*.stf2cifrado", "*.stf2"}
        Principal.EscribirLogFicheros(carpetaPGC, "BORRANDO FICHEROS PGC")
        For Each cPathFichero As String In My.Computer.FileSystem.GetFiles(PathAplicacion & carpetaPGC, FileIO.SearchOption.SearchTopLevelOnly, filetypes)
            Dim fichero As New FileInfo(cPathFichero)
            Try
                If fichero.CreationTime < dFechaBorrar Then
                    fichero.Delete()
                End If
            Catch ex As Exception
                Dim sw As New System.IO.StreamWriter(PathAplicacion & "RenmeVex.log", True)
                sw.WriteLine(Format(Now(), "yyyy/MM/dd-HH:mm") & "-Error borrando fichero " & carpetaPGC & ": " & cPathFichero)
                sw.WriteLine(Format(Now(), "yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()
            End Try

        Next

        For Each cPathFichero As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pgcOriginal", FileIO.SearchOption.SearchTopLevelOnly, filetypes)
            Dim fichero As New FileInfo(cPathFichero)
            Try
                If fichero.CreationTime < dFechaBorrar Then
                    fichero.Delete()
                End If
            Catch ex As Exception
                Dim sw As New System.IO.StreamWriter(PathAplicacion & "RenmeVex.log", True)
                sw.WriteLine(Format(Now(), "yyyy/MM/dd-HH:mm") & "-Error borrando fichero pgcOriginal: " & cPathFichero)
                sw.WriteLine(Format(Now(), "yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Clears the history and immediately overwrites Envios.xml with the empty table, so the
    ''' cleared rows cannot be reloaded. The grid is bound straight to dt here, not through
    ''' BindingSource1.
    ''' </summary>
    Private Sub BorrarDT()
        dt.Clear()

        dt.WriteXml(PathAplicacion & "Envios.xml", XmlWriteMode.WriteSchema)
        dgv.DataSource = dt
    End Sub
    Private Sub BorrarToolStripStatusLabel1()
        ToolStripStatusLabel1.Text = ""
        ' The count VerSiHayPGCsEnPgcKO returns is ignored here.
        VerSiHayPGCsEnPgcKO()
    End Sub



End Class
