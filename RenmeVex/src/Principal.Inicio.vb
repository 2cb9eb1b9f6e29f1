' Sets up the main form at startup and handles its tray behaviour. The Load handler trims
' oversized logs, copies appSettings from the executable's own config file into My.Settings and
' shows them in the configuration controls. It then prepares the working folders, file watchers,
' tray icon, send history grid and the external getstrokes.exe process, and finally runs the
' startup cleanup and processing routines. RutaEscucha must be normalised before the watchers and
' getstrokes.exe use it, and GetStrokes.log in the application folder is trimmed here and read
' later by the FSWGetstrokes handler to show status text. Option Compare Text makes the string =
' and <> comparisons in this class case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Net.Sockets
Imports System.Diagnostics
Imports System.Xml
Imports System.Drawing
Imports Anoto
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Pkcs
Imports System.ComponentModel
Imports System.Configuration


Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    Private Sub Principal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' PathAplicacion is set first because the log trimming below builds its paths from it, and
        ' it ends in a backslash so file names can be appended directly.
        PathAplicacion = Application.StartupPath & "\"
        Try
            ' 5242880 bytes is 5 × 1024 × 1024, so a log is deleted once it exceeds 5 MB; a
            ' missing file makes Length throw, and the empty Catch just moves on.
            Dim fiLogFile As New FileInfo(PathAplicacion & "RenmeVex.log")
            'Si pesa mas de 5 megas, se borra el fichero
            If fiLogFile.Length > 5242880 Then
                File.Delete(PathAplicacion & "RenmeVex.log")
            End If
        Catch
        End Try
        'Borrar logs actuales si pesan mas de 5M
        Try
            ' Same size rule for the log written by getstrokes.exe, which FSWGetStrokes_Changed
            ' reads later.
            Dim fiLogFile2 As New FileInfo(PathAplicacion & "GetStrokes.log")
            'Si pesa mas de 5 megas, se borra el fichero
            If fiLogFile2.Length > 5242880 Then
                File.Delete(PathAplicacion & "GetStrokes.log")
            End If
        Catch
        End Try

        EscribirLogFicheros("Programa arrancado", "Informacion")
        btnSeleccionarPDF.AllowDrop = True
        ' The process list is taken before the settings load and includes this process, so a
        ' length above 1 means another copy is already running; the check waits until
        ' Multiinstancia is known.
        Dim pProcesos() As Process = Process.GetProcessesByName(Application.ProductName)
        EscribirLogFicheros("Recuperando procesos", "Informacion")
        ' cargandoConfiguracion stays True while the controls are filled from the settings and is
        ' cleared just before the folders and watchers are prepared.
        cargandoConfiguracion = True
        PathAplicacion = Application.StartupPath & "\"
        EscribirLogFicheros("Path aplicación", PathAplicacion)
        ' Values come from the appSettings section of the executable's own .config file, not from
        ' the user settings store, and are copied onto the matching My.Settings properties.
        Dim Config As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Windows.Forms.Application.ExecutablePath)
        EscribirLogFicheros("Config", Config.FilePath)


        Try
            ' All keys share one Try, so a missing key makes Item return Nothing and .Value throw.
            ' That key and every key after it then keep their previous My.Settings values, and
            ' only a generic line is logged.
            My.Settings.TiempoAlmacen = Config.AppSettings.Settings.Item("TiempoAlmacen").Value
            My.Settings.Impresora = Config.AppSettings.Settings.Item("Impresora").Value

            My.Settings.IDPuesto = Config.AppSettings.Settings.Item("IDPuesto").Value
            My.Settings.MetodoImpresion = Config.AppSettings.Settings.Item("MetodoImpresion").Value
            My.Settings.verConfiguracion = Config.AppSettings.Settings.Item("verConfiguracion").Value
            My.Settings.verCertificado = Config.AppSettings.Settings.Item("verCertificado").Value
            My.Settings.RutaEscucha = Config.AppSettings.Settings.Item("RutaEscucha").Value
            My.Settings.Reintentos = Config.AppSettings.Settings.Item("Reintentos").Value
            My.Settings.bookscopiado = Config.AppSettings.Settings.Item("bookscopiado").Value
            My.Settings.URL = Config.AppSettings.Settings.Item("URL").Value
            My.Settings.URLImpresion = Config.AppSettings.Settings.Item("URLImpresion").Value
            My.Settings.URLWacom = Config.AppSettings.Settings.Item("URLWacom").Value
            My.Settings.verImprimir = Config.AppSettings.Settings.Item("verImprimir").Value
            My.Settings.verFirmaWacom = Config.AppSettings.Settings.Item("verFirmaWacom").Value
            My.Settings.configurarPenDirector = Config.AppSettings.Settings.Item("configurarPenDirector").Value 'configurer ou pas le pen director

            My.Settings.limpiar = Config.AppSettings.Settings.Item("limpiar").Value 'Lanzar hilo que limpiará carpeta tmp
            My.Settings.penStrokes = Config.AppSettings.Settings.Item("penStrokes").Value 'Lanzar hilo que escuchará toa la carpeta tmp
            My.Settings.ap701c = Config.AppSettings.Settings.Item("ap701c").Value 'Usar o no la carpeta ap701c para getstrokes
            My.Settings.URLProxy = Config.AppSettings.Settings.Item("URLProxy").Value
            My.Settings.UsuarioProxy = Config.AppSettings.Settings.Item("UsuarioProxy").Value
            My.Settings.PasswordProxy = Config.AppSettings.Settings.Item("PasswordProxy").Value
            My.Settings.BPP = Config.AppSettings.Settings.Item("BPP").Value 'Profundidad de color
            My.Settings.IniciarMinimizado = Config.AppSettings.Settings.Item("IniciarMinimizado").Value 'Hidden o no
            My.Settings.Multiinstancia = Config.AppSettings.Settings.Item("Multiinstancia").Value
            My.Settings.RutaAdobe = Config.AppSettings.Settings.Item("RutaAdobe").Value
            My.Settings.ignorarPatron = Config.AppSettings.Settings.Item("ignorarPatron").Value
        Catch ex As Exception
            EscribirLogFicheros("Error al cargar configuración", "")
        End Try
        ' With Multiinstancia 0, a second copy shows a message and stops with End; with 1, the
        ' window title includes the application path.
        If pProcesos.Length > 1 And My.Settings.Multiinstancia = 0 Then
            MessageBox.Show("RenmeVex ya se está ejecutando. Haga doble clic en el icono de notificación")

            End
        End If
        If My.Settings.Multiinstancia = 1 Then
            Me.Text = "RenmeVex " & PathAplicacion
        End If
        ' RutaEscucha is made to end in a backslash, so D:\datos becomes D:\datos\, and an empty
        ' value defaults to the tmp folder under the application path.
        If String.Compare(My.Settings.RutaEscucha, String.Empty) = 0 Then
            My.Settings.RutaEscucha = PathAplicacion & "tmp\"
        Else
            If My.Settings.RutaEscucha(My.Settings.RutaEscucha.Length - 1) <> "\" Then
                My.Settings.RutaEscucha = My.Settings.RutaEscucha & "\"
            End If
        End If
        EscribirLogFicheros("Cargar configuración", "")
        txtRutaEscucha.Text = My.Settings.RutaEscucha
        txtUrlEnvio.Text = My.Settings.URL
        txtURLWacom.Text = My.Settings.URLWacom
        If Not String.Compare(My.Settings.URLWacom, String.Empty) = 0 Then
            urlEnviarWacom = My.Settings.URLWacom.Substring(0, My.Settings.URLWacom.LastIndexOf("/")) & "/enviarwacom.aspx"
        End If
        txtURLImpresion.Text = My.Settings.URLImpresion
        txtIDPuesto.Text = My.Settings.IDPuesto
        txtReintentos.Text = My.Settings.Reintentos
        txtBooks.Text = My.Settings.bookscopiado
        txtIgnorar.Text = My.Settings.ignorarPatron
        txtLimpiar.Text = My.Settings.limpiar
        txtRutaAdobe.Text = My.Settings.RutaAdobe
        cmbBPP.DropDownStyle = ComboBoxStyle.DropDownList
        cargarImpresoras()
        ' An empty IDPuesto falls back to the machine name, and the text box is refreshed to show
        ' it.
        If String.Compare(My.Settings.IDPuesto, String.Empty) = 0 Then
            My.Settings.IDPuesto = System.Environment.MachineName
            txtIDPuesto.Text = My.Settings.IDPuesto
        End If
        ' A minimised start removes the form from the taskbar and hides it, so it can then be
        ' reached only through the tray icon created further down.
        If My.Settings.IniciarMinimizado = 1 Then
            Me.chkIniciarMinimizado.Checked = True
            Me.ShowInTaskbar = False
            Me.WindowState = FormWindowState.Minimized
            Me.Hide()
        Else
            Me.chkIniciarMinimizado.Checked = False

        End If
        If Not String.Compare(My.Settings.VisorTrazos, String.Empty) = 0 Then
            Me.chkVisorTrazos.Checked = True
        Else
            Me.chkVisorTrazos.Checked = False

        End If
        ' MetodoImpresion values 0 to 3 each check one radio button; any other value leaves the
        ' four buttons as the designer set them.
        If My.Settings.MetodoImpresion = 0 Then
            RadioDirecto.Checked = True
        End If
        If My.Settings.MetodoImpresion = 1 Then
            RadioWinPr2.Checked = True
        End If
        If My.Settings.MetodoImpresion = 2 Then
            RadioPs2Write.Checked = True
        End If
        If My.Settings.MetodoImpresion = 3 Then
            RadioAdobe.Checked = True
        End If
        ' Each ver* flag equal to 0 removes its tab page and unchecks its check box, while
        ' TabHDFirma is removed in every case.
        If My.Settings.verCertificado = 0 Then
            Pestañas.TabPages.Remove(TabCertificado)
            chkCertificado.Checked = False
        Else
            chkCertificado.Checked = True

        End If
        Pestañas.TabPages.Remove(TabHDFirma)
        If My.Settings.verConfiguracion = 0 Then
            Pestañas.TabPages.Remove(Me.TabConfiguracion)
            chkConfiguracion.Checked = False
        Else
            chkConfiguracion.Checked = True

        End If
        If My.Settings.verImprimir = 0 Then
            Pestañas.TabPages.Remove(Me.TabImpresion)
            chkImprimir.Checked = False
        Else
            chkImprimir.Checked = True

        End If
        If My.Settings.verFirmaWacom = 0 Then
            Pestañas.TabPages.Remove(Me.TabFirmaWacom)
            Me.chkFirmaWacom.Checked = False
        Else
            Me.chkFirmaWacom.Checked = True

        End If
        If My.Settings.penStrokes = 1 Then
            Me.chkPenStrokes.Checked = True
        Else
            Me.chkPenStrokes.Checked = False
        End If
        If My.Settings.ap701c = 1 Then
            Me.chkap701c.Checked = True
        Else
            Me.chkap701c.Checked = False
        End If

        If My.Settings.Multiinstancia = 1 Then
            Me.chkMultiinstancia.Checked = True
        Else
            Me.chkMultiinstancia.Checked = False
        End If
        txtUrlProxy.Text = My.Settings.URLProxy
        txtUsuarioProxy.Text = My.Settings.UsuarioProxy
        txtPasswordProxy.Text = My.Settings.PasswordProxy
        ' The colour-depth choices are added after the list style is set, and BPP is then matched
        ' against these strings, so a stored 24 selects the first entry.
        cmbBPP.Items.Add("24")
        cmbBPP.Items.Add("8")
        cmbBPP.Items.Add("4")
        cmbBPP.Items.Add("1")

        cmbBPP.SelectedItem = My.Settings.BPP
        EscribirLogFicheros("Cargada configuración", "")

        ' FILE WATCHER

        cargandoConfiguracion = False
        ' The result folders pgcOK, pgcKO and pgcOriginal are created under the application path
        ' when missing.
        If Not Directory.Exists(PathAplicacion & "pgcOK\") Then
            Directory.CreateDirectory(PathAplicacion & "pgcOK\")
        End If
        If Not Directory.Exists(PathAplicacion & "pgcKO\") Then
            Directory.CreateDirectory(PathAplicacion & "pgcKO\")
        End If
        If Not Directory.Exists(PathAplicacion & "pgcOriginal\") Then
            Directory.CreateDirectory(PathAplicacion & "pgcOriginal\")
        End If

        Try
            ' Assigning a Path to a folder that does not exist throws. The catch creates the
            ' listening and pgcSplitter folders and assigns the paths again, and if that also
            ' fails the application ends.
            FSWSplit.Path = My.Settings.RutaEscucha.Replace("\", Path.DirectorySeparatorChar)
            ' FSW watches pgcSplitter, and FSWGetstrokes watches the application folder itself,
            ' which holds the GetStrokes.log read by FSWGetStrokes_Changed.
            FSW.Path = (PathAplicacion & "pgcSplitter\").Replace("\", Path.DirectorySeparatorChar)
            ' ruta donde se mueve el original para converir
            ' la ruta donde preguntar el nombre no se carga, por lo que hay que tenerla en cuenta.
            FSWGetstrokes.Path = PathAplicacion.Replace("\", Path.DirectorySeparatorChar)
        Catch
            Try

                System.IO.Directory.CreateDirectory(My.Settings.RutaEscucha)
                System.IO.Directory.CreateDirectory(PathAplicacion + "pgcSplitter\")
                FSWSplit.Path = My.Settings.RutaEscucha.Replace("\", Path.DirectorySeparatorChar)
                FSW.Path = (PathAplicacion & "pgcSplitter\").Replace("\", Path.DirectorySeparatorChar)
                FSWGetstrokes.Path = PathAplicacion.Replace("\", Path.DirectorySeparatorChar)
            Catch ex As Exception
                MsgBox("No existe la carpeta tmp o pgcSplitter")
                End
            End Try

        End Try
        EscribirLogFicheros("Analizados directorios", "")
        ' The tray menu has Restaurar as the default item, which appears bold, then a separator
        ' and Cerrar. Restaurar reuses the double-click handler and Cerrar goes through
        ' Shutdown_Click.
        oContextMenu.MenuItems.Add("&Restaurar", New System.EventHandler(AddressOf Restaurar_Click))
        oContextMenu.MenuItems(0).DefaultItem = True
        oContextMenu.MenuItems.Add("-")
        oContextMenu.MenuItems.Add("&Cerrar", New System.EventHandler(AddressOf Shutdown_Click))
        oContextMenu.MenuItems(0).DefaultItem = True
        With oNotifyIcon
            .Icon = New Icon(PathAplicacion & "imagenes\negro.ico")
            .ContextMenu = oContextMenu
            .Text = Application.ProductName
            .Visible = True
        End With
        EscribirLogFicheros("Añadidos menus contextuales, leyendo envios.xml", "")
        ' The send history is read from Envios.xml into dt. If that fails, Envios.bak is copied
        ' over it and the read is retried once, and a second failure is reported as missing write
        ' permission on the application folder.
        Try
            dt.ReadXml(PathAplicacion & "Envios.xml")
        Catch
            File.Copy(PathAplicacion & "Envios.bak", PathAplicacion & "Envios.xml", True)

            Try
                dt.ReadXml(PathAplicacion & "Envios.xml")
            Catch ex As Exception
                EscribirLogFicheros("La carpeta " & PathAplicacion + " no tiene permisos de escritura, por favor asigneselos para un correcto funcionamiento", "")
                MsgBox("La carpeta " & PathAplicacion + " no tiene permisos de escritura, por favor asigneselos para un correcto funcionamiento")
            End Try
        End Try


        Try
            ' dt reaches the grid through BindingSource1. Rows are sorted on the ID column in
            ' descending order, whatever the variable names say, and the bookkeeping columns are
            ' hidden.
            BindingSource1.DataSource = dt
            dgv.DataSource = BindingSource1.DataSource
            Dim lsdAscendente As System.ComponentModel.ListSortDirection = System.ComponentModel.ListSortDirection.Descending
            Dim dgcColumnaFecha As DataGridViewColumn = dgv.Columns.Item("ID")
            dgv.Sort(dgcColumnaFecha, lsdAscendente)
            dgcColumnaFecha.HeaderCell.SortGlyphDirection = Windows.Forms.SortOrder.Descending
            dgv.Columns.Item("FechaEnvio").HeaderText = "Fecha Envío"
            dgv.Columns.Item("ID").Visible = False
            dgv.Columns.Item("RespuestaCompleta").Visible = False
            dgv.Columns.Item("EnvioOK").Visible = False
            dgv.Columns.Item("Reintentos").Visible = False
            dgv.Columns.Item("Fichero").Visible = False
            dgv.AutoSize = True

        Catch ex As Exception
            EscribirLogFicheros("Error cargando envios", "")
        End Try
        'Configuracion pen director a la carrera

        If (Not String.Compare(My.Settings.configurarPenDirector, String.Empty) = 0) Then
            ' Pen director configuration runs only when the setting is 1, and the setting is then
            ' set to 0 and saved. The step therefore happens once, whether or not
            ' configurarPenDirector succeeded.
            If My.Settings.configurarPenDirector = 1 Then
                EscribirLogFicheros("Inicio de configuración Pendirector", "")
                Try
                    configurarPenDirector()
                Catch ex As Exception
                    MessageBox.Show("No se pudo escribir la configuraión del pen director")
                    EscribirLogFicheros("Error de configuración Pendirector", "")
                End Try
                My.Settings.configurarPenDirector = CStr(0)
                My.Settings.Save()
            End If

        End If


        ' With penStrokes 1, getstrokes.exe is started only if no process of that name is running.
        ' The ap701c copy replaces the plain file name only when that option is 1 and the
        ' executable exists there.
        If My.Settings.penStrokes = 1 Then
            pProcesos = Process.GetProcessesByName("GetStrokes")
            If pProcesos.Length = 0 Then
                Dim Proc As New Process()
                Proc.StartInfo.UseShellExecute = False
                Proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                Proc.StartInfo.FileName = "getstrokes.exe"
                'Si estan activas las carpetas ocultas
                'Si existe la carpeta
                If My.Settings.ap701c = 1 And System.IO.File.Exists(PathAplicacion & "ap701c\getstrokes.exe") Then
                    ' proceso is the startup folder with a trailing backslash, and both the
                    ' executable and the working directory point into its ap701c subfolder.
                    Dim proceso = System.Windows.Forms.Application.StartupPath & "\"
                    Proc.StartInfo.FileName = (proceso & "ap701c\getstrokes.exe").Replace("\", Path.DirectorySeparatorChar)
                    Proc.StartInfo.WorkingDirectory = (proceso & "ap701c\").Replace("\", Path.DirectorySeparatorChar)
                End If


                Dim Comillas As Char = Chr(34)
                ' The argument is the listening path in double quotes; "\" before the closing quote
                ' keeps the path's final backslash.
                Proc.StartInfo.Arguments = Comillas & txtRutaEscucha.Text & "\" & Comillas
                ' A non-empty VisorTrazos adds "noborrar" after the path argument.
                If Not String.Compare(My.Settings.VisorTrazos, String.Empty) = 0 Then
                    Proc.StartInfo.Arguments = Proc.StartInfo.Arguments & " noborrar"
                End If
                Proc.StartInfo.RedirectStandardError = False
                Proc.StartInfo.RedirectStandardOutput = False
                Proc.StartInfo.UseShellExecute = False
                Proc.StartInfo.CreateNoWindow = True
                Proc.StartInfo.Verb = "runas"
                Proc.Start()

            End If
            ' en cuanto lanzo getstrokes.exe (version correcta) mato el de penDirector 
            pProcesos = Process.GetProcessesByName("Pendirector")
            ' Only the first process named Pendirector is killed, if any is found.
            If pProcesos.Length > 0 Then
                pProcesos(0).Kill()
            End If
        End If


        Dim anotoPADDir As String = ""

        ' The PADs folder under common application data is created if missing, and a failure to
        ' create it shows a message and ends the application.
        If Directory.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\") Then
            anotoPADDir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\"
        Else
            Try
                System.IO.Directory.CreateDirectory(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\Anoto\PADs\")
            Catch ex As Exception

                MessageBox.Show("No se puede crear la carpeta " + System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + "\Anoto\PADs\, ni " _
                + System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + "\Anoto\PADs\" + vbNewLine _
                + "Por favor, póngase en contacto con PelvaLia")
                EscribirLogFicheros("No se puede crear la carpeta " + System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + "\Anoto\PADs\, ni " _
                + System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + "\Anoto\PADs\" + vbNewLine _
                + "Por favor, póngase en contacto con PelvaLia", "")
                End
            End Try
        End If

        ToolStripProgressBar1.Maximum = 100

        ' TiempoAlmacen is converted with CInt and passed to BorrarPDFsViejos before the remaining
        ' startup steps, which end with LanzarPgcsRecibidos.
        EscribirLogFicheros("Tiempo Almacen " + My.Settings.TiempoAlmacen, "")
        BorrarPDFsViejos(CInt(My.Settings.TiempoAlmacen))

        guardarconfig()
        EscribirLogFicheros("Borrar PAD Anoto", "")
        Try
            borrarPADsAnoto()

        Catch ex As Exception
            EscribirLogFicheros(ex.Message, "ERROR borrar PAD ANoto")

        End Try
        BorrarDT()
        BorrarToolStripStatusLabel1()
        ' The window state goes back to Normal at the very end of Load, after the minimised-start
        ' handling above.
        Me.WindowState = FormWindowState.Normal
        EscribirLogFicheros("Lanzar PGCs Recibidos", "")
        LanzarPgcsRecibidos()
        EscribirLogFicheros("Fin Inicio", "")
    End Sub

    ''' <summary>
    ''' Makes sure the per-user penDirector folder exists and copies the template
    ''' penDirectorConf.xml from the application folder when no configuration is there yet. It then
    ''' rewrites two lines of that file by position.
    ''' </summary>
    Private Sub configurarPenDirector()
        Dim PenDirectorConfigFilePath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\Anoto\penDirector\penDirectorConf.xml"
        'verificamos que existe la carpeta para el fichero de configuracion: LO HA PUESTO DESARROLLO EN C:\USUARIOS. MEJOR HACERLO AHI QUE POR WOW64NODE 
        If (Not System.IO.Directory.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\Anoto\penDirector\")) Then
            Try
                System.IO.Directory.CreateDirectory(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\Anoto\penDirector\")
            Catch ex As Exception
                MessageBox.Show("No se puede crear la carpeta  " + System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData))
                End
            End Try
        End If
        If (Not System.IO.File.Exists(PenDirectorConfigFilePath)) Then
            ' The copy does not overwrite and runs only when the target is missing; if the
            ' template is absent it throws, and the caller in Load catches and reports it.
            System.IO.File.Copy(PathAplicacion + "penDirectorConf.xml", PenDirectorConfigFilePath)
        End If

        If System.IO.File.Exists(PenDirectorConfigFilePath) Then 'verificamos que ha sido copiado (y existir la plantilla)
            Dim lines() As String = System.IO.File.ReadAllLines(PenDirectorConfigFilePath)
            ' Lines are replaced by index, so the file needs at least twelve lines, with the
            ' storage path on the fifth (index 4) and the address on the twelfth (index 11). The
            ' storage path becomes RutaEscucha and the address the wildcard *.*.*.*.
            lines(4) = "<StoragePath readonly=" + Chr(34) + "0" + Chr(34) + ">" + My.Settings.RutaEscucha + "</StoragePath>"
            lines(11) = "<Address readonly=" + Chr(34) + "0" + Chr(34) + ">*.*.*.*</Address>"
            System.IO.File.WriteAllLines(PenDirectorConfigFilePath, lines)
        End If

    End Sub

    ''' <summary>
    ''' Serves both the tray icon double click and the Restaurar menu item. It puts the form back in
    ''' the taskbar, shows it, restores a normal window and brings it to the front.
    ''' </summary>
    Private Sub Restaurar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles oNotifyIcon.DoubleClick

        Me.ShowInTaskbar = True
        Me.Show()
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Activate()

    End Sub
    ''' <summary>
    ''' cierre is set to True before Close, so it is already true when the closing events run.
    ''' </summary>
    Private Sub Shutdown_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        cierre = True
        Me.Close()

    End Sub
    Private Sub dgv_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgv.CellFormatting

        Try
            ' A row index equal to dt.Rows.Count lies past the data rows and is left uncoloured. A
            ' row whose EnvioOk is True is shown green, any other value coral, and conversion
            ' errors are swallowed.
            If Not e.RowIndex = dt.Rows.Count Then
                If dgv.Rows(e.RowIndex).Cells("EnvioOk").Value = True Then
                    e.CellStyle.BackColor = Color.DarkSeaGreen
                Else
                    e.CellStyle.BackColor = Color.LightCoral
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub RenmeVex_Resize(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Minimising hides the form completely, leaving only the tray icon.
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Visible = False
        End If

    End Sub

    Private Sub RenmeVex_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        WindowState = FormWindowState.Minimized
        ' Remove the notify icon when the form closes
        oNotifyIcon.Visible = False

        ' Both references are cleared after the icon is hidden, so neither oNotifyIcon nor
        ' oContextMenu can be used once this has run.
        oNotifyIcon = Nothing
        oContextMenu = Nothing

    End Sub


    ''' <summary>
    ''' Runs on changes in the application folder, rereads GetStrokes.log and shows the text after
    ''' the last line containing INFO:. It skips the five characters of the tag plus one more, so "x
    ''' INFO: pen ready" shows "pen ready".
    ''' </summary>
    Private Sub FSWGetStrokes_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles FSWGetstrokes.Changed

        Dim linea As String
        Dim contenido As String = String.Empty
        Try
            Dim lineas As String() = IO.File.ReadAllLines(PathAplicacion & "\GetStrokes.log")

            For Each linea In lineas

                If linea.Contains("INFO:") Then
                    contenido = linea.Substring(linea.IndexOf("INFO:") + 6)
                End If
            Next
            ' With no INFO: line the label is cleared, while read errors skip this assignment and
            ' leave the previous text in place.
            ToolStripStatusLabel1.Text = contenido

        Catch ex As Exception

        End Try


    End Sub

End Class
