' Sustituto de HDVisorTrazos, el visor de trazos. Anota en visor.log, junto a sí mismo, el
' .pgc o .stf2 que recibe y su tamaño.
Imports System.IO

Module VisorTrazos
    Sub Main(args() As String)
        Dim carpeta As String = AppDomain.CurrentDomain.BaseDirectory
        File.AppendAllText(Path.Combine(carpeta, "visor.log"), args(0) & " " & New FileInfo(args(0)).Length & " bytes" & Environment.NewLine)
    End Sub
End Module
