' Sustituto de HDVisorTrazos, el visor de trazos. Anota en visor.log, junto a sí mismo, el
' .pgc o .stf2 que recibe y guarda una copia en vistos\.
Imports System.IO

Module VisorTrazos
    Sub Main(args() As String)
        Dim carpeta As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Path.Combine(carpeta, "vistos"))
        File.Copy(args(0), Path.Combine(carpeta, "vistos", Path.GetFileName(args(0))), True)
        File.AppendAllText(Path.Combine(carpeta, "visor.log"), args(0) & " " & New FileInfo(args(0)).Length & " bytes" & Environment.NewLine)
    End Sub
End Module
