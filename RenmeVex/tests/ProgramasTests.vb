''' <summary>Los trabajos que RenmeVex pasa a otros programas (sus sustitutos de stubs\).</summary>
Public Class ProgramasTests

    ''' <summary>
    ''' Builds the path of the queue folder, which is the given folders followed by "cola" under
    ''' Carpeta, and returns the contents of every file in it. For example, Trabajos(r, "gswin32c")
    ''' reads &lt;Carpeta&gt;/gswin32c/cola, while Trabajos(r) with no folders reads
    ''' &lt;Carpeta&gt;/cola.
    ''' </summary>
    Private Shared Function Trabajos(renmevex As Instancia, ParamArray carpeta() As String) As List(Of String)
        Dim cola As String = renmevex.Ruta(carpeta.Concat({"cola"}).ToArray())
        ' Before the first job arrives the queue folder does not exist. Returning an empty list
        ' lets Esperar keep polling with Count = 0 instead of failing on Directory.GetFiles.
        If Not Directory.Exists(cola) Then Return New List(Of String)
        ' Sorting by path gives the same order on every call, so an index such as (2) picks the
        ' same file each time it is read.
        Return Directory.GetFiles(cola).OrderBy(Function(f) f).Select(Function(f) Instancia.Leer(f)).ToList()
    End Function

    <Fact>
    Public Sub UnWacomSeFirmaEnLaTabletaYSeEnviaALaDireccionWacom()
        Using renmevex As New Instancia()
            renmevex.Configurar("penStrokes", "0")
            renmevex.Configurar("TiempoAlmacen", "30")
            ' The router is started before RenmeVex because ArrancarRouter rewrites URL and
            ' URLWacom in the config that the new process will read.
            renmevex.ArrancarRouter()
            renmevex.Arrancar()
            renmevex.Soltar("contrato.wacom", "documento a firmar")
            ' Waits up to the default 60 seconds for the signed .twacom to reach pgcOK. Its
            ' arrival marks the end of the send.
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK", "*.twacom").Length = 1, "la firma enviada")
            ' The dropped contrato.wacom is expected back in pgcOK with digits added to its name,
            ' e.g. contrato123.wacom.
            Assert.Matches("^contrato\d+\.wacom$", renmevex.Ficheros("pgcOK", "*.wacom").Single())
            ' The router numbers the bodies it stores from 1, so the only body in this test is
            ' recibido1.
            Dim enviado As String = Instancia.Leer(renmevex.Ruta("router", "recibido1.twacom"))
            ' The sent body keeps the original text and adds a CRLF and a line that starts with
            ' "FIRMA ".
            Assert.StartsWith("documento a firmar" & vbCrLf & "FIRMA ", enviado)
            ' Historial returns an empty list while Envios.xml is missing or unreadable, so this
            ' wait only ends once the row is written.
            Instancia.Esperar(Function() renmevex.Historial().Count = 1, "la fila del envío")
            Assert.Equal("true", renmevex.Historial()(0).Element("EnvioOK").Value)
        End Using
    End Sub

    <Fact>
    Public Sub UnPdfPasaPorGenpsYSeImprimeConElMetodoElegido()
        Using renmevex As New Instancia()
            renmevex.Configurar("penStrokes", "0")
            renmevex.Configurar("TiempoAlmacen", "30")
            ' Both program paths point inside the copied folder. The job queue checked afterwards
            ' is gswin32c\cola for both gswin32c.exe and gsview32.exe.
            renmevex.Configurar("URLImpresion", renmevex.Ruta("genps", "genps.exe"))
            renmevex.Configurar("Impresora", "LaserPrueba")
            renmevex.Configurar("RutaAdobe", renmevex.Ruta("gswin32c", "gsview32.exe"))
            renmevex.Arrancar()
            renmevex.Soltar("factura.pdf", "%PDF-1.4 factura")
            Instancia.Esperar(Function() Trabajos(renmevex, "gswin32c").Count = 1, "el trabajo de gswin32c")
            Dim trabajo As String = Trabajos(renmevex, "gswin32c")(0)
            Assert.Contains("programa=gswin32c.exe", trabajo)
            Assert.Contains("dispositivo=mswinpr2", trabajo)
            Assert.Contains("impresora=LaserPrueba", trabajo)
            Assert.Contains("-dBitsPerPixel=24", trabajo)
            Assert.Contains("trama_factura.pdf", trabajo)
            ' The PDF is expected to be copied unchanged to genps\trama with the prefix "trama_".
            Assert.Equal("%PDF-1.4 factura", Instancia.Leer(renmevex.Ruta("genps", "trama", "trama_factura.pdf")))
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK").Contains("factura.pdf"), "el PDF en pgcOK")
            ' Otro con el mismo nombre se imprime aunque pgcOK ya tenga uno, y la ventana sigue atendiendo.
            renmevex.Soltar("factura.pdf", "%PDF-1.4 factura 2")
            ' The second job is counted in the same queue, so the count goes from 1 to 2.
            Instancia.Esperar(Function() Trabajos(renmevex, "gswin32c").Count = 2, "el trabajo del segundo PDF")

            ' Clicks at x = 72 + 95·2 = 262, y = 30, which is the third tab.
            Instancia.Pestaña(2)
            Instancia.Pulsar("^Directo$")
            ' Configuracion retries the XML parse for up to 10 seconds per call. This outer wait
            ' repeats the call until the saved value becomes "0".
            Instancia.Esperar(Function() renmevex.Configuracion("MetodoImpresion") = "0", "el método Directo")
            renmevex.Soltar("albaran.pdf", "%PDF-1.4 albaran")
            ' The count of 3 includes the two gswin32c jobs from the earlier steps.
            Instancia.Esperar(Function() Trabajos(renmevex, "gswin32c").Count = 3, "el trabajo de gsview32")
            Assert.Contains("programa=gsview32.exe", Trabajos(renmevex, "gswin32c")(2))
            Assert.Contains("impresora=LaserPrueba", Trabajos(renmevex, "gswin32c")(2))

            ' Adobe Reader (RutaAdobe) se arranca desde la carpeta de RenmeVex con /t.
            Instancia.Pulsar("^Adobe$")
            renmevex.Soltar("recibo.pdf", "%PDF-1.4 recibo")
            ' With no folder, Trabajos reads <Carpeta>\cola. That is a separate queue, so its
            ' first job is counted as 1.
            Instancia.Esperar(Function() Trabajos(renmevex).Count = 1, "el trabajo de Adobe Reader")
            ' The recorded arguments are expected to start with "/t", followed by the " | "
            ' separator, the file and then the printer.
            Assert.Contains("argumentos=/t | ", Trabajos(renmevex)(0))
            Assert.Contains("trama_recibo.pdf | LaserPrueba", Trabajos(renmevex)(0))
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK").Contains("recibo.pdf"), "el PDF impreso con Adobe en pgcOK")
        End Using
    End Sub

    <Fact>
    Public Sub UnDocumentoDeWordSeConvierteAPdfYSeImprime()
        Using renmevex As New Instancia()
            renmevex.Configurar("penStrokes", "0")
            renmevex.Configurar("TiempoAlmacen", "30")
            renmevex.Configurar("URLImpresion", renmevex.Ruta("genps", "genps.exe"))
            renmevex.Configurar("Impresora", "LaserPrueba")
            renmevex.Arrancar()
            ' The "~$" name is dropped first. At the end it must be the only file left in tmp,
            ' showing it was not taken as a document.
            renmevex.Soltar("~$carta.rtf", "temporal de Word")
            renmevex.Soltar("carta.rtf", "{\rtf1\ansi Hola}")
            ' Conversion gets 120 seconds instead of the default 60.
            Instancia.Esperar(Function() Trabajos(renmevex, "gswin32c").Count = 1, "el trabajo del PDF convertido", 120)
            Assert.Contains("trama_carta.pdf", Trabajos(renmevex, "gswin32c")(0))
            ' The trama file must start with %PDF, which shows it holds converted output rather
            ' than the RTF text.
            Assert.StartsWith("%PDF", Instancia.Leer(renmevex.Ruta("genps", "trama", "trama_carta.pdf")))
            Assert.Equal({"~$carta.rtf"}, renmevex.Ficheros("tmp"))
        End Using
    End Sub

    <Fact>
    Public Sub ElVisorDeTrazosRecibeLosTrazosYGetStrokesArrancaSinBorrar()
        Using renmevex As New Instancia()
            renmevex.Configurar("penStrokes", "0")
            renmevex.Configurar("TiempoAlmacen", "30")
            renmevex.Arrancar()
            Instancia.Pestaña(2)
            Instancia.Pulsar("^Visor Trazos$")
            ' Answers the file dialog by typing the full path of the viewer program and pressing
            ' Return.
            Instancia.Responder("File name:", "type --delay 20 " & renmevex.Ruta("HDVisorTrazos", "HDVisorTrazos.exe"), "key Return")
            renmevex.Soltar("20261215120000_visto.pgc", "PGC" & vbLf & "10.20.30.5 1,1" & vbLf)
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK").Length = 1, "el PGC visto en pgcOK")
            Assert.Contains("20261215120000_visto.pgc", Instancia.Leer(renmevex.Ruta("HDVisorTrazos", "visor.log")))
            ' With the viewer chosen, nothing is expected in pgcSplitter.
            Assert.Empty(renmevex.Ficheros("pgcSplitter"))

            ' Parar kills the process, so the next settings take effect on a fresh start.
            renmevex.Parar()
            renmevex.Configurar("penStrokes", "1")
            ' Arrancar blocks until a new "Fin Inicio" line appears in the log. Running it on
            ' another thread lets this thread answer the file dialog shown during the restart.
            Dim reinicio As New Threading.Thread(Sub() renmevex.Arrancar())
            reinicio.Start()
            Instancia.Responder("File name:", "type --delay 20 " & renmevex.Ruta("HDVisorTrazos", "HDVisorTrazos.exe"), "key Return")
            reinicio.Join()
            ' With penStrokes set to "1", GetStrokes is expected to start and write its log in the
            ' RenmeVex folder.
            Instancia.Esperar(Function() Instancia.Leer(renmevex.Ruta("GetStrokes.log")).Contains("No borrar STF2"), "GetStrokes con noborrar")
            ' The expected folder uses backslashes, exactly as GetStrokes logs it.
            Instancia.Esperar(Function() Instancia.Leer(renmevex.Ruta("GetStrokes.log")).Contains("Carpeta de destino de los strokes: " & renmevex.Carpeta & "\tmp\"), "GetStrokes con la carpeta de escucha")
        End Using
    End Sub

End Class
