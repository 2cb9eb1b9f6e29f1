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

    Public Function Configuracion(clave As String) As String
        Return XDocument.Load(Ruta("RenmeVex.exe.config")).Descendants("add").First(Function(a) a.@key = clave).@value
    End Function

    ''' <summary>Arranca RenmeVex y espera a que el log diga "Fin Inicio".</summary>
    Public Sub Arrancar()
        Dim inicio As New ProcessStartInfo("mono", "RenmeVex.exe")
        inicio.WorkingDirectory = Carpeta
        inicio.UseShellExecute = False
        inicio.RedirectStandardInput = True
        inicio.EnvironmentVariables("MONO_IOMAP") = "all"
        inicio.EnvironmentVariables("HOME") = Ruta("home")
        inicio.EnvironmentVariables.Remove("XDG_CONFIG_HOME")
        inicio.EnvironmentVariables.Remove("XDG_DATA_HOME")
        proceso = Process.Start(inicio)
        proceso.StandardInput.Close()
        Esperar(Function() Log().Contains("Fin Inicio"), "el inicio")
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
        ' GetStrokes, arrancado por RenmeVex desde ap701c\, no se cierra con él al matarlo.
        Process.Start("pkill", "-f " & Carpeta).WaitForExit()
        Try
            Directory.Delete(Carpeta, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
