<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Una copia de la salida de compilación de RenmeVex en una carpeta temporal, arrancada con
''' mono bajo la pantalla de DISPLAY, con su propio HOME. Se cierra al desecharla.
''' </summary>
Public Class Instancia
    Implements IDisposable

    Public Shared ReadOnly Salida As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "src", "bin", "Debug"))
    Public ReadOnly Carpeta As String = Path.Combine(Path.GetTempPath(), "renmevex-" & Guid.NewGuid().ToString("N"))
    Private proceso As Process
    Private router As Process

    Public Sub New()
        Copiar(Salida, Carpeta)
        Directory.CreateDirectory(Ruta("home"))
    End Sub

    Private Shared Sub Copiar(origen As String, destino As String)
        Directory.CreateDirectory(destino)
        For Each fichero As String In Directory.GetFiles(origen)
            File.Copy(fichero, Path.Combine(destino, Path.GetFileName(fichero)))
        Next
        For Each carpeta As String In Directory.GetDirectories(origen)
            Copiar(carpeta, Path.Combine(destino, Path.GetFileName(carpeta)))
        Next
    End Sub

    Public Function Ruta(ParamArray partes() As String) As String
        Return Path.Combine(New String() {Carpeta}.Concat(partes).ToArray())
    End Function

    ''' <summary>Cambia una clave de appSettings de RenmeVex.exe.config.</summary>
    Public Sub Configurar(clave As String, valor As String)
        Dim config As XDocument = XDocument.Load(Ruta("RenmeVex.exe.config"))
        config.Descendants("add").First(Function(a) a.@key = clave).@value = valor
        config.Save(Ruta("RenmeVex.exe.config"))
    End Sub

    ''' <summary>Una clave de appSettings, leída cuando RenmeVex no está a mitad de escribir el fichero.</summary>
    Public Function Configuracion(clave As String) As String
        Dim config As XDocument = Nothing
        Esperar(Function()
                    Try
                        config = XDocument.Parse(Leer(Ruta("RenmeVex.exe.config")))
                        Return True
                    Catch ex As Xml.XmlException
                        Return False
                    End Try
                End Function, "un RenmeVex.exe.config completo", 10)
        Return config.Descendants("add").First(Function(a) a.@key = clave).@value
    End Function

    ''' <summary>Arranca RenmeVex (desde su carpeta o desde otra) y espera a que el log diga "Fin Inicio".</summary>
    Public Sub Arrancar(Optional directorio As String = Nothing)
        Dim inicio As New ProcessStartInfo("mono", Ruta("RenmeVex.exe"))
        inicio.WorkingDirectory = If(directorio, Carpeta)
        inicio.UseShellExecute = False
        inicio.RedirectStandardInput = True
        inicio.EnvironmentVariables("MONO_IOMAP") = "all"
        inicio.EnvironmentVariables("HOME") = Ruta("home")
        inicio.EnvironmentVariables.Remove("XDG_CONFIG_HOME")
        inicio.EnvironmentVariables.Remove("XDG_DATA_HOME")
        Dim inicios As Integer = Log().Split(ChrW(10)).Count(Function(l) l.Contains("Fin Inicio"))
        proceso = Process.Start(inicio)
        proceso.StandardInput.Close()
        Esperar(Function() Log().Split(ChrW(10)).Count(Function(l) l.Contains("Fin Inicio")) > inicios, "el inicio")
    End Sub

    ''' <summary>
    ''' Arranca el sustituto del router en un puerto libre, guardando en router\, y apunta a él
    ''' URL y URLWacom.
    ''' </summary>
    Public Sub ArrancarRouter()
        Dim libre As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        libre.Start()
        Dim puerto As Integer = CType(libre.LocalEndpoint, Net.IPEndPoint).Port
        libre.Stop()
        Dim inicio As New ProcessStartInfo("mono", Path.Combine(Salida, "..", "..", "..", "..", "stubs", "Router", "bin", "Debug", "Router.exe") & " " & puerto & " " & Ruta("router"))
        inicio.UseShellExecute = False
        inicio.RedirectStandardOutput = True
        router = Process.Start(inicio)
        If router.StandardOutput.ReadLine() Is Nothing Then Throw New InvalidOperationException("El router no arrancó")
        Configurar("URL", "http://127.0.0.1:" & puerto & "/ash.aspx")
        Configurar("URLWacom", "http://127.0.0.1:" & puerto & "/wacom.aspx")
    End Sub

    ''' <summary>Lo que el router anotó de cada cuerpo guardado (nombre, bytes, IDPUESTO).</summary>
    Public Function Recibidos() As String()
        Return Leer(Ruta("router", "recibidos.log")).Split(New Char() {ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>Espera una ventana con ese título y le manda las órdenes de xdotool.</summary>
    Public Shared Sub Responder(titulo As String, ParamArray ordenes() As String)
        Dim ventana As String = ""
        Esperar(Function()
                    ventana = Xdotool("search --onlyvisible --name """ & titulo & """").Split(ChrW(10))(0)
                    Return ventana <> ""
                End Function, "la ventana " & titulo)
        Xdotool("windowfocus " & ventana)
        For Each orden As String In ordenes
            Threading.Thread.Sleep(300)
            Xdotool(orden)
        Next
    End Sub

    Public Shared Function Xdotool(argumentos As String) As String
        Dim inicio As New ProcessStartInfo("xdotool", argumentos)
        inicio.UseShellExecute = False
        inicio.RedirectStandardOutput = True
        inicio.RedirectStandardError = True
        Using p As Process = Process.Start(inicio)
            Dim salida As String = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
            Return salida
        End Using
    End Function

    ''' <summary>Pulsa el control visible cuyo texto casa con el patrón.</summary>
    Public Shared Sub Pulsar(texto As String)
        Dim control As String = ""
        Esperar(Function()
                    control = Xdotool("search --onlyvisible --name """ & texto & """").Split(ChrW(10))(0)
                    Return control <> ""
                End Function, "el control " & texto)
        Xdotool("mousemove --window " & control & " 5 5 click 1")
    End Sub

    ''' <summary>Pulsa la pestaña i-ésima (la ventana sin gestor de ventanas está en 22,22).</summary>
    Public Shared Sub Pestaña(indice As Integer)
        Xdotool("mousemove " & (72 + 95 * indice) & " 30 click 1")
        Threading.Thread.Sleep(500)
    End Sub

    <Runtime.InteropServices.DllImport("libX11.so.6")>
    Private Shared Function XOpenDisplay(nombre As IntPtr) As IntPtr
    End Function
    <Runtime.InteropServices.DllImport("libX11.so.6")>
    Private Shared Function XInternAtom(pantalla As IntPtr, nombre As String, soloSiExiste As Boolean) As IntPtr
    End Function
    <Runtime.InteropServices.DllImport("libX11.so.6")>
    Private Shared Function XSendEvent(pantalla As IntPtr, ventana As IntPtr, propagar As Boolean, mascara As IntPtr, evento() As Long) As Integer
    End Function
    <Runtime.InteropServices.DllImport("libX11.so.6")>
    Private Shared Function XCloseDisplay(pantalla As IntPtr) As Integer
    End Function

    ''' <summary>Pide cerrar la ventana de ese título como lo haría su botón de cierre (WM_DELETE_WINDOW).</summary>
    Public Shared Sub Cerrar(titulo As String)
        Dim ventana As Long = CLng(Xdotool("search --onlyvisible --name """ & titulo & """").Split(ChrW(10))(0))
        Dim pantalla As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim evento(23) As Long
        evento(0) = 33
        evento(2) = 1
        evento(3) = pantalla.ToInt64()
        evento(4) = ventana
        evento(5) = XInternAtom(pantalla, "WM_PROTOCOLS", False).ToInt64()
        evento(6) = 32
        evento(7) = XInternAtom(pantalla, "WM_DELETE_WINDOW", False).ToInt64()
        XSendEvent(pantalla, New IntPtr(ventana), False, IntPtr.Zero, evento)
        XCloseDisplay(pantalla)
    End Sub

    ''' <summary>Cierra RenmeVex (matándolo) para poder arrancarlo otra vez.</summary>
    Public Sub Parar()
        proceso.Kill()
        proceso.WaitForExit()
    End Sub

    ''' <summary>
    ''' Deja un fichero en la carpeta de escucha de una vez: se escribe fuera y se mueve, porque
    ''' aquí RenmeVex puede leerlo mientras otro proceso aún lo escribe.
    ''' </summary>
    Public Sub Soltar(nombre As String, contenido() As Byte)
        File.WriteAllBytes(Ruta(nombre), contenido)
        File.Move(Ruta(nombre), Ruta("tmp", nombre))
    End Sub

    Public Sub Soltar(nombre As String, contenido As String)
        Soltar(nombre, Text.Encoding.UTF8.GetBytes(contenido))
    End Sub

    Public Function Log() As String
        Return Leer(Ruta("RenmeVex.log"))
    End Function

    Public Shared Function Leer(fichero As String) As String
        Try
            Using lector As New StreamReader(New FileStream(fichero, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete))
                Return lector.ReadToEnd()
            End Using
        Catch ex As IOException
            Return ""
        End Try
    End Function

    Public Function Ficheros(carpeta As String, Optional patron As String = "*") As String()
        Return Directory.GetFiles(Ruta(carpeta), patron).Select(Function(f) Path.GetFileName(f)).ToArray()
    End Function

    ''' <summary>Las filas del historial de envíos (Envios.xml).</summary>
    Public Function Historial() As List(Of XElement)
        Dim texto As String = Leer(Ruta("Envios.xml"))
        If texto = "" Then Return New List(Of XElement)
        Return XDocument.Parse(texto).Root.Elements().Where(Function(e) e.Name.LocalName <> "schema").ToList()
    End Function

    Public Shared Sub Esperar(condicion As Func(Of Boolean), que As String, Optional segundos As Integer = 60)
        Dim limite As Date = Now.AddSeconds(segundos)
        While Not condicion()
            If Now > limite Then Throw New TimeoutException("No se llegó a " & que)
            Threading.Thread.Sleep(250)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If proceso IsNot Nothing AndAlso Not proceso.HasExited Then
            proceso.Kill()
            proceso.WaitForExit()
        End If
        If router IsNot Nothing AndAlso Not router.HasExited Then router.Kill()
        ' GetStrokes, arrancado por RenmeVex desde ap701c\, no se cierra con él al matarlo.
        Process.Start("pkill", "-f " & Carpeta).WaitForExit()
        Try
            Directory.Delete(Carpeta, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
