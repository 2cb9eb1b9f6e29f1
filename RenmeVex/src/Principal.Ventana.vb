' Event handlers for a form that keeps running hidden when the user closes it, and manages its
' settings, file intake and web pages. Dropped or chosen files are copied into the saved watch
' folder. The certificate and FirmaWacom buttons open pages next to the saved print URL, posting
' the encrypted "user;password" pair. Each of the three browsers has its own timer and counter
' that animate a progress label and give up after TIMEOUTWEB ticks. obtenerCertificados must fill
' cadenaCert before btnAccederCert_Click can send it. Other helpers convert Word files to PDF and
' upload a photo through a header-driven multipart POST loop.
Option Compare Text
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Imports System.Threading
Imports System.Net
Imports System.Drawing.Printing
Imports System.Security.Cryptography.X509Certificates
Imports System.Data.SqlClient
Imports SignLib
Imports System.Threading.Thread
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports Anoto.Live.InkConverter
Imports System.Net.Security
Imports XCrypt
Imports Microsoft.Office.Interop

Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starting the timer hands progress and timeout to TimerWEBFirmaWacom_Tick; the ".." in the
    ''' text gives that handler dots to animate.
    ''' </summary>
    Private Sub navegandoFirmaWacom(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles WebBrowserFirmaWacom.Navigating
        EscribirLogFicheros("Inicio de la recepción, información firma wacom", "")
        TimerWEBFirmaWacom.Start()
        mostrarTextoFirmaWacom("Conectando, espere..")
    End Sub

    ''' <summary>
    ''' estadoImpresion separates the first navigation, which hides the progress label and reveals
    ''' the browser, from later ones, which only report that a file is arriving.
    ''' </summary>
    Private Sub navegado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles WebBrowser1.Navigated
        If Not (estadoImpresion) Then
            lblProgreso.Text = ""
            lblProgreso.Visible = False
            WebBrowser1.Visible = True
            ' Lets the label and browser repaint before the flag changes.
            Application.DoEvents()
            estadoImpresion = True
        Else
            mostrarTextoWEB("Recibiendo fichero..")
        End If
    End Sub

    ''' <summary>
    ''' Closing the window only hides it and removes it from the taskbar, so the process keeps
    ''' running; a real close needs cierre set True first, or a Windows shutdown.
    ''' </summary>
    Private Sub Minimizar(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.WindowsShutDown Then Exit Sub
        If Not cierre Then
            e.Cancel = True
            Me.ShowInTaskbar = False
            Me.WindowState = FormWindowState.Minimized
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' With Shift held, configuration mode is switched on and saved before the info window opens;
    ''' the summary reads My.Settings, so unsaved text box edits do not appear.
    ''' </summary>
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        If shiftActivo Then
            chkConfiguracion.Checked = True
            guardarconfig()
            MsgBox("Configuración activada, reinicie el renmevex", MsgBoxStyle.Information)
        End If
        verError.txtError.Text = "Versión: " + My.Application.Info.Version.ToString + vbNewLine & "Ruta escucha: " & My.Settings.RutaEscucha & vbNewLine & "URL envío: " & My.Settings.URL & vbNewLine & "URL impresión: " & My.Settings.URLImpresion & vbNewLine & "Impresora: " & My.Settings.Impresora & vbNewLine & "Método Impresión:" & My.Settings.MetodoImpresion & vbNewLine & "Id Puesto:" & My.Settings.IDPuesto
        verError.Text = "Información de RenmeVex"
        verError.Show()
    End Sub

    ''' <summary>
    ''' The dialog result is not checked; a cancel leaves SelectedPath empty, so the text box keeps
    ''' its value.
    ''' </summary>
    Private Sub butCambiarFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCambiarFolder.Click
        Dim FD As New System.Windows.Forms.FolderBrowserDialog
        FD.ShowDialog()
        If Not (String.Compare(FD.SelectedPath, String.Empty) = 0) Then
            ' The trailing backslash lets callers append a file name directly, for example
            ' "C:\Entrada" becomes "C:\Entrada\".
            If Not (FD.SelectedPath.EndsWith("\")) Then
                txtRutaEscucha.Text = FD.SelectedPath & "\"
            Else
                txtRutaEscucha.Text = FD.SelectedPath
            End If
        End If
    End Sub


    Private Sub RadioPs2Write_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioPs2Write.CheckedChanged

    End Sub

    ''' <summary>
    ''' The nine bytes at positions 4 through 12 must match the nine ASCII characters given; the
    ''' array needs at least 13 bytes or indexing throws, and the non-short-circuit And evaluates
    ''' every comparison.
    ''' </summary>
    Function comprobarStf2(ByRef strArr() As Byte) As Boolean
        Dim result As Boolean = False
        If strArr(4) = Asc("A"c) And strArr(5) = Asc("n"c) And strArr(6) = Asc("o"c) And strArr(7) = Asc("t"c) And strArr(8) = Asc("o"c) And strArr(9) = Asc(" "c) And strArr(10) = Asc("S"c) And strArr(11) = Asc("T"c) And strArr(12) = Asc("F"c) Then result = True

        Return result
    End Function

    Private Sub btnSeleccionarPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionarPDF.Click
        Dim FD As New System.Windows.Forms.OpenFileDialog
        FD.Filter = "Ficheros PDF|*.pdf"
        FD.ShowDialog()
        ' A cancelled dialog leaves FileName empty, so nothing is copied.
        If Not (String.Compare(FD.FileName, String.Empty) = 0) Then

            Dim fichero As New FileInfo(FD.FileName)
            Try
                ' This copies into the saved watch folder, not the text box, and overwrites a file
                ' with the same name. A failed copy is shown to the user.
                fichero.CopyTo(My.Settings.RutaEscucha & fichero.Name, True)
            Catch ex As Exception
                MsgBox("No se ha podido copiar " & fichero.Name & ": " & ex.Message, vbOKOnly + vbCritical)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Setting an effect is what allows the drop; only file-list drags are accepted, and other data
    ''' leaves the effect at None.
    ''' </summary>
    Private Sub btnSeleccionarPDF_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles btnSeleccionarPDF.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        End If
    End Sub

    ''' <summary>
    ''' Each dropped path is copied on its own, of any extension, so one failure is reported and the
    ''' loop goes on with the rest.
    ''' </summary>
    Private Sub btnSeleccionarPDF_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles btnSeleccionarPDF.DragDrop
        Dim source() As String = e.Data.GetData(DataFormats.FileDrop)
        For Each ficherodrop As String In source
            If Not (String.Compare(ficherodrop, String.Empty) = 0) Then
                Dim fichero As New FileInfo(ficherodrop)
                Try
                    fichero.CopyTo(My.Settings.RutaEscucha & fichero.Name, True)
                Catch ex As Exception
                    MsgBox("No se ha podido copiar " & fichero.Name & ": " & ex.Message, vbOKOnly + vbCritical)
                End Try
            End If
        Next
    End Sub

    Private Sub btnCambiarFolderEnvio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' txtURLImpresion can hold either an http address or a local genps.exe path; the web buttons
    ''' tell these apart with StartsWith("http").
    ''' </summary>
    Private Sub butCambiarImpresion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCambiarImpresion.Click
        Dim FD As New System.Windows.Forms.OpenFileDialog
        FD.Filter = "genps.exe|genps.exe"
        FD.ShowDialog()
        If Not (String.Compare(FD.FileName, String.Empty) = 0) Then

            Try
                ' The path is stored lowercase.
                Me.txtURLImpresion.Text = FD.FileName.ToLower
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' This starts a new Word instance through late binding and closes it at the end. A4 is set
    ''' only on the open document before export. The document is not saved, and failures are only
    ''' logged, so callers can only check whether the output file exists.
    ''' </summary>
    Sub WordToPdf(ficheroWord As String, ficheroSalida As String)


        Dim doc As Word.Document
        Dim app As Word.Application



        Try
            ' Late binding needs Word installed; a creation failure lands in the Catch and is only
            ' logged.
            app = CreateObject("Word.Application")


            doc = app.Documents.Open(ficheroWord)
            doc.PageSetup.PaperSize = Word.WdPaperSize.wdPaperA4
            doc.ExportAsFixedFormat(ficheroSalida, Word.WdExportFormat.wdExportFormatPDF)


            doc.Close()


        Catch ex As Exception
            EscribirLogFicheros("Error al convertir Fichero WORD " & ex.Message, "ERROR")
            ' Closes a document that opened before the failure, ahead of Finally quitting Word.
            If doc IsNot Nothing Then doc.Close()
            ' Exit Sub inside Catch still runs the Finally block.
            Exit Sub
        Finally
            ' Word is closed and the references are dropped here.
            If app IsNot Nothing Then app.Quit()
            app = Nothing

            doc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' This uses the same algorithm and key as Desencriptar and must stay in step with it and with
    ''' the pages that read the usuario parameter.
    ''' </summary>
    Public Function Encriptar(ByVal strTexto As String) As String

        ' A fresh engine is built and keyed on each call, so nothing is shared between calls.
        Dim objxCrypt As New XCrypt.XCryptEngine
        objxCrypt.InitializeEngine(XCrypt.XCryptEngine.AlgorithmType.AES256)
        objxCrypt.Key = "<CLAVE_CIFRADO>"
        Return objxCrypt.Encrypt(strTexto)

    End Function

    ''' <summary>
    ''' Inverse of Encriptar; it only recovers text encrypted with the same algorithm and key.
    ''' </summary>
    Public Function Desencriptar(ByVal strCripto As String) As String
        Dim objxCrypt As New XCrypt.XCryptEngine
        objxCrypt.InitializeEngine(XCrypt.XCryptEngine.AlgorithmType.AES256)
        objxCrypt.Key = "<CLAVE_CIFRADO>"
        Return objxCrypt.Decrypt(strCripto)

    End Function

    ''' <summary>
    ''' Reads the current user's personal store and builds cadenaCert as "00#subject#01#subject..."
    ''' from certificates whose Key Usage includes digital signature; with two such certificates the
    ''' result looks like "00#Name A, O=X#01#Name B".
    ''' </summary>
    Private Sub obtenerCertificados()
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        Dim indice As Integer = 0
        Dim textoCert As String
        store.Open(OpenFlags.ReadOnly)
        cadenaCert = ""
        For Each cert As X509Certificate2 In store.Certificates
            For Each extension As X509Extension In cert.Extensions
                ' The extension's friendly name depends on the Windows language, hence the English
                ' and Spanish names; the VB "=" here ignores case under Option Compare Text.
                If (extension.Oid.FriendlyName = "Key Usage") Or (extension.Oid.FriendlyName = "Uso de la clave") Then
                    Dim keyextension As X509KeyUsageExtension = DirectCast(extension, X509KeyUsageExtension)

                    ' KeyUsages.ToString lists the set flags by name, for example
                    ' "DigitalSignature, NonRepudiation", which the lowercase Contains test then
                    ' matches.
                    textoCert = keyextension.KeyUsages.ToString

                    If textoCert.ToLower.Contains("digitalsignature") Then

                        'Se ha encontrado un certificado que sirve para firmar

                        If String.Compare(cadenaCert, String.Empty) = 0 Then
                            ' Only the "CN=" text is removed; other name parts such as "O=" stay
                            ' in the entry.
                            cadenaCert = indice.ToString("00") & "#" & cert.SubjectName.Name.Replace("CN=", "")
                        Else
                            cadenaCert = cadenaCert & "#" & indice.ToString("00") & "#" & cert.SubjectName.Name.Replace("CN=", "")
                        End If
                        ' indice counts only matching certificates, so it is the position in
                        ' cadenaCert, not in the store.
                        indice += 1
                        ' Leaving after the first match keeps a certificate from being listed
                        ' twice.
                        Exit For
                    End If
                End If
            Next
        Next
        EscribirLogFicheros("CadenaCert: " & cadenaCert, "")
    End Sub

    Private Sub btnAccederCert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccederCert.Click

        ' The check reads the text box, while the address is built from the saved setting.
        If txtURLImpresion.Text.StartsWith("http") Then
            If Not (String.Compare(cadenaCert, String.Empty) = 0) Then
                Dim bytesCert As Byte() = ASCIIEncoding.UTF8.GetBytes(cadenaCert)
                Dim bytesPass As Byte()
                Dim datoPass As String = Me.txtUsuarioCert.Text & ";" & Me.txtPasswordCert.Text
                ' The credentials travel as "user;password", encrypted and then Base64-encoded, in
                ' the body of a POST rather than in the address.
                bytesPass = ASCIIEncoding.UTF8.GetBytes(Encriptar(datoPass))
                WebBrowserCert.Navigate(My.Settings.URLImpresion.Substring(0, My.Settings.URLImpresion.LastIndexOf("/")) & "/firmadigital.aspx?cert=" & Convert.ToBase64String(bytesCert) & "&idpuesto=" & My.Settings.IDPuesto, "", Encoding.ASCII.GetBytes("usuario=" & Uri.EscapeDataString(Convert.ToBase64String(bytesPass))), "Content-Type: application/x-www-form-urlencoded")
                WebBrowserCert.Update()
                Exit Sub
            Else
                mostrarTextoCertificado("No hay certificados instalados en este equipo")
            End If
        Else
            mostrarTextoCertificado("No se ha podido cargar la página de  configúrela correctamente")
        End If

    End Sub

    ''' <summary>
    ''' Hiding the page also wipes the typed credentials.
    ''' </summary>
    Private Sub btnCerrarCert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrarCert.Click
        WebBrowserCert.Visible = False
        txtUsuarioCert.Text = ""
        txtPasswordCert.Text = ""
    End Sub

    Private Sub btnCerrarFirmaWacom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrarFirmaWacom.Click
        WebBrowserFirmaWacom.Visible = False
        txtUsuarioFirmaWacom.Text = ""
        txtPasswordFirmaWacom.Text = ""
    End Sub
    ''' <summary>
    ''' Each tick toggles the label between one and two dots, e.g. "Recibiendo fichero.." and
    ''' "Recibiendo fichero."; text without a dot does not change.
    ''' </summary>
    Private Sub TimerWEB_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerWEB.Tick
        contadorWEB += 1
        If lblProgreso.Text.Contains("..") Then
            mostrarTextoWEB(lblProgreso.Text.Replace("..", "."))
        Else
            mostrarTextoWEB(lblProgreso.Text.Replace(".", ".."))
        End If

        ' The counter grows once per tick, so the wait is TIMEOUTWEB+1 ticks times the timer
        ' interval; on timeout the browser and timer stop and the counter is reset for the next
        ' try.
        If contadorWEB > TIMEOUTWEB Then
            WebBrowser1.Stop()
            TimerWEB.Stop()
            contadorWEB = 0
            mostrarTextoWEB("No se ha podido conectar con la página de impresión, compruebe la url en la sección de configuración")
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as TimerWEB_Tick, with its own counter and label for the certificate page.
    ''' </summary>
    Private Sub TimerWEBCert_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerWEBCert.Tick
        contadorWEBCert += 1
        If lblProgresoCert.Text.Contains("..") Then
            mostrarTextoCertificado(lblProgresoCert.Text.Replace("..", "."))
        Else
            mostrarTextoCertificado(lblProgresoCert.Text.Replace(".", ".."))
        End If

        If contadorWEBCert > TIMEOUTWEB Then
            WebBrowserCert.Stop()
            TimerWEBCert.Stop()
            contadorWEBCert = 0
            mostrarTextoCertificado("No se ha podido conectar con la página de certificación, compruebe la url en la sección de configuración")
        End If

    End Sub


    ''' <summary>
    ''' Same pattern again for the FirmaWacom page, sharing only the TIMEOUTWEB limit.
    ''' </summary>
    Private Sub TimerWEBFirmaWacom_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerWEBFirmaWacom.Tick
        contadorWEBFirmaWacom += 1
        If lblProgresoFirmaWacom.Text.Contains("..") Then
            mostrarTextoFirmaWacom(lblProgresoFirmaWacom.Text.Replace("..", "."))
        Else
            mostrarTextoFirmaWacom(lblProgresoFirmaWacom.Text.Replace(".", ".."))
        End If

        If contadorWEBFirmaWacom > TIMEOUTWEB Then
            WebBrowserFirmaWacom.Stop()
            TimerWEBFirmaWacom.Stop()
            contadorWEBFirmaWacom = 0
            mostrarTextoFirmaWacom("No se ha podido conectar con la página de Firma Wacom, compruebe la url de impresión en la sección de configuración")
        End If

    End Sub

    Private Sub txtPasswordCert_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPasswordCert.KeyDown

        ' KeyData only equals Keys.Enter when no modifier is held, unlike the KeyCode test used
        ' for the FirmaWacom password.
        If e.KeyData = Keys.Enter Then
            btnAccederCert_Click(sender, e)
        End If
    End Sub

    Private Sub ToolStripStatusLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripStatusLabel1.Click
        Try
            ' A clipboard failure is swallowed, and the message box below runs either way.
            Clipboard.SetText(ToolStripStatusLabel1.Text)
        Catch ex As Exception

        End Try

        MsgBox("Información copiada al portapapeles")

    End Sub


    ''' <summary>
    ''' Works like btnAccederCert_Click without the certificate list: the same encrypted body is
    ''' posted to FirmaWacom.aspx beside the saved print URL.
    ''' </summary>
    Private Sub btnAccederEnviarWacom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccederFirmaWacom.Click

        If txtURLImpresion.Text.StartsWith("http") Then
            Dim bytesPass As Byte()
            Dim datoPass As String = Me.txtUsuarioFirmaWacom.Text & ";" & Me.txtPasswordFirmaWacom.Text
            bytesPass = ASCIIEncoding.UTF8.GetBytes(Encriptar(datoPass))
            WebBrowserFirmaWacom.Navigate(My.Settings.URLImpresion.Substring(0, My.Settings.URLImpresion.LastIndexOf("/")) & "/FirmaWacom.aspx?idpuesto=" & My.Settings.IDPuesto, "", Encoding.ASCII.GetBytes("usuario=" & Uri.EscapeDataString(Convert.ToBase64String(bytesPass))), "Content-Type: application/x-www-form-urlencoded")
            WebBrowserFirmaWacom.Update()
        Else
            mostrarTextoFirmaWacom("No se ha podido cargar la página de envío a wacom, configúrela correctamente en la sección URL IMPRESIÓN")
        End If

    End Sub

    Private Sub butCambiarAdobe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCambiarAdobe.Click
        Dim FD As New System.Windows.Forms.OpenFileDialog
        FD.Filter = "Ejecutable Adobe Reader|*.exe"
        FD.ShowDialog()
        If Not (String.Compare(FD.FileName, String.Empty) = 0) Then

            Try
                ' Unlike the genps.exe path, this path keeps its original case.
                Me.txtRutaAdobe.Text = FD.FileName
            Catch ex As Exception
            End Try
        End If

    End Sub


    Private Sub txtPasswordFirmaWacom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPasswordFirmaWacom.KeyPress

    End Sub

    Private Sub txtPasswordFirmaWacom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPasswordFirmaWacom.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnAccederEnviarWacom_Click(sender, e)
        End If
    End Sub

    Delegate Sub VerSiHayPGCsEnPgcKOD()

    ''' <summary>
    ''' The viewer path is saved to settings at once; checking uses the fixed install path when it
    ''' exists and otherwise asks for the executable.
    ''' </summary>
    Private Sub chkVisorTrazos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkVisorTrazos.CheckedChanged

        If Me.chkVisorTrazos.Checked Then


            If Not (System.IO.File.Exists("C:\Program Files (x86)\Pelvalia\HDVisorTrazos\HDVisorTrazos.exe")) Then

                Dim FD As New System.Windows.Forms.OpenFileDialog

                FD.Filter = "HDVisorTrazos.exe|HDVisorTrazos.exe"

                FD.ShowDialog()



                If Not (String.Compare(FD.FileName, String.Empty) = 0) Then


                    Try

                        My.Settings.VisorTrazos = FD.FileName

                        My.Settings.Save()

                    Catch ex As Exception

                    End Try

                Else

                    ' Unchecking raises this handler again with Checked False, which clears and
                    ' saves the setting.
                    Me.chkVisorTrazos.Checked = False

                End If

            Else


                My.Settings.VisorTrazos = "C:\Program Files (x86)\Pelvalia\HDVisorTrazos\HDVisorTrazos.exe"

                My.Settings.Save()

            End If

        Else


            My.Settings.VisorTrazos = ""

            My.Settings.Save()

        End If
    End Sub

    ''' <summary>
    ''' Returns the first line of the last confirmation reply, "000..." when the user cancels, or
    ''' "001" plus the error message. The outer loop asks for another file while a response header
    ''' value is FILEATTACH or IMACQ. The inner loop answers each CONFIRMATION prompt.
    ''' </summary>
    Private Function enviarFoto(ByVal baseURL As String) As String
        Dim respuesta As String
        Dim redireccionar As Boolean = False
        Dim sigueEnviando As Boolean = False
        Dim seguirRespondiendo As Boolean
        Try
            Do

                Using dlgAbrirFichero As New OpenFileDialog()
                    dlgAbrirFichero.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                    ' Multipart parsing relies on this fixed boundary, which must not appear
                    ' inside the file bytes.
                    Dim boundary As String = "*****++++++************++++++++++++"
                    dlgAbrirFichero.Filter = "jpg files (*.jpg)|*.*"

                    dlgAbrirFichero.Multiselect = False
                    dlgAbrirFichero.FilterIndex = 2

                    dlgAbrirFichero.RestoreDirectory = True
                    If dlgAbrirFichero.ShowDialog() = DialogResult.OK Then
                        ' This callback is set on the process-wide ServicePointManager, so it
                        ' affects every later HTTPS request, not just this one.
                        ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(Function(s, cert, chain, errores) errores = SslPolicyErrors.None)
                        Dim sWebRqst As HttpWebRequest = CType(WebRequest.Create(baseURL), HttpWebRequest)


                        ' A filled proxy field routes through that proxy with the typed
                        ' credentials, and Expect100Continue False sends the body without waiting
                        ' for a 100 reply; otherwise the Windows logon credentials are used.
                        If Not (String.Compare(txtUrlProxy.Text, String.Empty) = 0) Then
                            Dim myProxy As New WebProxy()
                            Dim newUri As New Uri(txtUrlProxy.Text)
                            myProxy.Address = newUri
                            myProxy.Credentials = New NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
                            sWebRqst.Proxy = myProxy
                            sWebRqst.ServicePoint.Expect100Continue = False
                        Else
                            sWebRqst.UseDefaultCredentials = True
                            sWebRqst.Credentials = CredentialCache.DefaultCredentials
                        End If
                        sWebRqst.Method = "POST"
                        sWebRqst.ContentType = "multipart/form-data; boundary=" + boundary
                        ' 600000 ms (ten minutes) for the response and 500000 ms for stream reads
                        ' and writes.
                        sWebRqst.Timeout = 600000
                        sWebRqst.ReadWriteTimeout = 500000
                        ' The whole body is built in memory: opening boundary, a part header named
                        ' attachedFile carrying the file name, a blank line, the raw bytes, then
                        ' the closing "--boundary--".
                        Dim requestStream As New MemoryStream()

                        Dim formDataBoundary As String = "--" + boundary + vbCr & vbLf
                        Dim formDataBoundaryBytes As Byte() = ASCIIEncoding.ASCII.GetBytes(formDataBoundary)
                        requestStream.Write(formDataBoundaryBytes, 0, formDataBoundaryBytes.Length)

                        Dim headerTemplate As String = "Content-Disposition: form-data; name=""{0}""; filename=""{1}""" + vbCr & vbLf + vbCr & vbLf
                        ' SafeFileName has no folder; ASCII encoding turns any non-ASCII character
                        ' in it into "?".
                        Dim header As String = String.Format(headerTemplate, "attachedFile", dlgAbrirFichero.SafeFileName)
                        Dim headerbytes As Byte() = ASCIIEncoding.ASCII.GetBytes(header)
                        requestStream.Write(headerbytes, 0, headerbytes.Length)

                        Dim fileBytes As Byte() = File.ReadAllBytes(dlgAbrirFichero.FileName)
                        requestStream.Write(fileBytes, 0, fileBytes.Length)

                        Dim formDataTemplate As String = vbCrLf & "--" & boundary & "--" & vbCrLf
                        Dim formDataBytes As Byte() = ASCIIEncoding.ASCII.GetBytes(formDataTemplate)
                        requestStream.Write(formDataBytes, 0, formDataBytes.Length)

                        Dim requestStreamBuf As Stream = sWebRqst.GetRequestStream()
                        requestStream.Position = 0

                        ' VB array bounds are upper indexes, so Length - 1 gives exactly Length
                        ' bytes, e.g. New Byte(2047) for a 2048-byte body.
                        Dim tempBuffer As Byte() = New Byte(requestStream.Length - 1) {}
                        requestStream.Read(tempBuffer, 0, tempBuffer.Length)
                        requestStream.Close()
                        requestStreamBuf.Write(tempBuffer, 0, tempBuffer.Length)

                        requestStreamBuf.Close()
                        EscribirLogFicheros("RenmeVex.log", "-Envio de foto correcto ")


                        ' An error status makes GetResponse throw, which ends in the "001" return.
                        Dim webResponse As WebResponse = sWebRqst.GetResponse()
                        Do
                            redireccionar = False
                            ' baseURL and the flags are reset each pass, so only the current
                            ' response's headers choose the next step.
                            baseURL = String.Empty
                            Dim texto As String = String.Empty
                            seguirRespondiendo = False
                            sigueEnviando = False
                            For i As Integer = 0 To webResponse.Headers.Count - 1
                                ' The Actions value is appended to the BaseURL value, so BaseURL
                                ' must come first in the collection or it overwrites the appended
                                ' text.
                                If (String.Compare(webResponse.Headers.Keys.Item(i).ToString(), "Router-Interaction-BaseURL") = 0) Then
                                    baseURL = webResponse.Headers.Item(i)
                                End If
                                If (String.Compare(webResponse.Headers.Keys.Item(i).ToString(), "Router-Interaction-Actions") = 0) Then
                                    baseURL = baseURL + webResponse.Headers.Item(i)
                                End If
                                ' These tests look at header values, not names, so any header
                                ' carrying one of these words counts; String.Compare is
                                ' case-sensitive and ignores Option Compare Text.
                                If (String.Compare(webResponse.Headers.Item(i).ToString(), "FILEATTACH") = 0 Or String.Compare(webResponse.Headers.Item(i).ToString(), "IMACQ") = 0) Then
                                    sigueEnviando = True
                                End If

                                If (String.Compare(webResponse.Headers.Item(i).ToString(), "CONFIRMATION") = 0) Then
                                    seguirRespondiendo = True
                                End If


                                If (String.Compare(webResponse.Headers.Keys.Item(i).ToString(), "Router-Interaction-Instruction") = 0) Then
                                    texto = webResponse.Headers.Item(i)
                                End If
                            Next
                            If seguirRespondiendo Then
                                ' The answer is appended as a query parameter, so the address from
                                ' the headers must already contain a "?".
                                Dim resp As Boolean = MessageBox.Show(texto, "Iteración", MessageBoxButtons.YesNo) = DialogResult.Yes
                                If resp Then
                                    baseURL = baseURL & "&VALUE=YES"
                                Else
                                    baseURL = baseURL & "&VALUE=NO"
                                End If
                                Dim sWebRqstConf As HttpWebRequest = CType(WebRequest.Create(baseURL), HttpWebRequest)
                                If Not (String.Compare(txtUrlProxy.Text, String.Empty) = 0) Then
                                    Dim myProxy As New WebProxy()
                                    Dim newUri As New Uri(txtUrlProxy.Text)
                                    myProxy.Address = newUri
                                    myProxy.Credentials = New NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
                                    sWebRqstConf.Proxy = myProxy
                                    sWebRqstConf.ServicePoint.Expect100Continue = False
                                Else
                                    sWebRqstConf.UseDefaultCredentials = True
                                    sWebRqstConf.Credentials = CredentialCache.DefaultCredentials
                                End If
                                sWebRqstConf.Method = "POST"
                                sWebRqstConf.Timeout = 600000
                                sWebRqstConf.ReadWriteTimeout = 500000
                                ' The confirmation is an empty POST, so no request stream is
                                ' opened.
                                sWebRqstConf.ContentLength = 0


                                ' The previous response is closed before the new one replaces it,
                                ' and the new one's headers feed the next inner pass.
                                webResponse.Close()
                                webResponse = sWebRqstConf.GetResponse()
                                ' Code page 1252, and only the first line is read; the rest of the
                                ' body is ignored.
                                Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

                                Dim Reader As New StreamReader(webResponse.GetResponseStream(), encoding)
                                respuesta = Reader.ReadLine()
                                Reader.Close()

                            End If
                        Loop While seguirRespondiendo
                        ' Closes the last response before a possible next file.
                        webResponse.Close()

                    Else
                        ' sigueEnviando keeps the value from the previous response here, so a
                        ' cancel after a FILEATTACH or IMACQ reply opens the dialog again.
                        respuesta = "000No se ha enviado la foto"
                        EscribirLogFicheros("subir foto", "No se ha enviado la foto")
                    End If

                End Using
            Loop While sigueEnviando

            ' This is Nothing when no confirmation reply was read. Any exception, including a bad
            ' proxy address, is logged and returned as a pending send (001).
            Return respuesta
        Catch ex As Exception
            EscribirLogFicheros("Error al subir foto", ex.Message)
            Return "001" & ex.Message
        End Try

    End Function

End Class
