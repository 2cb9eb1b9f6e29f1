''' <summary>RenmeVex arranca GetStrokes (penStrokes 1) sobre su carpeta de escucha.</summary>
Public Class GetStrokesTests

    <Fact>
    Public Sub LosTrazosDeUnBoligrafoLleganConvertidosYRenmeVexLosToma()
        Using renmevex As New Instancia()
            ' This precondition holds on a fresh instance; if penStrokes were not "1", the waits
            ' below would only time out.
            Assert.Equal("1", renmevex.Configuracion("penStrokes"))
            ' Con TiempoAlmacen 0 cada fichero que llega borra pgcOriginal; el .stf2 llega después.
            renmevex.Configurar("TiempoAlmacen", "30")
            ' The pen folder is built outside and moved in whole, so the .stf2 appears under
            ' boligrafos already written.
            Dim aparte As String = renmevex.Ruta("PEN-9")
            Directory.CreateDirectory(aparte)
            File.WriteAllText(Path.Combine(aparte, "a.stf2"), "STF2Anoto STF" & vbLf & "10.20.30.5 1,1 2,2" & vbLf)
            Directory.CreateDirectory(renmevex.Ruta("ap701c", "boligrafos"))
            Directory.Move(aparte, renmevex.Ruta("ap701c", "boligrafos", "PEN-9"))
            renmevex.Arrancar()
            ' The converted name is the pen folder name, then digits, then "converted.pgc".
            Instancia.Esperar(Function() renmevex.Ficheros("pgcOriginal").Length = 1, "el PGC convertido en pgcOriginal")
            Assert.Matches("^PEN-9-\d+converted\.pgc$", renmevex.Ficheros("pgcOriginal")(0))
            ' There is no server, so the single part from the one page line ends in pgcKO.
            Instancia.Esperar(Function() renmevex.Ficheros("pgcKO").Length = 1, "la parte enviada sin servidor")
            Assert.Contains("-10.20.30.5-", renmevex.Ficheros("pgcKO")(0))
            Dim log As String = Instancia.Leer(renmevex.Ruta("GetStrokes.log"))
            Assert.Contains("Carpeta de destino de los strokes: " & renmevex.Ruta("tmp"), log.Replace("\", "/"))
            ' Only the latest INFO line is checked, so the connection message must be the last
            ' INFO logged.
            Dim ultimaInfo As String = log.Split(ChrW(10)).Last(Function(l) l.Contains("INFO:"))
            Assert.Contains("INFO: Bolígrafo conectado: PEN-9", ultimaInfo)
        End Using
    End Sub

End Class
