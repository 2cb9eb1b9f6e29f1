''' <summary>Los controles de la ventana principal, pulsados con xdotool en la ventana real.</summary>
Public Class VentanaTests

    Private Const Pgc As String = "PGC" & vbLf & "10.20.30.5 1,1 2,2" & vbLf

    <Fact>
    Public Sub LimpiarListaVaciaElHistorial()
        ' No router is started here, so the dropped PGC is expected to produce a failed row rather
        ' than a sent one.
        Using renmevex As New Instancia()
            renmevex.Configurar("penStrokes", "0")
            renmevex.Arrancar()
            renmevex.Soltar("20261215120000_fila.pgc", Pgc)
            Instancia.Esperar(Function() renmevex.Historial().Count = 1, "la fila del envío fallido")
            Instancia.Pulsar("^Limpiar lista$")
            Instancia.Esperar(Function() renmevex.Historial().Count = 0, "el historial vacío")
        End Using
    End Sub

    <Fact>
    Public Sub ReenviarPendientesEnviaLoQueEsperaEnPgcKO()
        ' The pending file is placed before Arrancar, so it exists when RenmeVex starts. It is
        ' only sent after the button is pressed.
        Using renmevex As New Instancia()
            renmevex.Configurar("penStrokes", "0")
            renmevex.Configurar("TiempoAlmacen", "30")
            renmevex.ArrancarRouter()
            Directory.CreateDirectory(renmevex.Ruta("pgcKO"))
            File.WriteAllText(renmevex.Ruta("pgcKO", "20261215120000-10.20.30.5-A(00).pgc"), Pgc)
            renmevex.Arrancar()
            Instancia.Pulsar("^Reenviar pendientes$")
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK").Length = 1, "el pendiente enviado")
            Assert.Empty(renmevex.Ficheros("pgcKO"))
            ' Exactly one body reached the router, so the pending file was sent only once.
            Assert.Single(renmevex.Recibidos())
        End Using
    End Sub

    <Fact>
    Public Sub BorrarEnviosPendientesVaciaPgcKO()
        Using renmevex As New Instancia()
            renmevex.Configurar("penStrokes", "0")
            Directory.CreateDirectory(renmevex.Ruta("pgcKO"))
            ' Two pending files with different extensions and retry suffixes; both must be removed
            ' by the button.
            File.WriteAllText(renmevex.Ruta("pgcKO", "a(00).pgc"), Pgc)
            File.WriteAllText(renmevex.Ruta("pgcKO", "b(01).stf2cifrado"), "x")
            renmevex.Arrancar()
            Instancia.Pestaña(2)
            ' The pattern only anchors the start of the button label.
            Instancia.Pulsar("^Borrar env")
            Instancia.Esperar(Function() renmevex.Ficheros("pgcKO").Length = 0, "pgcKO vacío")
        End Using
    End Sub

    <Fact>
    Public Sub UnaOpcionPulsadaSeGuardaConLoEscritoYSigueTrasReiniciar()
        Using renmevex As New Instancia()
            renmevex.Configurar("penStrokes", "0")
            renmevex.Arrancar()
            Instancia.Pestaña(2)
            ' Focuses the field whose text ends in ash.aspx. Ctrl+A selects its text so the typed
            ' address replaces it.
            Instancia.Pulsar("ash\.aspx$")
            Instancia.Xdotool("key ctrl+a")
            Instancia.Xdotool("type --delay 20 http://127.0.0.1:9/nueva.aspx")
            ' Clicking Adobe also moves focus away from the address field; the test expects both
            ' the method ("3") and the new URL to be saved.
            Instancia.Pulsar("^Adobe$")
            Instancia.Esperar(Function() renmevex.Configuracion("MetodoImpresion") = "3", "el método guardado")
            Assert.Equal("http://127.0.0.1:9/nueva.aspx", renmevex.Configuracion("URL"))
            Instancia.Pulsar("^Iniciar minimizado$")
            Instancia.Esperar(Function() renmevex.Configuracion("IniciarMinimizado") = "1", "la opción guardada")

            ' After a restart all three values must still be in the config. Arrancar waits for a
            ' "Fin Inicio" line newer than those already in the log.
            renmevex.Parar()
            renmevex.Arrancar()
            Assert.Equal("3", renmevex.Configuracion("MetodoImpresion"))
            Assert.Equal("1", renmevex.Configuracion("IniciarMinimizado"))
            Assert.Equal("http://127.0.0.1:9/nueva.aspx", renmevex.Configuracion("URL"))
        End Using
    End Sub

    <Fact>
    Public Sub ElIconoDeInformacionMuestraLaVersionYCerrarSoloOculta()
        Using renmevex As New Instancia()
            renmevex.Configurar("penStrokes", "0")
            renmevex.Arrancar()
            Instancia.Esperar(Function() Instancia.Xdotool("search --onlyvisible --name ""^Limpiar lista$""") <> "", "la ventana")
            ' The pause lets the window settle before the click at fixed screen coordinates.
            Threading.Thread.Sleep(1000)
            Instancia.Xdotool("mousemove 425 450 click 1")
            Instancia.Esperar(Function() Instancia.Xdotool("search --onlyvisible --name ""n de RenmeVex$""") <> "", "la ventana de información")

            ' Cerrar sends WM_DELETE_WINDOW, as the window's close button would. The window is
            ' expected to hide while RenmeVex keeps running.
            Instancia.Cerrar("^RenmeVex$")
            Instancia.Esperar(Function() Instancia.Xdotool("search --onlyvisible --name ""^Limpiar lista$""") = "", "la ventana oculta")
            renmevex.Soltar("20261215120000_oculta.pgc", Pgc)
            ' A PGC dropped while the window is hidden must still be taken into pgcOriginal.
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOriginal").Length = 1, "el PGC tomado con la ventana oculta")
        End Using
    End Sub

    <Fact>
    Public Sub LaPestañaCertificadoListaLosCertificadosDeFirma()
        Using renmevex As New Instancia()
            renmevex.Configurar("penStrokes", "0")
            renmevex.Configurar("verCertificado", "1")
            ' The certificate store lies under the instance's own home folder, which Arrancar
            ' passes as HOME.
            Dim almacen As String = renmevex.Ruta("home", ".config", ".mono", "certs", "My")
            Directory.CreateDirectory(almacen)
            ' Makes a self-signed certificate in DER form for CN=Firmante with the
            ' digitalSignature key usage, written into that store.
            Dim openssl As New ProcessStartInfo("openssl", "req -x509 -newkey rsa:2048 -nodes -subj /CN=Firmante -addext keyUsage=digitalSignature -outform DER -keyout " & renmevex.Ruta("clave.pem") & " -out " & Path.Combine(almacen, "firmante.cer"))
            openssl.UseShellExecute = False
            openssl.RedirectStandardError = True
            Using certificado As Process = Process.Start(openssl)
                ' Reading stderr to the end before WaitForExit keeps openssl from blocking on a
                ' full pipe.
                certificado.StandardError.ReadToEnd()
                certificado.WaitForExit()
            End Using
            renmevex.Arrancar()
            ' Clicks at x = 72 + 95·3 = 357, which is the fourth tab.
            Instancia.Pestaña(3)
            Instancia.Esperar(Function() renmevex.Log().Contains("CadenaCert: 00#Firmante"), "la lista de certificados")
        End Using
    End Sub

End Class
