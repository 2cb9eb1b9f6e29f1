' Sustituto de las bibliotecas de Anoto (InkConverter y AnotoUtility), que no se pueden
' obtener aquí. Solo tiene los miembros que llaman RenmeVex y GetStrokes y trabaja sobre
' los formatos de texto inventados para los sustitutos (ver README):
'   STF2: bytes 0-3 "STF2", bytes 4-12 "Anoto STF", salto de línea y un trazo por línea.
'   PGC:  una primera línea "PGC" y un trazo por línea.
' Un trazo es "<dirección de página> x,y x,y ...", con la página como "92.2266.1.5".
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Global.Anoto.Live.Ink
    Public Enum ConversionOptions
        None = 0
        ConvertAllStrokes = 1
        AddStartDot = 2
    End Enum
End Namespace

Namespace Global.Anoto.Live.InkConverter
    Public Enum ConversionOptions
        None = 0
        ConvertAllStrokes = 1
        AddStartDot = 2
    End Enum

    Public NotInheritable Class InkConverter
        Private Sub New()
        End Sub

        Public Shared Function ConvertStfToPgc11(entrada As Stream, opciones As Anoto.Live.Ink.ConversionOptions, pluma As String) As MemoryStream
            Return ConvertStfToPgc11(entrada, CType(CInt(opciones), ConversionOptions), pluma)
        End Function

        ''' <summary>
        ''' Devuelve el PGC de los trazos del STF2; un flujo vacío si no hay trazos.
        ''' Con AddStartDot cada trazo empieza con un punto repetido en su origen.
        ''' </summary>
        Public Shared Function ConvertStfToPgc11(entrada As Stream, opciones As ConversionOptions, pluma As String) As MemoryStream
            Dim lector As New StreamReader(entrada, Encoding.ASCII)
            Dim texto As String = lector.ReadToEnd()
            If Not texto.StartsWith("STF2Anoto STF") Then
                Throw New ArgumentException("El fichero no es STF2")
            End If
            Dim lineas As List(Of String) = Trazos(texto)
            Dim salida As New MemoryStream()
            If lineas.Count = 0 Then Return salida
            Dim pgc As New StringBuilder("PGC" & vbLf)
            For Each trazo As String In lineas
                Dim partes() As String = trazo.Split(" "c)
                If (opciones And ConversionOptions.AddStartDot) <> 0 AndAlso partes.Length > 1 Then
                    trazo = partes(0) & " " & partes(1) & trazo.Substring(partes(0).Length)
                End If
                pgc.Append(trazo).Append(vbLf)
            Next
            Dim bytes() As Byte = Encoding.ASCII.GetBytes(pgc.ToString())
            salida.Write(bytes, 0, bytes.Length)
            Return salida
        End Function

        ''' <summary>Las líneas de trazo que siguen a la cabecera (STF2 o PGC).</summary>
        Friend Shared Function Trazos(texto As String) As List(Of String)
            Dim lineas As New List(Of String)(texto.Replace(vbCr, "").Split(ChrW(10)))
            lineas.RemoveAt(0)
            lineas.RemoveAll(Function(l) l.Trim().Length = 0)
            Return lineas
        End Function
    End Class
End Namespace

Namespace Global.AnotoUtility
    <ComVisible(True), ProgId("AnotoUtility.File")>
    Public Class File
        Public Function Read(ruta As String) As Byte()
            Return IO.File.ReadAllBytes(ruta)
        End Function

        Public Sub Write(ruta As String, datos As Object)
            IO.File.WriteAllBytes(ruta, CType(datos, Byte()))
        End Sub
    End Class

    ''' <summary>Reparte un PGC por direcciones de página.</summary>
    <ComVisible(True), ProgId("AnotoUtility.PgcSplitter")>
    Public Class PgcSplitter
        Protected paginas As New List(Of String)
        Protected trazos As New List(Of String)

        ''' <summary>Las direcciones de página del PGC, en el orden en que aparecen.</summary>
        Public Function Load(datos As Object) As Array
            Dim texto As String = Encoding.ASCII.GetString(CType(datos, Byte()))
            If Not texto.StartsWith("PGC") Then Throw New COMException("PGC no válido")
            trazos = Anoto.Live.InkConverter.InkConverter.Trazos(texto)
            paginas.Clear()
            For Each trazo As String In trazos
                Dim pagina As String = trazo.Split(" "c)(0)
                If pagina.Split("."c).Length <> 4 Then Throw New COMException("Dirección de página no válida: " & pagina)
                If Not paginas.Contains(pagina) Then paginas.Add(pagina)
            Next
            Return paginas.ToArray()
        End Function

        ''' <summary>El PGC de una página o de varias (una cadena o una matriz de cadenas).</summary>
        Public Function Save(paginasElegidas As Object) As Object
            Dim elegidas As New List(Of String)
            If TypeOf paginasElegidas Is String Then
                elegidas.Add(CStr(paginasElegidas))
            Else
                For Each p As Object In CType(paginasElegidas, IEnumerable)
                    elegidas.Add(CStr(p))
                Next
            End If
            Dim pgc As New StringBuilder("PGC" & vbLf)
            For Each trazo As String In trazos
                If elegidas.Contains(trazo.Split(" "c)(0)) Then pgc.Append(trazo).Append(vbLf)
            Next
            Return Encoding.ASCII.GetBytes(pgc.ToString())
        End Function
    End Class

    ''' <summary>Reparte un PGC por licencias: la k-ésima página es la licencia k.</summary>
    <ComVisible(True), ProgId("AnotoUtility.PgcSplitterEx")>
    Public Class PgcSplitterEx
        Inherits PgcSplitter

        ''' <summary>"&lt;página&gt;#&lt;k&gt;" por cada página, con k desde 1.</summary>
        Public Function Insert(datos As Object) As Object()
            Load(datos)
            Dim licencias As New List(Of Object)
            For k As Integer = 1 To paginas.Count
                licencias.Add(paginas(k - 1) & "#" & k)
            Next
            Return licencias.ToArray()
        End Function

        ''' <summary>El PGC de la licencia k, pedida como "*.*.*.*#k".</summary>
        Public Function Extract(patron As String) As Object
            Dim k As Integer = CInt(patron.Substring(patron.LastIndexOf("#"c) + 1))
            If k < 1 OrElse k > paginas.Count Then Throw New COMException("Licencia inexistente: " & patron)
            Return Save(paginas(k - 1))
        End Function
    End Class
End Namespace
