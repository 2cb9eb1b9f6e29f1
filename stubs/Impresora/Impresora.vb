' Sustituto de los programas de impresión que usa RenmeVex (gswin32c.exe, en sus tres
' carpetas, gsview32.exe y Adobe Reader), que no se pueden tener aquí y mandarían el trabajo
' a una impresora. Deja el trabajo recibido como un fichero en la carpeta cola\ de la
' carpeta desde la que se le arrancó: programa, carpeta, fichero, impresora, dispositivo y
' argumentos. Termina con código 0; como Adobe Reader (/t), sigue abierto 30 segundos, que
' es lo que RenmeVex espera antes de pedirle que cierre su ventana.
Imports System.IO

Module Impresora
    Function Main(args() As String) As Integer
        Dim programa As String = Path.GetFileName(Reflection.Assembly.GetEntryAssembly().Location)
        Dim fichero As String = args.FirstOrDefault(Function(a) File.Exists(a))
        Dim impresora As String = ""
        Dim dispositivo As String = ""
        For i As Integer = 0 To args.Length - 1
            If args(i).StartsWith("-sDEVICE=") Then dispositivo = args(i).Substring(9)
            If args(i).StartsWith("-sOutputFile=%printer%") Then impresora = args(i).Substring(22)
            ' gsview32: "fichero" -s<impresora>; Adobe Reader: /t "fichero" <impresora>.
            If args(i).StartsWith("-s") AndAlso Not args(i).Contains("=") Then impresora = args(i).Substring(2)
            If args(i) = "/t" AndAlso i + 2 < args.Length Then impresora = String.Join(" ", args.Skip(i + 2))
        Next
        Dim cola As String = Path.Combine(Environment.CurrentDirectory, "cola")
        Directory.CreateDirectory(cola)
        File.WriteAllLines(Path.Combine(cola, DateTime.Now.Ticks & ".trabajo"), {
            "programa=" & programa,
            "carpeta=" & Environment.CurrentDirectory,
            "fichero=" & fichero,
            "impresora=" & impresora,
            "dispositivo=" & dispositivo,
            "argumentos=" & String.Join(" | ", args)})
        If args.Contains("/t") Then Threading.Thread.Sleep(30000)
        Return 0
    End Function
End Module
