Option Compare Text

Imports System.IO
Imports System.Configuration
Imports System.Drawing.Printing

Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Añade una línea con fecha a RenmeVex.log, en la carpeta de la aplicación. La llaman el
    ''' hilo de la ventana y el del envío, por eso escribe bajo Bloqueo.
    ''' </summary>
    Public Shared Sub EscribirLogFicheros(ByVal texto As String, ByVal detalle As String)
        SyncLock Bloqueo
            Try
                Using sw As New StreamWriter(Application.StartupPath & "\RenmeVex.log", True)
                    sw.WriteLine(Format(Now, "yyyy/MM/dd-HH:mm:ss") & " " & texto & " " & detalle)
                End Using
            Catch
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Llena cmbImpresora con las impresoras instaladas y deja elegida la configurada, que se
    ''' añade si el sistema no la lista para que guardarconfig no la borre.
    ''' </summary>
    Private Sub cargarImpresoras()
        cmbImpresora.Items.Clear()
        Try
            For Each impresora As String In PrinterSettings.InstalledPrinters
                cmbImpresora.Items.Add(impresora)
            Next
        Catch ex As Exception
            EscribirLogFicheros("Error listando impresoras", ex.Message)
        End Try
        If Not String.Compare(My.Settings.Impresora, String.Empty) = 0 AndAlso Not cmbImpresora.Items.Contains(My.Settings.Impresora) Then
            cmbImpresora.Items.Add(My.Settings.Impresora)
        End If
        cmbImpresora.SelectedItem = My.Settings.Impresora
    End Sub

    ''' <summary>
    ''' Pasa lo que muestra la pestaña de configuración a My.Settings y a las appSettings del
    ''' fichero de configuración del ejecutable, de donde lo lee Principal_Load.
    ''' </summary>
    Private Sub guardarconfig()
        If cargandoConfiguracion Then Exit Sub
        My.Settings.Impresora = cmbImpresora.Text
        My.Settings.IDPuesto = txtIDPuesto.Text
        If RadioDirecto.Checked Then My.Settings.MetodoImpresion = "0"
        If RadioWinPr2.Checked Then My.Settings.MetodoImpresion = "1"
        If RadioPs2Write.Checked Then My.Settings.MetodoImpresion = "2"
        If RadioAdobe.Checked Then My.Settings.MetodoImpresion = "3"
        My.Settings.verConfiguracion = If(chkConfiguracion.Checked, "1", "0")
        My.Settings.verCertificado = If(chkCertificado.Checked, "1", "0")
        My.Settings.verImprimir = If(chkImprimir.Checked, "1", "0")
        My.Settings.verFirmaWacom = If(chkFirmaWacom.Checked, "1", "0")
        My.Settings.penStrokes = If(chkPenStrokes.Checked, "1", "0")
        My.Settings.ap701c = If(chkap701c.Checked, "1", "0")
        My.Settings.IniciarMinimizado = If(chkIniciarMinimizado.Checked, "1", "0")
        My.Settings.Multiinstancia = If(chkMultiinstancia.Checked, "1", "0")
        My.Settings.RutaEscucha = txtRutaEscucha.Text
        My.Settings.Reintentos = txtReintentos.Text
        My.Settings.bookscopiado = txtBooks.Text
        My.Settings.URL = txtUrlEnvio.Text
        My.Settings.URLImpresion = txtURLImpresion.Text
        My.Settings.URLWacom = txtURLWacom.Text
        My.Settings.limpiar = txtLimpiar.Text
        My.Settings.URLProxy = txtUrlProxy.Text
        My.Settings.UsuarioProxy = txtUsuarioProxy.Text
        My.Settings.PasswordProxy = txtPasswordProxy.Text
        My.Settings.BPP = cmbBPP.Text
        My.Settings.RutaAdobe = txtRutaAdobe.Text
        My.Settings.ignorarPatron = txtIgnorar.Text
        My.Settings.Save()

        Dim Config As Configuration = ConfigurationManager.OpenExeConfiguration(Application.ExecutablePath)
        For Each clave As String In New String() {"TiempoAlmacen", "Impresora", "IDPuesto", "MetodoImpresion", "verConfiguracion", "verCertificado", "RutaEscucha", "Reintentos", "bookscopiado", "URL", "URLImpresion", "URLWacom", "verImprimir", "verFirmaWacom", "configurarPenDirector", "limpiar", "penStrokes", "ap701c", "URLProxy", "UsuarioProxy", "PasswordProxy", "BPP", "IniciarMinimizado", "Multiinstancia", "RutaAdobe", "ignorarPatron"}
            Config.AppSettings.Settings.Remove(clave)
            Config.AppSettings.Settings.Add(clave, CStr(My.Settings(clave)))
        Next
        Config.Save(ConfigurationSaveMode.Modified)
        EscribirLogFicheros("Configuración guardada", Config.FilePath)
    End Sub

    ''' <summary>
    ''' Los .pgc que ya esperan en la carpeta de escucha siguen el mismo camino que uno que
    ''' FSWSplit ve llegar.
    ''' </summary>
    Private Sub LanzarPgcsRecibidos()
        For Each fichero As String In Directory.GetFiles(FSWSplit.Path, "*.pgc")
            FSWSplit_Created(FSWSplit, New FileSystemEventArgs(WatcherChangeTypes.Created, FSWSplit.Path, Path.GetFileName(fichero)))
        Next
    End Sub

    ''' <summary>
    ''' Cuenta los envíos pendientes de pgcKO; si hay alguno lo dice en la barra de estado y
    ''' pone el icono en rojo. Desde el hilo del envío pasa por la ventana.
    ''' </summary>
    Private Function VerSiHayPGCsEnPgcKO() As Integer
        Dim pendientes As Integer = My.Computer.FileSystem.GetFiles(PathAplicacion & "pgcKO", FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.pgc", "*.twacom", "*.stf2cifrado"}).Count
        If pendientes > 0 Then
            If Me.InvokeRequired Then
                Me.Invoke(New VerSiHayPGCsEnPgcKOD(AddressOf VerSiHayPGCsEnPgcKO))
            Else
                ToolStripStatusLabel1.Text = "Hay Ficheros Sin Enviar. Pulse en Reenviar Pendientes"
                CambiarIcono("imagenes\red.ico")
            End If
        End If
        Return pendientes
    End Function

    Private Sub butLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butLimpiar.Click, LimpiarToolStripMenuItem.Click
        BorrarDT()
    End Sub

    Private Sub butReenviar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butReenviar.Click, ReenviarPendientesToolStripMenuItem.Click
        ReenviarPgcsFallidos()
    End Sub

    Private Sub butBorrarEnviosPendientes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butBorrarEnviosPendientes.Click
        For Each fichero As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pgcKO", FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.pgc", "*.twacom", "*.stf2cifrado"})
            File.Delete(fichero)
        Next
        BorrarToolStripStatusLabel1()
    End Sub

    ''' <summary>
    ''' Cada opción de la pestaña de configuración se guarda al pulsarla, con todo lo escrito en
    ''' la pestaña.
    ''' </summary>
    Private Sub Opcion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioAdobe.Click, RadioDirecto.Click, RadioPs2Write.Click, RadioWinPr2.Click, chkCertificado.Click, chkConfiguracion.Click, chkFirmaWacom.Click, chkImprimir.Click, chkIniciarMinimizado.Click, chkMultiinstancia.Click, chkPenStrokes.Click, chkap701c.Click
        guardarconfig()
    End Sub

    ''' <summary>
    ''' La pestaña Certificado lista los certificados de firma; la de Impresión abre la página del
    ''' portal de impresión cuando no hay una impresión esperando.
    ''' </summary>
    Private Sub Pestañas_Selected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles Pestañas.Selected
        If e.TabPage Is TabCertificado Then
            obtenerCertificados()
        ElseIf e.TabPage Is TabImpresion AndAlso My.Settings.URLImpresion.StartsWith("http") AndAlso Not esperandoImprimir Then
            WebBrowser1.Navigate(My.Settings.URLImpresion & "?idpuesto=" & My.Settings.IDPuesto & "&metodoimpresion=" & My.Settings.MetodoImpresion)
        End If
    End Sub

    Private Sub DocumentoCompletoFirmaWacom(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowserFirmaWacom.DocumentCompleted
        SyncLock DocumentoCompletodeFirmaWacom
            TimerWEBFirmaWacom.Stop()
            contadorWEBFirmaWacom = 0
            lblProgresoFirmaWacom.Visible = False
            WebBrowserFirmaWacom.Visible = True
            btnCerrarFirmaWacom.Visible = True
        End SyncLock
    End Sub

End Class
