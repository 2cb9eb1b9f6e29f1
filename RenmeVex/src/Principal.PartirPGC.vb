' Splits incoming PGC files into smaller PGC files with the AnotoUtility COM components and passes
' the results to a send queue. SplitPGC holds the BloqueoSplitter lock for the whole split, so
' only one file is split at a time. Each book not listed in My.Settings.bookscopiado becomes its
' own file in pgcSplitter, and listed books are regrouped. A file whose books are all listed goes
' to SplitPGCCopiado, which copies PAD files into the shared Anoto folder, splits by license and
' then removes those PADs. Every output path is added to miCola, then productor() is called, and
' the retry routines move pgcKO files back into pgcSplitter to queue them again.
Option Compare Text

Imports System.Threading
Imports System.IO
Imports System.Data.SqlClient
Imports System.ComponentModel.BackgroundWorker
Imports SignLib
Imports System.Collections


Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when the file is missing or can be opened for reading with FileShare.None,
    ''' meaning no other process holds it open, and False when that open raises an IOException.
    ''' Other exceptions, such as UnauthorizedAccessException, are not caught and reach the caller.
    ''' </summary>
    Private Function FicheroDescargado(ByVal File As String) As Boolean
        Try
            Dim stream As IO.FileStream

            If Not IO.File.Exists(File) Then Return True
            stream = New IO.FileStream(File, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
            stream.Close()
            'If We Opened the file File is free
            Return True

        Catch ex As IOException
            'The file File is not free
            Return False

        End Try
    End Function

    Private Sub SplitPGC(ByVal FileName As String)

        EscribirLogFicheros(FileName, "ANTES DE SYNCLOCK")

        ' The log lines on either side of the lock show how long a call waited for another split.
        ' The lock covers everything up to the move to pgcOriginal, including any SplitPGCCopiado
        ' call.
        SyncLock BloqueoSplitter
            EscribirLogFicheros(FileName, "DESPUES DE SYNCLOCK")
            Dim LibroActual As String

            Try
                EscribirLogFicheros(FileName, "ANTES ANOTOUTILITY")
                Dim _File As AnotoUtility.File = CreateObject("AnotoUtility.File")

                EscribirLogFicheros(FileName, "ANTES DE PGCREADFILE")
                Dim PGCReadFile() As Byte = _File.Read(FileName)
                Dim Splitter As AnotoUtility.PgcSplitter = CreateObject("AnotoUtility.PgcSplitter")
                Dim oInfoFichero As New FileInfo(FileName)
                Dim oFazLibros As Array
                Try
                    EscribirLogFicheros(FileName, "ANTES DE SPLITTER.LOAD")
                    oFazLibros = Splitter.Load(PGCReadFile)
                    EscribirLogFicheros(FileName, "DESPUES DE SPLITTER.LOAD")
                Catch
                    EscribirLogFicheros(FileName, "PGC defectuoso")
                    ' A file that fails to load is moved to pgcKO, where Reintentar and
                    ' ReenviarPgcsFallidos look for it. The exception thrown next is only logged
                    ' by the outer Catch, so the move to pgcOriginal does not happen.
                    Dim NewFile As String = PathAplicacion & "pgcKO\" & oInfoFichero.Name
                    System.IO.File.Move(FileName, NewFile)
                    Throw New System.Exception("Exception PGC Corrupto")
                End Try

                ' lstLibrosASacar gathers the books found in bookscopiado. bSacar records that at
                ' least one book was found and bBorrador that at least one was not, and together
                ' they choose the step after the loop.
                Dim lstLibrosASacar As New List(Of String)
                Dim bBorrador As Boolean = False
                Dim bSacar As Boolean = False

                ' Load returns the names of the books in the file. Because of Option Compare Text,
                ' the comparison with txtIgnorar.Text ignores case, and an ignored book sets
                ' neither flag.
                For i As Integer = 0 To oFazLibros.Length - 1

                    'Coger el nombre sin ".stf2"
                    LibroActual = oFazLibros(i)
                    'Tengo que pasarle el nombre  del libroActual sin sufijos

                    If LibroActual <> txtIgnorar.Text Then
                        Dim partesLibro() As String
                        partesLibro = LibroActual.Split(".stf2")
                        Dim nombreBook As String

                        ' nombreBook is built from partesLibro(0) and the second and third
                        ' dot-separated fields of the book name. A name with fewer than three
                        ' fields throws IndexOutOfRangeException, and the outer Catch logs it and
                        ' leaves the source file in place.
                        nombreBook = partesLibro(0) & "." & LibroActual.Split(".")(1) & "." & LibroActual.Split(".")(2)

                        ' The book counts as copied when bookscopiado holds it whole, not as a part
                        ' of a longer address.
                        Dim bCopiado As Boolean = Regex.IsMatch(My.Settings.bookscopiado, "(?<![\d.])" & Regex.Escape(nombreBook) & "(?![\d.])")
                        If bCopiado Then
                            lstLibrosASacar.Add(LibroActual)
                            bSacar = True

                        Else
                            bBorrador = True
                        End If

                        ' Only a book not in bookscopiado is written out on its own.
                        If Not bCopiado Then

                            Try
                                Dim outputPGC As Object
                                EscribirLogFicheros(FileName, "ANTES DE PARTIR")
                                ' Save with a single name returns only that book's data, which is
                                ' written as-is through a new AnotoUtility.File object.
                                outputPGC = Splitter.Save(LibroActual)
                                Dim _FileNew As AnotoUtility.File = CreateObject("AnotoUtility.File")
                                Dim Nombre As String
                                ' The GUID keeps output names unique when the same source and book
                                ' are split more than once.
                                Nombre = Guid.NewGuid.ToString().ToUpper()
                                ' This needs the source name to be at least 14 characters long. A
                                ' shorter name throws here and ends up in the MsgBox below, and the
                                ' file stays where it is.
                                Dim NewFile As String = PathAplicacion & "pgcSplitter\" & oInfoFichero.Name.Substring(0, 14) & "-" & LibroActual & "-" & Nombre & ".pgc"
                                _FileNew.Write(NewFile, outputPGC)
                                EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt") & " " & NewFile, "GENERADO")
                                ' Each book file is queued, and productor() called, as soon as it
                                ' is written. A failure on a later book therefore leaves the
                                ' earlier ones already queued.
                                miCola.Enqueue(NewFile)
                                EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt") & " " & NewFile, "FICHERO EN COLA PARA SER ENVIADO")
                                productor()
                                EscribirLogFicheros("", "Productor invocado")
                            Catch ex As Exception
                                ' The MsgBox blocks this thread, which still holds the lock, until
                                ' the user closes it. The rethrow then reaches the outer Catch and
                                ' the source file is not moved.
                                MsgBox("Error escribiendo fichero" & ex.Message)
                                Throw
                            End Try
                        End If
                    End If
                Next

                ' In a mixed file the unlisted books have already been written one by one. The
                ' listed books are saved together as one BOOKS-<GUID>.pgc in
                ' My.Settings.RutaEscucha instead of pgcSplitter, and that file is not queued
                ' here.
                If bSacar = True And bBorrador = True Then

                    Try
                        Dim GeneratedPGC As Object
                        GeneratedPGC = Splitter.Save(lstLibrosASacar.ToArray)
                        Dim _FileNew As AnotoUtility.File = CreateObject("AnotoUtility.File")
                        Dim Nombre As String
                        Nombre = Guid.NewGuid.ToString().ToUpper()
                        _FileNew.Write(My.Settings.RutaEscucha & "BOOKS-" & Nombre & ".pgc", GeneratedPGC)
                    Catch ex As Exception
                        MsgBox("Error escribiendo fichero" & ex.Message)
                        Throw
                    End Try

                End If

                ' When every book that was not ignored is listed, the whole file goes through the
                ' license split instead. When no book is listed, the per-book files are the only
                ' output and the source just moves to pgcOriginal.
                If bSacar = True And bBorrador = False Then
                    SplitPGCCopiado(FileName)
                End If

                EscribirLogFicheros(FileName, "FICHERO A MOVERSE  " & PathAplicacion & "pgcOriginal\")
                oInfoFichero = New FileInfo(FileName)
                ' The move runs after all output is written, whichever branch ran. File.Move
                ' throws if pgcOriginal already holds that name, and the outer Catch then leaves
                ' the source in place.
                System.IO.File.Move(FileName, PathAplicacion & "pgcOriginal\" & oInfoFichero.Name)

                Try
                    EscribirLogFicheros("", "Inicio Nothing PGCFILE ")
                    ' Setting these variables to Nothing only drops the references. The COM
                    ' objects are freed when the runtime releases their wrappers.
                    _File = Nothing
                    EscribirLogFicheros("", "Inicio Nothing SPLITTER ")
                    Splitter = Nothing
                    EscribirLogFicheros("", "Fin Nothing ")
                Catch ex As Exception
                    EscribirLogFicheros("", "Error Dipose ")
                End Try

            Catch ex As Exception

                EscribirLogFicheros(FileName, "Error splitPGC ")
                ' Nothing is rethrown, so a failed split is visible only in the file log and never
                ' reaches the caller.
                EscribirLogFicheros(ex.Message, "Excepcion " & If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, ""))
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Called from SplitPGC while that method holds BloqueoSplitter. Its SYNCLOCK log lines only
    ''' mark times, and it takes no lock of its own.
    ''' </summary>
    Private Sub SplitPGCCopiado(ByVal FileName As String)
        Dim iEncolados As Integer = 0

        EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt"), "ANTES DE SYNCLOCK")

        EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt"), "DESPUES DE SYNCLOCK")

        ' copiarPADs2Anoto runs outside the Try. A missing Anoto folder or a copy error therefore
        ' goes straight to SplitPGC's Catch, skipping both the whole-file fallback and the Finally
        ' cleanup.
        copiarPADs2Anoto()
        EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt"), "DESPUES DE COPIAR PADS ANOTO")

        Dim _File As AnotoUtility.File = CreateObject("AnotoUtility.File")
        Try
            'Leemos el pgc
            Dim PGCReadFile As Object
            PGCReadFile = _File.Read(FileName)

            Dim Splitter As AnotoUtility.PgcSplitterEx = CreateObject("AnotoUtility.PgcSplitterEx")

            EscribirLogFicheros(FileName, "PGC LEIDO")

            'Insertamos la streamcypher key
            Dim lLicencias As Object()
            ' Insert returns one string per license, each with a number after "#". The log reports
            ' Length - 1 as the count.
            lLicencias = Splitter.Insert(PGCReadFile)
            EscribirLogFicheros(FileName, "PGC DATOS INSERTADOS, LICENCIAS " & CStr(lLicencias.Length - 1))


            Dim Comienzo As Integer = 0
            ' Example: for licenses "a#1", "a#3", "a#2" the first entry does not end in "0", so
            ' Comienzo is 1. The loop below finds iLicencia 3, and numbers 1, 2 and 3 are
            ' extracted. Only the last character is checked, so a first entry "a#10" also starts
            ' at 0.
            If lLicencias(0).ToString.EndsWith("0") Then
                Comienzo = 0
            Else
                Comienzo = 1
            End If

            Dim iLicencia As Integer = 0
            ' An entry with no "#", or with something non-numeric after it, throws. An empty array
            ' has already failed at lLicencias(0). Both cases reach the Catch with nothing queued.
            For I As Integer = 0 To lLicencias.Length - 1
                Dim linea As String = ""
                linea = lLicencias(I).ToString
                If CInt(linea.Split("#"c)(1)) > iLicencia Then iLicencia = linea.Split("#"c)(1)
            Next

            Dim infoGeneral As New FileInfo(FileName)


            ' Every number from Comienzo to iLicencia is extracted, including any number that no
            ' entry carries.
            For I As Integer = Comienzo To iLicencia

                EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt"), "ANTES DE PARTIR PGC")
                Dim outputPGC As Object
                outputPGC = Splitter.Extract("*.*.*.*#" & I.ToString)

                ' Replace removes every occurrence of the extension text, not only the trailing
                ' one.
                Dim NombreFichero As String = infoGeneral.Name.Replace(infoGeneral.Extension, "")

                ' Example: source "lote.pgc" with license 2 gives
                ' pgcSplitter\<stamp>_2_lote-2.pgc.
                Dim NewFile As String = PathAplicacion & "pgcSplitter\" & Format(Now, "yyyyMMddhhmmssttt") & "_" & I.ToString & "_" & NombreFichero & "-" & I.ToString & ".pgc"

                _File.Write(NewFile, outputPGC)

                EscribirLogFicheros(NewFile, "GENERADO")
                miCola.Enqueue(NewFile)
                ' iEncolados lets the Catch tell whether any license file has already been queued.
                iEncolados = iEncolados + 1

                productor()
            Next


        Catch ex As Exception
            EscribirLogFicheros(FileName, "Error splitPGC: ")
            EscribirLogFicheros(ex.Message, "Excepcion ")
            ' El original entero solo se envía si no salió ninguna licencia por separado. Se envía
            ' una copia, para que SplitPGC siga moviendo el original a pgcOriginal.
            If iEncolados = 0 Then
                Dim infoGeneral As New FileInfo(FileName)
                ' File.Copy does not overwrite. If pgcSplitter already holds this name, the copy
                ' throws out of the Catch, the Finally still runs, and SplitPGC's Catch logs the
                ' error.
                System.IO.File.Copy(FileName, PathAplicacion & "pgcSplitter\" & infoGeneral.Name)
                miCola.Enqueue(PathAplicacion & "pgcSplitter\" & infoGeneral.Name)
                productor()
            End If
        Finally
            'BORRAMOS LOS PADs DE la carpeta Anoto cuando terminamos el splitter del PGC
            Try
                ' The PADs copied at the start are removed whether the split worked or not, and a
                ' cleanup error is only logged.
                borrarPADsAnoto()
            Catch ex As Exception
                EscribirLogFicheros(FileName, "Error splitPGC: " & ex.Message)
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Copies every *.pad in the application's pad folder into CommonApplicationData\Anoto\PADs,
    ''' overwriting files of the same name, and throws if that folder does not exist. A copy error
    ''' is rethrown at once, so the files after it are not copied.
    ''' </summary>
    Private Sub copiarPADs2Anoto()
        Dim directorioAnoto As String

        If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\") Then
            directorioAnoto = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\"
        Else
            If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\") Then
                directorioAnoto = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\"
            Else
                Throw New System.Exception("No existe la carpeta " & Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\, ni " & Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\")
            End If

        End If

        For Each f As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pad", Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.pad"})
            Dim info As FileInfo = New FileInfo(f)

            Try
                info.CopyTo(directorioAnoto & info.Name, True)
            Catch ex As Exception
                Throw
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Deletes from the Anoto PADs folder only the files named like the *.pad files in the
    ''' application's pad folder, so PADs from any other source stay. Each delete error is swallowed
    ''' so the remaining deletes still run.
    ''' </summary>
    Private Sub borrarPADsAnoto()
        Dim directorioAnoto As String

        If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\") Then
            directorioAnoto = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\"
        Else
            If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\") Then
                directorioAnoto = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\"
            Else

                Throw New System.Exception("No existe la carpeta " & Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\, ni " & Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\")
            End If

        End If

        For Each f As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pad", Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.pad"})
            Dim info As FileInfo = New FileInfo(f)

            Try
                Dim info2 As FileInfo = New FileInfo(directorioAnoto & info.Name)
                info2.Delete()
            Catch ex As Exception

            End Try

        Next
    End Sub

    Private Sub FSW_Created(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles FSW.Created
        ' The path of the created file in e is not used. The event only calls productor().
        productor()
    End Sub

    Private Sub Reintentar()
        Dim oReintentos As Int32 = 0
        EscribirLogFicheros("RenmeVex.log", "-Reintentando ficheros ")


        For Each File As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pgcKO", Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.pgc", "*.twacom", "*.stf2cifrado"})
            Dim oInfoFichero As New FileInfo(File)
            ' Files without both brackets stay in pgcKO, as do files whose count has reached
            ' My.Settings.Reintentos.
            If oInfoFichero.Name.IndexOf("(") > -1 And oInfoFichero.Name.IndexOf(")") > -1 Then

                ' The count is read from the two characters after "(", so "lote(03).pgc" gives 3.
                ' "lote(3).pgc" yields "3)", which CInt rejects, and that exception ends the
                ' method.
                oReintentos = CInt(oInfoFichero.Name.Substring(oInfoFichero.Name.IndexOf("(") + 1, 2))

                If oReintentos < My.Settings.Reintentos Then
                    oInfoFichero.MoveTo(PathAplicacion & "pgcSplitter\" & oInfoFichero.Name)
                    ' The queued path has ".Reintento" appended to the name the file was moved to.
                    miCola.Enqueue(PathAplicacion & "pgcSplitter\" & oInfoFichero.Name & ".Reintento")
                    productor()
                End If
            End If
        Next

    End Sub

    Private Sub ReenviarPgcsFallidos()
        ' The pgcKO names are captured before pgcSplitter is listed, and the moves come after that
        ' listing. A file coming back from pgcKO is therefore queued once, not a second time by
        ' the pgcSplitter pass.
        Dim aux As New ArrayList
        For Each File As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pgcKO", Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.pgc", "*.twacom", "*.stf2cifrado"})
            Dim oInfoFichero As New FileInfo(File)
            aux.Add(oInfoFichero.Name)
        Next

        ' The pgcSplitter pass is skipped while BackgroundWorker2 is busy, but the pgcKO files are
        ' moved and queued either way. MoveTo throws if pgcSplitter already holds a file of the
        ' same name.
        If BackgroundWorker2.IsBusy = False Then
            For Each File As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pgcSplitter\", Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.pgc", "*.twacom", "*.stf2cifrado"})
                Dim oInfoFichero As New FileInfo(File)
                miCola.Enqueue(PathAplicacion & "pgcSplitter\" & oInfoFichero.Name)

                productor()
            Next
        End If


        For i As Integer = 0 To aux.Count - 1
            Dim oFicheroOrigen As New System.IO.FileInfo(PathAplicacion & "pgcKO\" & aux(i))
            oFicheroOrigen.MoveTo(PathAplicacion & "pgcSplitter\" & oFicheroOrigen.Name)
            miCola.Enqueue(PathAplicacion & "pgcSplitter\" & oFicheroOrigen.Name)

            productor()
        Next

    End Sub

    Private Sub ActualizarFormularioEnviando(ByVal nombre As String)
        ' Invoke runs this method again on the UI thread and waits for it, and that call takes the
        ' Else branch.
        If Me.InvokeRequired Then
            Dim d As New actualizarFormularioEnviandoD(AddressOf ActualizarFormularioEnviando)
            Me.Invoke(d, New Object() {nombre})

        Else
            Dim oInfoFichero As FileInfo

            oInfoFichero = New FileInfo(nombre)

            ToolStripStatusLabel1.Text = "Enviando " & oInfoFichero.Name & " ..."
            CambiarIcono("imagenes\orange.ico")

            ' Once started, oTimer makes the icon blink through oTimer_Tick.
            oTimer.Start()
        End If

    End Sub

    Private Sub oTimer_Tick(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles oTimer.Tick
        ' Each tick switches between dark green and orange, and iconoVerde records which one is
        ' showing.
        If iconoVerde = False Then
            CambiarIcono("imagenes\darkgreen.ico")
            Me.Refresh()
            iconoVerde = True
        Else
            CambiarIcono("imagenes\orange.ico")
            Me.Refresh()
            iconoVerde = False
        End If

    End Sub

    ''' <summary>
    ''' Pone otro icono en el área de notificación y libera el que sustituye.
    ''' </summary>
    Private Sub CambiarIcono(ByVal fichero As String)
        ' The old icon is disposed only after the new one is assigned, so the tray never holds a
        ' disposed icon. If loading the new file throws, the old icon stays in place and is not
        ' disposed.
        Dim iconoAnterior As System.Drawing.Icon = oNotifyIcon.Icon
        oNotifyIcon.Icon = New System.Drawing.Icon(PathAplicacion & fichero)
        If iconoAnterior IsNot Nothing Then iconoAnterior.Dispose()
    End Sub

End Class
