''' <summary>El inicio de RenmeVex y los .pgc que llegan a la carpeta de escucha (tmp\).</summary>
Public Class EscuchaTests

    Private Const PgcDosPaginas As String = "PGC" & vbLf & "10.20.30.5 1,1 2,2 3,3" & vbLf & "10.20.30.6 4,4 5,5" & vbLf

    ''' <summary>Arrancado desde otra carpeta, con una carpeta de escucha que aún no existe.</summary>
    <Fact>
    Public Sub ElInicioCreaLasCarpetasYConfiguraElPenDirectorUnaVez()
        Using renmevex As New Instancia()
            renmevex.Configurar("RutaEscucha", renmevex.Ruta("escucha"))
            renmevex.Arrancar(renmevex.Ruta("home"))
            Assert.True(Directory.Exists(renmevex.Ruta("escucha")))
            Assert.Single(renmevex.Log().Split(ChrW(10)).Where(Function(l) l.Contains("Programa arrancado")))
            Assert.True(Directory.Exists(renmevex.Ruta("pgcOK")))
            Assert.True(Directory.Exists(renmevex.Ruta("pgcKO")))
            Assert.True(Directory.Exists(renmevex.Ruta("pgcOriginal")))
            Dim penDirector As XDocument = XDocument.Load(renmevex.Ruta("home", ".local", "share", "Anoto", "penDirector", "penDirectorConf.xml"))
            ' Backslashes become slashes so the comparison holds whichever separator the stored
            ' StoragePath uses; the expected value keeps the trailing slash.
            Assert.Equal(renmevex.Ruta("escucha") & "/", penDirector.Descendants("StoragePath").Single().Value.Replace("\"c, "/"c))
            ' After the first start the flag reads "0", so the penDirector setup is not repeated
            ' on later starts.
            Assert.Equal("0", renmevex.Configuracion("configurarPenDirector"))
            ' Writing the file outside the listen folder and then moving it in makes it appear
            ' there complete in one step, never half-written.
            File.WriteAllText(renmevex.Ruta("20261215120000_nueva.pgc"), PgcDosPaginas)
            File.Move(renmevex.Ruta("20261215120000_nueva.pgc"), renmevex.Ruta("escucha", "20261215120000_nueva.pgc"))
            ' This only waits for a history row to appear; the row's contents are checked in
            ' ComprobarPartidoYPendiente.
            Instancia.Esperar(Function() renmevex.Historial().Count > 0, "la fila en el Envios.xml del programa")
        End Using
    End Sub

    ''' <summary>Sin servidor, el primer envío falla: a pgcKO con (00) y una fila roja.</summary>
    Private Shared Sub ComprobarPartidoYPendiente(renmevex As Instancia, original As String)
        ' Splitting and sending happen asynchronously, so the test waits before asserting instead
        ' of racing the program.
        Instancia.Esperar(Function() renmevex.Ficheros("pgcKO").Length = 1, "el envío fallido en pgcKO")
        Assert.Equal({original}, renmevex.Ficheros("pgcOriginal"))
        Assert.EndsWith("(00).pgc", renmevex.Ficheros("pgcKO")(0))
        ' One part can still sit in pgcSplitter while the other has already failed into pgcKO, so
        ' the two folders are counted together: 1 + 1 = 2.
        Dim partes = renmevex.Ficheros("pgcKO").Concat(renmevex.Ficheros("pgcSplitter")).ToArray()
        Assert.Equal(2, partes.Length)
        Assert.Contains(partes, Function(p) p.Contains("-10.20.30.5-"))
        Assert.Contains(partes, Function(p) p.Contains("-10.20.30.6-"))
        ' Exactly one row is expected even though there are two parts.
        Instancia.Esperar(Function() renmevex.Historial().Count = 1, "la fila del historial")
        Assert.Equal("false", renmevex.Historial()(0).Element("EnvioOK").Value)
        Assert.Equal("0", renmevex.Historial()(0).Element("Reintentos").Value)
    End Sub

    <Fact>
    Public Sub UnPgcQueLlegaSePartePorPaginasYSeEncola()
        Using renmevex As New Instancia()
            renmevex.Arrancar()
            renmevex.Soltar("20261215120000_llegado.pgc", PgcDosPaginas)
            ComprobarPartidoYPendiente(renmevex, "20261215120000_llegado.pgc")
        End Using
    End Sub

    <Fact>
    Public Sub UnPgcQueEsperabaAntesDelInicioSeTomaIgual()
        Using renmevex As New Instancia()
            ' The file is dropped before Arrancar, so it is already present when the program
            ' starts rather than arriving while it runs.
            renmevex.Soltar("20261215120000_esperaba.pgc", PgcDosPaginas)
            renmevex.Arrancar()
            ComprobarPartidoYPendiente(renmevex, "20261215120000_esperaba.pgc")
        End Using
    End Sub

    <Fact>
    Public Sub UnPgcCorruptoVaAPgcKO()
        Using renmevex As New Instancia()
            renmevex.Arrancar()
            renmevex.Soltar("20261215120000_roto.pgc", "esto no es un PGC")
            Instancia.Esperar(Function() renmevex.Ficheros("pgcKO").Length = 1, "el PGC corrupto en pgcKO")
            ' The corrupt file keeps its own name, with no page token or (00) suffix, unlike the
            ' split parts.
            Assert.Equal({"20261215120000_roto.pgc"}, renmevex.Ficheros("pgcKO"))
            Assert.Contains("PGC defectuoso", renmevex.Log())
            ' No parts are produced from a file that fails to parse.
            Assert.Empty(renmevex.Ficheros("pgcSplitter"))

            ' Uno cuyas partes no se pueden escribir (nombre de menos de 14 letras) se queda donde está.
            renmevex.Soltar("corto.pgc", "PGC" & vbLf & "10.20.30.5 1,1" & vbLf)
            ' The pattern is anchored, so only a control whose text is exactly OK matches.
            Instancia.Pulsar("^OK$")
            Instancia.Esperar(Function() renmevex.Log().Contains("corto.pgc Error splitPGC"), "el error al partir")
            ' The file stays in tmp, and pgcOriginal stays empty.
            Assert.Equal({"corto.pgc"}, renmevex.Ficheros("tmp"))
            Assert.Empty(renmevex.Ficheros("pgcOriginal"))
        End Using
    End Sub

End Class
