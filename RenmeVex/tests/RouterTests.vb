''' <summary>Los envíos al sustituto del router y lo que sus respuestas dejan en el historial.</summary>
Public Class RouterTests

    ''' <summary>Una instancia con el router arrancado, sin GetStrokes y con la configuración dada.</summary>
    Private Shared Function ConRouter(ParamArray claves() As String) As Instancia
        ' The caller owns the returned Instancia and must dispose it, which every test does with
        ' Using. Settings are written before Arrancar so the started process reads them.
        Dim renmevex As New Instancia()
        renmevex.ArrancarRouter()
        renmevex.Configurar("penStrokes", "0")
        renmevex.Configurar("TiempoAlmacen", "30")
        ' The arguments come as key, value pairs. ConRouter("Reintentos", "3") makes one
        ' Configurar call, and an odd count fails on claves(i + 1).
        For i As Integer = 0 To claves.Length - 1 Step 2
            renmevex.Configurar(claves(i), claves(i + 1))
        Next
        renmevex.Arrancar()
        Return renmevex
    End Function

    Private Shared Sub Soltar(renmevex As Instancia, nombre As String, ParamArray trazos() As String)
        ' Builds the PGC text as "PGC" plus one line per trace, ending with a line feed. Soltar(r,
        ' "x.pgc", "a", "b") drops "PGC\na\nb\n".
        renmevex.Soltar(nombre, "PGC" & vbLf & String.Join(vbLf, trazos) & vbLf)
    End Sub

    ''' <summary>
    ''' Counts the history rows whose EnvioOK is "true", which are the rows the tests call green.
    ''' </summary>
    Private Shared Function Verdes(renmevex As Instancia) As Integer
        Return renmevex.Historial().Where(Function(f) f.Element("EnvioOK").Value = "true").Count()
    End Function

    <Fact>
    Public Sub CadaPaginaDeUnPgcSeEnviaConElPuestoYAcabaEnPgcOK()
        Using renmevex = ConRouter("IDPuesto", "PUESTO-7")
            ' The two trace lines carry different addresses, and the test expects them to be sent
            ' as two separate parts.
            Soltar(renmevex, "20261215120000_dos.pgc", "10.20.30.5 1,1 2,2", "10.20.30.6 3,3")
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK").Length = 2, "las dos partes en pgcOK")
            Assert.Equal(2, renmevex.Recibidos().Length)
            ' Each logged entry must show the one-digit body name, its size and the configured
            ' IDPUESTO.
            Assert.All(renmevex.Recibidos(), Sub(r) Assert.Matches("^recibido\d\.pgc \(\d+ bytes\) IDPUESTO=PUESTO-7$", r))
            Instancia.Esperar(Function() Verdes(renmevex) = 2, "dos filas verdes")
            Assert.Contains("Enviado Correctamente Recibido recibido", renmevex.Historial()(0).Element("Respuesta").Value)
            Assert.Empty(renmevex.Ficheros("pgcKO"))
        End Using
    End Sub

    <Fact>
    Public Sub LosLibrosCopiadosSeEnvianPorLicenciaYLosIgnoradosNo()
        ' The first address prefix is listed in bookscopiado, and the address in ignorarPatron is
        ' to be left out of what is sent.
        Using renmevex = ConRouter("bookscopiado", "10.20.30; 21.572.5", "ignorarPatron", "40.50.60.9")
            Soltar(renmevex, "20261215120000_copiado.pgc", "10.20.30.5 1,1", "10.20.30.6 2,2")
            Instancia.Esperar(Function() renmevex.Recibidos().Length = 2, "una parte por licencia")
            ' Each copied page goes in its own part, marked _1_/-1 and _2_/-2 in its file name.
            Assert.Contains(renmevex.Ficheros("pgcOK"), Function(f) f.EndsWith("_1_20261215120000_copiado-1.pgc"))
            Assert.Contains(renmevex.Ficheros("pgcOK"), Function(f) f.EndsWith("_2_20261215120000_copiado-2.pgc"))

            ' This file mixes one ordinary page, one copied page and one ignored page. Two more
            ' bodies are expected, making 4 in total.
            Soltar(renmevex, "20261215120000_mezcla.pgc", "40.50.60.1 4,4", "10.20.30.7 3,3", "40.50.60.9 5,5")
            Instancia.Esperar(Function() renmevex.Recibidos().Length = 4, "la parte propia y el BOOKS de los copiados")
            Assert.Contains(renmevex.Ficheros("pgcOK"), Function(f) f.Contains("-40.50.60.1-"))
            Assert.DoesNotContain(renmevex.Ficheros("pgcOK"), Function(f) f.Contains("-10.20.30.7-"))
            ' The copied page is expected in pgcOK under no part of its own; a BOOKS- file is
            ' expected in pgcOriginal instead.
            Assert.Contains(renmevex.Ficheros("pgcOriginal"), Function(f) f.StartsWith("BOOKS-"))
            Assert.DoesNotContain(renmevex.Ficheros("pgcOK"), Function(f) f.Contains("40.50.60.9"))
            ' Neither of the two bodies sent for the mixed file may contain the ignored address.
            Assert.DoesNotContain("40.50.60.9", Instancia.Leer(renmevex.Ruta("router", "recibido4.pgc")) & Instancia.Leer(renmevex.Ruta("router", "recibido3.pgc")))
        End Using
    End Sub

    <Fact>
    Public Sub UnStf2SeConvierteYUnStf2CifradoSeEnviaTalCual()
        Using renmevex = ConRouter()
            renmevex.Soltar("20261215120000_trazos.stf2", "STF2Anoto STF" & vbLf & "10.20.30.5 1,1 2,2" & vbLf)
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK").Length = 1, "la parte del STF2 convertido")
            ' The STF2 is expected to become a PGC named with "converted", kept in pgcOriginal.
            Assert.Equal({"20261215120000_trazosconverted.pgc"}, renmevex.Ficheros("pgcOriginal"))
            Assert.StartsWith("PGC" & vbLf & "10.20.30.5", Instancia.Leer(renmevex.Ruta("router", "recibido1.pgc")))

            ' The bytes are sent as they are, and the router must store exactly these four bytes
            ' as the second body.
            renmevex.Soltar("cifrado.stf2cifrado", {1, 2, 3, 250})
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK", "*.stf2cifrado").Length = 1, "el cifrado en pgcOK")
            Assert.Equal({CByte(1), CByte(2), CByte(3), CByte(250)}, File.ReadAllBytes(renmevex.Ruta("router", "recibido2.stf2cifrado")))
        End Using
    End Sub

    <Fact>
    Public Sub UnRechazoSeReintentaSoloYUnExitoPosteriorLoPoneEnVerde()
        Using renmevex = ConRouter("Reintentos", "3")
            ' The test expects this part to be rejected once and then accepted on retry, ending in
            ' pgcOK with the (00) suffix.
            Soltar(renmevex, "20261215120000_fallo.pgc", "10.20.30.5 1,1 FALLAR1")
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK").Length = 1, "el reenvío con éxito")
            Assert.EndsWith("(00).pgc", renmevex.Ficheros("pgcOK")(0))
            Assert.Empty(renmevex.Ficheros("pgcKO"))
            Instancia.Esperar(Function() Verdes(renmevex) = 1, "la fila en verde")
            ' The retry must reuse the existing row instead of adding a second one.
            Assert.Single(renmevex.Historial())
        End Using
    End Sub

    <Fact>
    Public Sub UnPendienteSinFilaEnElHistorialSeReintentaConLaSuya()
        Using renmevex = ConRouter("Reintentos", "3")
            ' pgcKO already exists once RenmeVex has started; WriteAllText does not create
            ' folders. This pending file has no history row of its own.
            File.WriteAllText(renmevex.Ruta("pgcKO", "20261215110000-10.20.30.5-A(00).pgc"), "PGC" & vbLf & "10.20.30.5 1,1" & vbLf)
            Soltar(renmevex, "20261215120000_nuevo.pgc", "10.20.30.6 2,2")
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK").Length = 2, "el nuevo y el pendiente en pgcOK")
            ' Two green rows are expected, so the pending file must get a row of its own when it
            ' is retried.
            Instancia.Esperar(Function() Verdes(renmevex) = 2, "una fila verde por envío")
        End Using
    End Sub

    <Fact>
    Public Sub LosReintentosSeDetienenEnElMaximo()
        ' With Reintentos = 2 the test expects three attempts in all: the first send and two
        ' retries, the last leaving the "(02)" suffix.
        Using renmevex = ConRouter("Reintentos", "2")
            Soltar(renmevex, "20261215120000_siempre.pgc", "10.20.30.5 1,1 FALLAR9")
            Instancia.Esperar(Function() renmevex.Ficheros("pgcKO").Any(Function(f) f.EndsWith("(02).pgc")), "el tercer rechazo")
            ' The pause gives any extra attempt time to show up before the counts below are
            ' checked.
            Threading.Thread.Sleep(2000)
            Assert.Single(renmevex.Ficheros("pgcKO"))
            ' Each attempt logs one "OBTENIENDO RESPUESTA" line, so 3 lines means no fourth
            ' attempt.
            Assert.Equal(3, renmevex.Log().Split(ChrW(10)).Where(Function(l) l.EndsWith("OBTENIENDO RESPUESTA")).Count())
            Dim fila As XElement = renmevex.Historial().Single()
            Assert.Equal("false", fila.Element("EnvioOK").Value)
            Assert.Equal("2", fila.Element("Reintentos").Value)
        End Using
    End Sub

    <Fact>
    Public Sub UnPgcLlegadoMientrasUnReintentoEsperaConfirmacionTieneSuPropiaFila()
        Using renmevex = ConRouter("Reintentos", "1")
            Soltar(renmevex, "20261215120000_reintento.pgc", "10.20.30.5 1,1 FALLAR1 CONFIRMAR")
            ' Waits for the confirmation window of the retry, matched by the title fragment
            ' "Iteraci", before dropping the second file.
            Instancia.Esperar(Function() Instancia.Xdotool("search --onlyvisible --name ""Iteraci""") <> "", "la confirmación del reintento")
            Soltar(renmevex, "20261215120000_nuevo.pgc", "10.20.30.6 1,1")
            ' The dialog is answered only once the log shows the new part queued, so the new part
            ' arrives while the retry is still waiting.
            Instancia.Esperar(Function() renmevex.Log().Split(ChrW(10)).Any(Function(l) l.Contains("-10.20.30.6-") AndAlso l.Contains("FICHERO EN COLA")), "la parte nueva en la cola")
            Instancia.Responder("Iteraci", "key Return")
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK").Length = 2, "las dos partes en pgcOK")
            Instancia.Esperar(Function() Verdes(renmevex) = 2, "una fila verde por parte")
            ' Only one main window may remain after the answer.
            Assert.Equal(1, Instancia.Xdotool("search --onlyvisible --name ""^RenmeVex$""").Split(ChrW(10)).Length)
        End Using
    End Sub

    <Fact>
    Public Sub LaConfirmacionAceptadaDaVerdeYLaRechazadaRojo()
        Using renmevex = ConRouter()
            Soltar(renmevex, "20261215120000_si.pgc", "10.20.30.5 1,1 CONFIRMAR")
            ' Return presses the default button, which accepts.
            Instancia.Responder("Iteraci", "key Return")
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK").Length = 1, "el envío confirmado")
            Soltar(renmevex, "20261215120000_no.pgc", "10.20.30.6 1,1 CONFIRMAR")
            ' Tab moves to the other button and space presses it, which rejects the send.
            Instancia.Responder("Iteraci", "key Tab", "key space")
            Instancia.Esperar(Function() renmevex.Ficheros("pgcKO").Length = 1, "el envío rechazado")
            Instancia.Esperar(Function() renmevex.Historial().Count = 2, "las dos filas")
            Assert.Equal({"true", "false"}, renmevex.Historial().Select(Function(f) f.Element("EnvioOK").Value).ToArray())
            ' The rejected row keeps the full response, which starts with "001Rechazado".
            Assert.StartsWith("001Rechazado", renmevex.Historial()(1).Element("RespuestaCompleta").Value)
        End Using
    End Sub

    <Fact>
    Public Sub LaFotoPedidaSeSubeYSuConfirmacionDaLaFila()
        Using renmevex = ConRouter()
            File.WriteAllText(renmevex.Ruta("foto.jpg"), "JPEGFOTO")
            Soltar(renmevex, "20261215120000_foto.pgc", "10.20.30.5 1,1 FOTO")
            ' The FOTO trace asks for a picture. The file dialog is answered with foto.jpg, then
            ' the confirmation with Return.
            Instancia.Responder("File name:", "type --delay 20 " & renmevex.Ruta("foto.jpg"), "key Return")
            Instancia.Responder("Iteraci", "key Return")
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK").Length = 1, "el envío con foto")
            ' The PGC is body 1, so the uploaded picture is stored as recibido2.jpg.
            Assert.Equal("JPEGFOTO", Instancia.Leer(renmevex.Ruta("router", "recibido2.jpg")))
            Instancia.Esperar(Function() Verdes(renmevex) = 1, "la fila verde")
            Assert.StartsWith("000Confirmado", renmevex.Historial()(0).Element("RespuestaCompleta").Value)

            ' Cada subida cierra sus respuestas, así que la conexión queda libre para la siguiente.
            Soltar(renmevex, "20261215120000_foto2.pgc", "10.20.30.6 1,1 FOTO")
            Instancia.Responder("File name:", "type --delay 20 " & renmevex.Ruta("foto.jpg"), "key Return")
            Instancia.Responder("Iteraci", "key Return")
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOK").Length = 2, "el segundo envío con foto")
        End Using
    End Sub

End Class
