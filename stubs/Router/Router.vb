' Sustituto del servidor router, que no se puede obtener aquí: un servidor HTTP en 127.0.0.1
' que guarda cada cuerpo que recibe en una carpeta y contesta con los códigos y cabeceras que
' lee RenmeVex, calculados a partir de lo recibido:
'   envío (cualquier dirección no nombrada abajo): 000 y lo guardado para un PGC, STF2 u otro
'     cuerpo no vacío; 001 y el motivo para uno vacío o un PGC/STF2 ilegible. Un cuerpo con
'     FALLAR<n> se rechaza (001) las n primeras veces que llega. Uno con CONFIRMAR pide
'     confirmación y uno con FOTO pide una foto (cabeceras Router-Interaction-*).
'   interaccion.aspx: la respuesta a una confirmación (VALUE=YES da 000, VALUE=NO 001).
'   foto.aspx: la foto (multipart, campo attachedFile), que se guarda y se confirma.
' Uso: Router.exe [puerto (8085)] [carpeta (recibidos junto al programa)]
Imports System.IO
Imports System.Net
Imports System.Text

Module Router
    Private carpeta As String
    Private base As String
    Private ReadOnly vecesRecibido As New Dictionary(Of String, Integer)
    Private contador As Integer = 0

    Sub Main(args() As String)
        Dim puerto As String = If(args.Length > 0, args(0), "8085")
        carpeta = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recibidos"))
        Directory.CreateDirectory(carpeta)
        base = "http://127.0.0.1:" & puerto & "/"
        Dim servidor As New HttpListener()
        servidor.Prefixes.Add(base)
        servidor.Start()
        Console.WriteLine("Router escuchando en " & base & ", guardando en " & carpeta)
        While True
            Dim contexto As HttpListenerContext = servidor.GetContext()
            Try
                Atender(contexto)
            Catch ex As Exception
                Console.WriteLine("Error: " & ex.Message)
                contexto.Response.StatusCode = 500
                contexto.Response.Close()
            End Try
        End While
    End Sub

    Private Sub Atender(contexto As HttpListenerContext)
        Dim peticion As HttpListenerRequest = contexto.Request
        Dim cuerpo() As Byte
        Using memoria As New MemoryStream()
            peticion.InputStream.CopyTo(memoria)
            cuerpo = memoria.ToArray()
        End Using
        Dim texto As String = Encoding.GetEncoding(1252).GetString(cuerpo)
        Dim pagina As String = peticion.Url.AbsolutePath.ToLowerInvariant()
        Dim id As String = peticion.QueryString("id")
        Dim respuesta As HttpListenerResponse = contexto.Response
        Dim contestacion As String

        If pagina.EndsWith("/interaccion.aspx") Then
            contestacion = If(peticion.QueryString("VALUE") = "YES", "000Confirmado " & id, "001Rechazado " & id)
        ElseIf pagina.EndsWith("/foto.aspx") Then
            Dim foto() As Byte = Adjunto(cuerpo, texto)
            If foto Is Nothing Then
                contestacion = "001Sin fichero attachedFile"
            Else
                contestacion = "Foto " & Guardar(foto, "jpg", peticion)
                PedirInteraccion(respuesta, "CONFIRMATION", "Confirme la foto de " & id, "interaccion.aspx?id=" & id, "&accion=foto")
            End If
        Else
            contestacion = Envio(cuerpo, texto, peticion, respuesta)
        End If

        Console.WriteLine(peticion.HttpMethod & " " & peticion.Url.PathAndQuery & " -> " & contestacion)
        Dim salida() As Byte = Encoding.GetEncoding(1252).GetBytes(contestacion)
        respuesta.ContentType = "text/plain; charset=windows-1252"
        respuesta.ContentLength64 = salida.Length
        respuesta.OutputStream.Write(salida, 0, salida.Length)
        respuesta.Close()
    End Sub

    Private Function Envio(cuerpo() As Byte, texto As String, peticion As HttpListenerRequest, respuesta As HttpListenerResponse) As String
        If cuerpo.Length = 0 Then Return "001Cuerpo vacío"
        Dim tipo As String = If(peticion.QueryString("wacom") = "1", "twacom", "stf2cifrado")
        If texto.StartsWith("PGC") Then
            tipo = "pgc"
            If Not Legible(texto.Split(ChrW(10)).Skip(1)) Then Return "001PGC ilegible"
        ElseIf texto.StartsWith("STF2") Then
            tipo = "stf2"
            If Not texto.StartsWith("STF2Anoto STF") OrElse Not Legible(texto.Split(ChrW(10)).Skip(1)) Then Return "001STF2 ilegible"
        End If
        Dim veces As Integer = 0
        vecesRecibido.TryGetValue(texto, veces)
        vecesRecibido(texto) = veces + 1
        Dim marca As Integer = texto.IndexOf("FALLAR")
        If marca >= 0 AndAlso veces < Val(texto.Substring(marca + 6)) Then Return "001Rechazado por el router (vez " & (veces + 1) & ")"
        Dim guardado As String = Guardar(cuerpo, tipo, peticion)
        If texto.Contains("CONFIRMAR") Then
            PedirInteraccion(respuesta, "CONFIRMATION", "Confirme el envio de " & guardado, "interaccion.aspx?id=" & contador, "&accion=confirmar")
        ElseIf texto.Contains("FOTO") Then
            PedirInteraccion(respuesta, "FILEATTACH", "Adjunte una foto para " & guardado, "foto.aspx?id=" & contador, "&accion=foto")
        End If
        Return "000Recibido " & guardado
    End Function

    ''' <summary>Cada línea no vacía empieza por una dirección de página de cuatro números.</summary>
    Private Function Legible(lineas As IEnumerable(Of String)) As Boolean
        Dim trazos = lineas.Select(Function(l) l.Trim()).Where(Function(l) l.Length > 0).ToList()
        Return trazos.Count > 0 AndAlso trazos.All(Function(l) l.Split(" "c)(0).Split("."c).Length = 4 AndAlso l.Split(" "c)(0).Split("."c).All(Function(n) n.Length > 0 AndAlso n.All(AddressOf Char.IsDigit)))
    End Function

    Private Sub PedirInteraccion(respuesta As HttpListenerResponse, clase As String, instruccion As String, direccion As String, acciones As String)
        respuesta.AddHeader("Router-Interaction-Instruction", instruccion)
        respuesta.AddHeader("Router-Interaction-BaseURL", base & direccion)
        respuesta.AddHeader("Router-Interaction-Actions", acciones)
        respuesta.AddHeader("Router-Interaction-Type", clase)
    End Sub

    ''' <summary>Guarda el cuerpo como &lt;n&gt;.&lt;tipo&gt; y anota en recibidos.log su tamaño y el IDPUESTO.</summary>
    Private Function Guardar(datos() As Byte, tipo As String, peticion As HttpListenerRequest) As String
        contador += 1
        Dim nombre As String = "recibido" & contador & "." & tipo
        File.WriteAllBytes(Path.Combine(carpeta, nombre), datos)
        Dim descripcion As String = nombre & " (" & datos.Length & " bytes)"
        File.AppendAllText(Path.Combine(carpeta, "recibidos.log"), descripcion & " IDPUESTO=" & peticion.Headers("IDPUESTO") & vbLf)
        Return descripcion
    End Function

    ''' <summary>El contenido del campo attachedFile de un cuerpo multipart.</summary>
    Private Function Adjunto(cuerpo() As Byte, texto As String) As Byte()
        Dim campo As Integer = texto.IndexOf("name=""attachedFile""")
        If campo < 0 Then Return Nothing
        Dim inicio As Integer = texto.IndexOf(vbCrLf & vbCrLf, campo) + 4
        Dim fin As Integer = texto.LastIndexOf(vbCrLf & "--")
        If inicio < 4 OrElse fin < inicio Then Return Nothing
        Return cuerpo.Skip(inicio).Take(fin - inicio).ToArray()
    End Function
End Module
