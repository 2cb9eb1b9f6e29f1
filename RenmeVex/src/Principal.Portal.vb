' Handles page loads from two embedded web browsers: one supplies PDFs to sign with a user
' certificate, the other supplies a file to send to a printer. On the certificate side, each
' base64 PDF from the page is written to a temporary file and signed with a certificate picked by
' index from the current user's personal store. The signed copy is then passed to
' enviarCertificado and deleted. On the print side, the decoded file goes to impresion, which runs
' an external printing program, and the browser then reloads the print URL. Each Navigating
' handler starts a watchdog timer and shows progress, and the matching DocumentCompleted handler
' stops that timer and resets its counter. estadoImpresion chooses the progress text shown while
' the print page loads.
Option Compare Text

Imports System.Drawing.Printing
Imports System.IO
Imports SignLib
Imports SignLib.Pdf
Imports System.Threading
Imports System.Linq
Imports System.Security.Cryptography.X509Certificates

Partial Public Class Principal
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The signing page reports its results in labels with fixed ids. Only the status label and the
    ''' file label are checked for Nothing. The labels for path, certificate, position, reason,
    ''' location and visibility are read without checks, so the page must send all of them whenever
    ''' it sends files.
    ''' </summary>
    Private Sub DocumentoCompletoCert(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowserCert.DocumentCompleted
        ' Monitor locks are reentrant, so this lock only keeps other threads out. A nested
        ' completion on the UI thread would still enter.
        SyncLock DocumentoCompletoCertificado
            Dim encontrado As Boolean = False
            Dim i As Integer
            ' The page has arrived, so the watchdog that navegandoCert started is stopped and its
            ' counter is cleared.
            TimerWEBCert.Stop()
            contadorWEBCert = 0
            btnCerrarCert.Visible = True
            EscribirLogFicheros("Dentro de DocumentoCompletoCert ", "")

            Dim rutaFichero As HtmlElement = WebBrowserCert.Document.GetElementById("Maincontent_lblRutaFichero")
            Dim certSelect As HtmlElement = WebBrowserCert.Document.GetElementById("Maincontent_lblCertSelect")
            Dim posFirma As HtmlElement = WebBrowserCert.Document.GetElementById("Maincontent_lblPosicionFirma")
            Dim motivo As HtmlElement = WebBrowserCert.Document.GetElementById("Maincontent_lblFirmaMotivo")
            Dim lugar As HtmlElement = WebBrowserCert.Document.GetElementById("Maincontent_lblFirmaLugar")
            Dim visible As HtmlElement = WebBrowserCert.Document.GetElementById("Maincontent_lblFirmaVisible")
            Dim estado As HtmlElement = WebBrowserCert.Document.GetElementById("Maincontent_lblLogin")
            Dim estado2 As HtmlElement = WebBrowserCert.Document.GetElementById("Maincontent_lblLogin2")
            Dim errorFirma As Boolean = False
            ' When both login labels are present, lblLogin2 takes precedence over lblLogin as the
            ' status source.
            If estado2 IsNot Nothing Then
                estado = estado2
            End If
            Dim fichFirma As HtmlElement = WebBrowserCert.Document.GetElementById("Maincontent_lblFicheroFirma")
            i = 0
            If estado IsNot Nothing Then
                If estado.InnerText IsNot Nothing Then
                    ' String.Compare is case-sensitive and ignores Option Compare Text, so only
                    ' the exact text "OK" starts signing. Any other text is shown as the error
                    ' message.
                    If String.Compare(estado.InnerText, "OK") = 0 Then
                        Me.lblProgresoCert.Visible = False
                        WebBrowserCert.Visible = True
                        If fichFirma IsNot Nothing Then
                            If fichFirma.InnerText IsNot Nothing Then
                                EscribirLogFicheros("Longitud de los ficheros recibidos " & fichFirma.InnerText.Length, "")
                                ' The base64 alphabet has no ";", so splitting is unambiguous. The
                                ' i-th file pairs with the i-th "@"-separated position entry and
                                ' the i-th ";"-separated destination in lblRutaFichero. For
                                ' example, "AAA;BBB" with "1@10;20;100;50" places file 0 by preset
                                ' 1 and file 1 in a rectangle.
                                Dim ficheros = fichFirma.InnerText.Split(";")

                                EscribirLogFicheros("Ficheros a recibir " & ficheros.Count, "")
                                EscribirLogFicheros(posFirma.InnerText, "lblPosicionFirma ")
                                Dim matrizPosiciones = posFirma.InnerText.Split("@")
                                For Each strfichero In ficheros
                                    encontrado = False
                                    ' The temporary name joins the current date-time parts without
                                    ' padding, under the ps folder. The signed copy is named by
                                    ' replacing ".pdf" with "_fdo.pdf".
                                    Dim ficheroCertPdf = PathAplicacion & "ps\" & Now.Year.ToString & Now.Month.ToString & Now.Day.ToString & Now.Hour.ToString & Now.Minute.ToString & Now.Second.ToString & Now.Millisecond.ToString & ".pdf"
                                    ' The stream is created before decoding, so a file exists even
                                    ' when decoding fails. Both branches close it.
                                    Dim fichCert As New System.IO.FileStream(ficheroCertPdf, IO.FileMode.Create)
                                    Dim decodificado As Boolean = False

                                    Dim binariofichero() As Byte
                                    ' Base64decode reports failure as False instead of throwing,
                                    ' so a bad entry skips only that file.
                                    decodificado = Base64decode(strfichero, binariofichero)
                                    If decodificado Then
                                        fichCert.Write(binariofichero, 0, binariofichero.Length) ''Se cargar el binario
                                        fichCert.Close()
                                        EscribirLogFicheros("Fichero a firmar almacenado ", ficheroCertPdf)
                                        mostrarTextoCertificado("Firmando fichero " & (i + 1).ToString & " de " & ficheros.Count & "..")

                                        EscribirLogFicheros("Inicio firma", ficheroCertPdf)

                                        ' A new signature object is built for each file, so
                                        ' settings from the previous file do not carry over.
                                        Dim pdfSignature = New PdfSignature("YOUR-SIGNLIB-LICENSE-KEY")

                                        ' Set signature options.
                                        pdfSignature.HashAlgorithm = HashAlgorithm.Sha256                                        ' Prefer SHA256 hash algorithm.
                                        ' The signature uses SHA-256 and the CAdES standard, and
                                        ' the LTV level is set by casting a fixed integer to the
                                        ' enum.
                                        pdfSignature.SignatureStandard = PdfSignatureStandard.Cades
                                        pdfSignature.PadesLtvLevel = CType(2, PadesLtvLevel)

                                        ' Load PDF file.
                                        pdfSignature.LoadPdfDocument(ficheroCertPdf)

                                        ' i moves forward once per file, even when decoding fails,
                                        ' so positions and destinations stay aligned with files.
                                        EscribirLogFicheros(matrizPosiciones(i), " Posiciones documento " & (i + 1).ToString)
                                        Dim matriz() As String = matrizPosiciones(i).Split(";")


                                        ' The case depends on how many ";" tokens there are. Split
                                        ' always returns at least one element, so an empty entry
                                        ' takes the one-token branch. "5" sets a preset position.
                                        ' "10;20;100;50" places that rectangle on every page.
                                        ' "10;20;100;50;2" places it on page 2 only. Two, three or
                                        ' six or more tokens fall back to the fixed default
                                        ' preset.
                                        If matriz.Length = 0 Then
                                            pdfSignature.SignaturePosition = CType(3, SignLib.Pdf.SignaturePosition)
                                        ElseIf matriz.Length = 1 Then
                                            ' The integer is assigned directly to the enum
                                            ' property through implicit conversion.
                                            pdfSignature.SignaturePosition = CInt(matriz(0))
                                        ElseIf matriz.Length = 4 Then
                                            Dim x, y, widthSignature, heightSignature As Integer
                                            x = CInt(matriz(0))
                                            y = CInt(matriz(1))
                                            widthSignature = CInt(matriz(2))
                                            heightSignature = CInt(matriz(3))
                                            pdfSignature.SignatureAdvancedPosition = New Rectangle(x, y, widthSignature, heightSignature)
                                            pdfSignature.SignatureAppearsOnAllPages = True
                                        ElseIf matriz.Length = 5 Then
                                            Dim x, y, widthSignature, heightSignature As Integer
                                            x = CInt(matriz(0))
                                            y = CInt(matriz(1))
                                            widthSignature = CInt(matriz(2))
                                            heightSignature = CInt(matriz(3))
                                            pdfSignature.SignatureAdvancedPosition = New Rectangle(x, y, widthSignature, heightSignature)
                                            pdfSignature.SignatureAppearsOnAllPages = False
                                            pdfSignature.SignaturePage = CInt(matriz(4))
                                        Else
                                            pdfSignature.SignaturePosition = CType(3, SignLib.Pdf.SignaturePosition)
                                        End If

                                        pdfSignature.SigningReason = motivo.InnerText
                                        pdfSignature.SigningLocation = lugar.InnerText
                                        ' With Option Compare Text, "=" ignores case, so "si" or
                                        ' "Si" also makes the signature visible.
                                        If visible.InnerText = "SI" Then
                                            pdfSignature.VisibleSignature = True
                                        Else
                                            pdfSignature.VisibleSignature = False
                                        End If

                                        encontrado = False
                                        errorFirma = False
                                        ' lblCertSelect is a zero-based index that counts only the
                                        ' certificates whose Key Usage includes digital signature,
                                        ' in store enumeration order. If the store holds A
                                        ' (signing), B (no Key Usage) and C (signing), then index
                                        ' 1 selects C.
                                        Dim Store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
                                        Dim certcont As Integer = 0
                                        Store.Open(OpenFlags.ReadOnly)
                                        EscribirLogFicheros("lblCertSelect " & certSelect.InnerText & " Entero: " & CInt(certSelect.InnerText), "")
                                        Try
                                            For Each cert As X509Certificate2 In Store.Certificates
                                                Dim ext As X509Extension
                                                For Each ext In cert.Extensions

                                                    ' FriendlyName follows the operating system
                                                    ' language, so both the English and the Spanish
                                                    ' names are accepted.
                                                    If ext.Oid.FriendlyName = "Key Usage" Or ext.Oid.FriendlyName = "Uso de la clave" Then
                                                        Dim usoClave As X509KeyUsageExtension = ext
                                                        ' KeyUsages.ToString gives the flag names joined,
                                                        ' such as "DigitalSignature, NonRepudiation", so a
                                                        ' lower-cased Contains finds the flag.
                                                        Dim keyUsage As String = usoClave.KeyUsages.ToString
                                                        If keyUsage.ToLower.Contains("digitalsignature") Then


                                                            ' "And" evaluates both sides. encontrado keeps the
                                                            ' first match, while certcont keeps counting for the
                                                            ' rest of the loop.
                                                            If certcont = CInt(certSelect.InnerText) And encontrado = False Then
                                                                EscribirLogFicheros("Asignación al documento del Certificado " & cert.GetName, "")
                                                                pdfSignature.DigitalSignatureCertificate = cert
                                                                encontrado = True
                                                                EscribirLogFicheros("Asignación correcta", "")
                                                            End If
                                                            certcont = certcont + 1
                                                        End If
                                                    End If
                                                Next


                                            Next

                                        Catch ex As Exception
                                            ' The error is reported, but execution still goes on
                                            ' to the signing attempt below.
                                            EscribirLogFicheros("Error en la elección del certificado", "")
                                            MsgBox("Error en la elección del certificado", vbOKOnly + vbCritical)
                                        End Try

                                        Try
                                            EscribirLogFicheros("Escribir pdf firmado " & ficheroCertPdf.Replace(".pdf", "_fdo.pdf"), "")
                                            ' The source temporary file is deleted only after the
                                            ' signed bytes are written. A failure here sets
                                            ' errorFirma, which skips the upload and the cleanup
                                            ' of the signed file.
                                            File.WriteAllBytes(ficheroCertPdf.Replace(".pdf", "_fdo.pdf"), pdfSignature.ApplyDigitalSignature())
                                            File.Delete(ficheroCertPdf)
                                        Catch ex As Exception
                                            EscribirLogFicheros("Error al escribir " & ficheroCertPdf.Replace(".pdf", "_fdo.pdf") & " " & ex.Message, "")
                                            errorFirma = True
                                            MsgBox("Error al escribir " & ficheroCertPdf.Replace(".pdf", "_fdo.pdf"))
                                        End Try

                                        If Not errorFirma Then


                                            Try
                                                mostrarTextoCertificado("Enviando fichero firmando " & (i + 1).ToString & " de " & ficheros.Count & "..")
                                                EscribirLogFicheros("Enviando fichero firmando " & (i + 1).ToString & " de " & ficheros.Count & "..", "")
                                                pdfSignature = Nothing
                                                ' The destination is the i-th ";"-separated entry of
                                                ' lblRutaFichero, so it matches the file that was
                                                ' just signed.
                                                enviarCertificado(ficheroCertPdf.Replace(".pdf", "_fdo.pdf"), rutaFichero.InnerText.Split(";")(i))
                                                EscribirLogFicheros("Enviado fichero firmado", "")
                                            Catch ex As Exception
                                                EscribirLogFicheros(ex.Message, " ERROR FIRMANDO")
                                                MsgBox(ex.Message, vbOKOnly + vbCritical)

                                            End Try

                                            Try

                                                ' Upload errors are caught above, so the signed copy
                                                ' is deleted whether or not the upload worked.
                                                File.Delete(ficheroCertPdf.Replace(".pdf", "_fdo.pdf"))
                                            Catch ex As Exception
                                                EscribirLogFicheros("Error al borrar fichero firmado" & ficheroCertPdf.Replace(".pdf", "_fdo.pdf"), "")
                                            End Try
                                        End If
                                    Else
                                        ' On a decode failure the message is shown and the loop
                                        ' goes on to the next file.
                                        fichCert.Close()
                                        MsgBox("Error en la recepción del fichero a firmar, no se ha podido recomponer base64", vbOKOnly + vbCritical)
                                        EscribirLogFicheros("Error en la recepción del fichero a firmar, no se ha podido recomponer base64 ", ficheroCertPdf)
                                    End If
                                    i = i + 1
                                Next
                                ' Once all files are handled, the browser is shown again and the
                                ' progress label is cleared.
                                WebBrowserCert.Visible = True
                                lblProgresoCert.Text = ""
                                lblProgresoCert.Visible = False
                            Else
                                WebBrowserCert.Visible = True
                                lblProgresoCert.Text = ""
                                lblProgresoCert.Visible = False

                            End If
                        End If
                    Else
                        ' Any status other than "OK" is shown as is, and no files are processed.
                        MsgBox(estado.InnerText, vbOKOnly + vbCritical)
                        Me.lblProgresoCert.Visible = False
                    End If
                End If
            Else
                MsgBox("No se ha podido acceder", vbOKOnly + vbCritical)
                Me.lblProgresoCert.Visible = False
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reads the print page's labels: lblFinalizado holds the base64 print file, lblMensaje the
    ''' result, and lblDoblecara/lblTumble the duplex settings.
    ''' </summary>
    Private Sub DocumentoCompleto(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        TimerWEB.Stop()
        contadorWEB = 0

        Dim elementoFinalizado As HtmlElement = WebBrowser1.Document.GetElementById("lblFinalizado")
        Dim elementoMensaje As HtmlElement = WebBrowser1.Document.GetElementById("lblMensaje")
        Dim elementoDoblecara As HtmlElement = WebBrowser1.Document.GetElementById("lblDoblecara")
        Dim elementoTumble As HtmlElement = WebBrowser1.Document.GetElementById("lblTumble")
        Dim duplex As Integer = 0
        Dim tumble As Integer = 0
        Dim extension As String = ".ps"

        EscribirLogFicheros("Procesando respuesta WebBrowser", "")
        ' A missing label or non-numeric text is logged, and the setting stays 0. If the duplex
        ' read throws, tumble is never read and also stays 0.
        Try
            If Not elementoDoblecara.InnerText Is Nothing Then
                duplex = CInt(elementoDoblecara.InnerText)
                EscribirLogFicheros("Duplex", "")
            End If
            If Not elementoTumble.InnerText Is Nothing Then
                EscribirLogFicheros("Tumble", "")
                tumble = CInt(elementoTumble.InnerText)
            End If
        Catch ex As Exception
            EscribirLogFicheros(ex.Message, "")
        End Try

        If elementoFinalizado IsNot Nothing Then
            If elementoFinalizado.InnerText IsNot Nothing Then



                ' Print method 3 stores the file as .pdf, and every other method stores it as .ps.
                If My.Settings.MetodoImpresion = 3 Then
                    extension = ".pdf"
                End If


                Dim ficheroSalida As String = PathAplicacion & "ps\" & Now.Year.ToString & Now.Month.ToString & Now.Day.ToString & Now.Hour.ToString & Now.Minute.ToString & Now.Second.ToString & Now.Millisecond.ToString & extension

                EscribirLogFicheros("Preparando Fichero de salida ", ficheroSalida)
                Dim fichPS As New System.IO.FileStream(ficheroSalida, IO.FileMode.Create)
                Dim decodificado As Boolean = False

                Dim binariofichero() As Byte
                EscribirLogFicheros("Decodificando fichero a imprimir", "")
                decodificado = Base64decode(elementoFinalizado.InnerText, binariofichero)
                If decodificado Then
                    fichPS.Write(binariofichero, 0, binariofichero.Length) ''Se cargar el binario
                    fichPS.Close()


                    EscribirLogFicheros("Fichero a imprimir almacenado ", ficheroSalida)
                    Me.lblProgreso.Text = "Imprimiendo"
                    ' DoEvents lets the label repaint before impresion blocks the UI thread while
                    ' printing runs.
                    Application.DoEvents()
                    impresion(ficheroSalida, duplex, tumble)
                    Me.lblProgreso.Text = "Finalizando Impresión"
                    Application.DoEvents()

                    ' Clearing estadoImpresion first makes the next Navigating show "Conectando"
                    ' and leave oTimer alone. The reload carries the station id and print method
                    ' in the query string.
                    estadoImpresion = False
                    Me.WebBrowser1.Url = New Uri(My.Settings.URLImpresion & "?idpuesto=" & My.Settings.IDPuesto & "&metodoimpresion=" & My.Settings.MetodoImpresion)
                    WebBrowser1.Visible = True
                    oTimer.Stop()
                Else
                    fichPS.Close()
                    MsgBox("Error en la recepción del fichero a imprimir", vbOKOnly + vbCritical)
                End If
            Else
                WebBrowser1.Visible = True
                lblProgreso.Text = ""
                lblProgreso.Visible = False

            End If
        Else

            WebBrowser1.Visible = True
            lblProgreso.Text = ""
            lblProgreso.Visible = False

        End If
        ' Either result reloads the print page. Only a non-"OK" message also opens verError. A
        ' missing lblMensaje throws, and the error is logged.
        Try
            If elementoMensaje.InnerText IsNot Nothing Then

                If String.Compare(elementoMensaje.InnerText, "OK") = 0 Then
                    Me.WebBrowser1.Url = New Uri(My.Settings.URLImpresion & "?idpuesto=" & My.Settings.IDPuesto & "&metodoimpresion=" & My.Settings.MetodoImpresion)
                    WebBrowser1.Update()
                    WebBrowser1.Visible = True
                    lblProgreso.Text = ""
                    lblProgreso.Visible = False

                Else
                    Me.WebBrowser1.Url = New Uri(My.Settings.URLImpresion & "?idpuesto=" & My.Settings.IDPuesto & "&metodoimpresion=" & My.Settings.MetodoImpresion)
                    WebBrowser1.Update()
                    WebBrowser1.Visible = True
                    lblProgreso.Text = ""
                    lblProgreso.Visible = False
                    verError.txtError.Text = "Error al imprimir " & elementoMensaje.InnerText
                    verError.Show()


                End If
            End If
        Catch ex As Exception
            EscribirLogFicheros(ex.Message, "")
        End Try


        lanzarimprimirPDF()
        ' esperandoImprimir is cleared only after lanzarimprimirPDF returns.
        esperandoImprimir = False
    End Sub

    ''' <summary>
    ''' Picks a program and its arguments, then runs it hidden to print ficheroSalida on the
    ''' configured or chosen printer.
    ''' </summary>
    Public Sub impresion(ByVal ficheroSalida As String, Optional ByVal iDuplex As Integer = 0, Optional ByVal iTumble As Integer = 0)


        Dim direcImprimir As String = System.Windows.Forms.Application.StartupPath & "\"

        Dim comandoImprimir As String = String.Empty
        Dim impresora As String = String.Empty
        Dim textoImprimir As String


        Dim proceso As New Diagnostics.Process()
        ' Tumble matters only with duplex. Duplex 1 with tumble 0 uses gswin32cduplex, duplex 1
        ' with tumble 1 uses gswin32cduplextumble, and duplex 0 uses the plain build whatever the
        ' tumble value.
        If iDuplex > 0 Then
            proceso.StartInfo.FileName = direcImprimir & "gswin32c\gswin32cduplex\gswin32c.exe"
            proceso.StartInfo.WorkingDirectory = direcImprimir & "gswin32c\gswin32cduplex\"
            If iTumble > 0 Then
                proceso.StartInfo.FileName = direcImprimir & "gswin32c\gswin32cduplextumble\gswin32c.exe"
                proceso.StartInfo.WorkingDirectory = direcImprimir & "gswin32c\gswin32cduplextumble\"
            End If
        Else
            proceso.StartInfo.FileName = direcImprimir & "gswin32c\gswin32c.exe"
            proceso.StartInfo.WorkingDirectory = direcImprimir & "gswin32c\"
        End If
        EscribirLogFicheros("Imprimir", proceso.StartInfo.FileName)
        EscribirLogFicheros("Imprimir", proceso.StartInfo.WorkingDirectory)
        ' With no printer configured, the user picks one. Cancelling leaves impresora empty, and
        ' nothing is printed.
        If String.Compare(My.Settings.Impresora, String.Empty) = 0 Then
            Dim imprimirdialogo As New PrintDialog
            imprimirdialogo.AllowPrintToFile = False
            imprimirdialogo.AllowSelection = False
            imprimirdialogo.AllowCurrentPage = False
            imprimirdialogo.AllowSomePages = False


            If imprimirdialogo.ShowDialog = Windows.Forms.DialogResult.OK Then
                impresora = imprimirdialogo.PrinterSettings.PrinterName
            End If
        Else
            impresora = My.Settings.Impresora
        End If

        ' The radio buttons are checked in order, and a later checked one overwrites the arguments
        ' of an earlier one. If none is checked, the arguments stay empty.
        If String.Compare(impresora, String.Empty) <> 0 Then
            If Me.RadioWinPr2.Checked Then


                ' The %printer% prefix sends mswinpr2 output to the named Windows printer, and
                ' bits per pixel come from cmbBPP, which must have a selection. NOPAUSE and BATCH
                ' make Ghostscript exit after the file, so WaitForExit returns.
                textoImprimir = "-sDEVICE=mswinpr2 -sOutputICCProfile=default_cmyk.icc -dBitsPerPixel=" & Me.cmbBPP.SelectedItem.ToString
                comandoImprimir = textoImprimir & " -sOutputFile=""%printer%" & impresora & """  -dNOPAUSE -dNoCancel -dBATCH -dSAFER -q """ & ficheroSalida & """ "

            End If
            If Me.RadioPs2Write.Checked Then
                textoImprimir = "-sDEVICE=ps2write -sOutputICCProfile=default_cmyk.icc -dBitsPerPixel=" & Me.cmbBPP.SelectedItem.ToString

                ' Same as mswinpr2, but with the ps2write device and -dNORANGEPAGESIZE added.
                comandoImprimir = textoImprimir & " -sOutputFile=""%printer%" & impresora & """  -dNOPAUSE -dNoCancel -dBATCH -dSAFER -dNORANGEPAGESIZE -q """ & ficheroSalida & """ "
            End If

            If Me.RadioDirecto.Checked Then
                ' Only the executable changes to gsview32. The working directory stays the
                ' Ghostscript folder chosen above.
                proceso.StartInfo.FileName = direcImprimir & "gswin32c\gsview32.exe"
                comandoImprimir = """" & ficheroSalida & """ -s" & impresora
            End If


            If Me.RadioAdobe.Checked Then

                If String.Compare(Me.txtRutaAdobe.Text, String.Empty) = 0 Then
                    MsgBox("No se puede imprimir - ruta de Adobe Acrobat no especificada en la configuración", )
                Else
                    proceso.StartInfo.FileName = Me.txtRutaAdobe.Text
                    ' The working directory is the configured path up to and including its last
                    ' backslash. A path with no backslash gives an empty string.
                    proceso.StartInfo.WorkingDirectory = Me.txtRutaAdobe.Text.Substring(0, Me.txtRutaAdobe.Text.LastIndexOf("\") + 1)
                    EscribirLogFicheros("Imprimir", proceso.StartInfo.FileName)
                    EscribirLogFicheros("Imprimir", proceso.StartInfo.WorkingDirectory)
                    comandoImprimir = " /t """ & ficheroSalida & """ " & impresora
                End If


            End If

            EscribirLogFicheros("Imprimir", comandoImprimir)
            Try
                ' Backslashes are turned into the platform separator. On Windows this leaves the
                ' paths unchanged.
                proceso.StartInfo.FileName = proceso.StartInfo.FileName.Replace("\", Path.DirectorySeparatorChar)
                proceso.StartInfo.WorkingDirectory = proceso.StartInfo.WorkingDirectory.Replace("\", Path.DirectorySeparatorChar)
                proceso.StartInfo.Arguments = comandoImprimir
                proceso.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                proceso.StartInfo.CreateNoWindow = True
                proceso.Start()

                ' The Acrobat process is not waited on. After 15 seconds its main window is asked
                ' to close. Every other program is waited on until it exits.
                If Me.RadioAdobe.Checked Then
                    Thread.Sleep(15000)
                    proceso.CloseMainWindow()
                Else
                    proceso.WaitForExit()
                End If
                ' Setting proceso to Nothing after disposing stops Finally from disposing it
                ' again. If an exception is thrown first, Finally does the disposing.
                proceso.Dispose()
                proceso = Nothing
            Catch ex As System.Exception

                MsgBox("Impresión: " & ex.Message)
            Finally
                If proceso IsNot Nothing Then proceso.Dispose()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns False for input that is Nothing, has invalid characters or has a bad length, and
    ''' binaryData is then left unassigned. Returns True when binaryData holds the decoded bytes.
    ''' </summary>
    Public Function Base64decode(ByVal base64String As String, ByRef binaryData() As Byte) As Boolean

        Try
            binaryData = Convert.FromBase64String(base64String)
        Catch ex As System.Exception
            Return False
        End Try
        Return True
    End Function
    Private Sub navegando(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles WebBrowser1.Navigating
        ' TimerWEB is a watchdog for the load, and DocumentoCompleto stops it and resets
        ' contadorWEB.
        TimerWEB.Start()

        ' estadoImpresion is True while a print file is being generated. In that case, oTimer is
        ' also started.
        If Not estadoImpresion Then
            Me.lblProgreso.Text = "Conectando, espere.."
            lblProgreso.Visible = True
        Else
            Me.lblProgreso.Text = "Generando, espere.."
            lblProgreso.Visible = True
            oTimer.Start()
        End If
        ' The browser stays hidden while loading. Each branch of DocumentoCompleto shows it again.
        WebBrowser1.Visible = False
    End Sub
    Private Sub navegandoCert(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles WebBrowserCert.Navigating
        EscribirLogFicheros("Inicio de la recepción, información certificado", "")
        ' TimerWEBCert runs until DocumentoCompletoCert stops it and resets contadorWEBCert.
        TimerWEBCert.Start()
        mostrarTextoCertificado("Conectando, espere..")

    End Sub

End Class
