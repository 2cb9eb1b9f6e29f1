' Holds the designer half of the main Windows Forms window. It declares the controls, a tray icon
' with its context menu, and the state the form shares: lock objects, two queues, counters, flags
' and a DataTable with a BindingSource. The WithEvents control fields stay Nothing until the
' constructor's InitializeComponent call assigns them. Dispose releases the designer container
' before the base form. Option Compare Text makes string =, <> and Like comparisons in this source
' case-insensitive, so "ABC" = "abc" is True.
Option Compare Text

Imports SignLib
Imports System.Security.Cryptography
Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Anoto.Live.InkConverter

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form dispose itself even if disposing the component
        ' container throws.
        Try
            ' The container is only disposed on an explicit Dispose (disposing True), not on
            ' finalization, and only if it was ever created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring these WithEvents means any Handles clauses follow the control automatically
    ''' whenever InitializeComponent or later code assigns the field.
    ''' </summary>
    Friend WithEvents butCambiarImpresion As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtPasswordProxy As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtUsuarioProxy As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtUrlProxy As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents cmbBPP As System.Windows.Forms.ComboBox
    Friend WithEvents chkIniciarMinimizado As System.Windows.Forms.CheckBox
    Friend WithEvents txtURLWacom As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents FSWGetstrokes As System.IO.FileSystemWatcher
    Friend WithEvents TabCertificado As System.Windows.Forms.TabPage
    Friend WithEvents WebBrowserCert As System.Windows.Forms.WebBrowser
    Friend WithEvents txtPasswordCert As System.Windows.Forms.TextBox
    Friend WithEvents txtUsuarioCert As System.Windows.Forms.TextBox
    Friend WithEvents btnAccederCert As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents btnCerrarCert As System.Windows.Forms.Button
    Friend WithEvents lblProgresoCert As System.Windows.Forms.Label
    ''' <summary>
    ''' These are Windows Forms timers, so their Tick events run on the UI thread and can touch
    ''' controls without Invoke.
    ''' </summary>
    Friend WithEvents TimerWEB As System.Windows.Forms.Timer
    Friend WithEvents TimerWEBCert As System.Windows.Forms.Timer
    Friend WithEvents chkCertificado As System.Windows.Forms.CheckBox
    Friend WithEvents chkMultiinstancia As System.Windows.Forms.CheckBox
    Friend WithEvents TabFirmaWacom As System.Windows.Forms.TabPage
    Friend WithEvents WebBrowserFirmaWacom As System.Windows.Forms.WebBrowser
    Friend WithEvents TimerWEBFirmaWacom As System.Windows.Forms.Timer
    Friend WithEvents btnCerrarFirmaWacom As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents btnAccederFirmaWacom As System.Windows.Forms.Button
    Friend WithEvents txtPasswordFirmaWacom As System.Windows.Forms.TextBox
    Friend WithEvents txtUsuarioFirmaWacom As System.Windows.Forms.TextBox
    Friend WithEvents lblProgresoFirmaWacom As System.Windows.Forms.Label
    Friend WithEvents chkFirmaWacom As System.Windows.Forms.CheckBox
    Friend WithEvents RadioAdobe As System.Windows.Forms.RadioButton
    Friend WithEvents txtRutaAdobe As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents butCambiarAdobe As System.Windows.Forms.Button
    Friend WithEvents chkap701c As System.Windows.Forms.CheckBox
    Friend WithEvents chkVisorTrazos As System.Windows.Forms.CheckBox
    Friend WithEvents txtIgnorar As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label

    Private WithEvents oNotifyIcon As New System.Windows.Forms.NotifyIcon
    Dim oContextMenu As New System.Windows.Forms.ContextMenu

    ''' <summary>
    ''' Shared, so every Principal instance locks the same monitor. The ReadOnly instance locks
    ''' below only serialize work within one form.
    ''' </summary>
    Shared ReadOnly Bloqueo As New Object
    ReadOnly BloqueoSplitter As New Object
    ReadOnly BloqueoPDF As New Object
    ReadOnly BloqueoSTF2 As New Object
    ReadOnly DocumentoCompletoCertificado As New Object
    ReadOnly DocumentoCompletodeFirmaWacom As New Object
    Dim iconoVerde As Boolean = False
    Dim cierre As Boolean = False
    Dim dt As New DataTable
    Dim estadoImpresion As Boolean = False
    Dim cargandoConfiguracion As Boolean = True
    Dim contadorWEB As Integer = 0
    Dim contadorWEBCert As Integer = 0
    Dim contadorWEBFirmaWacom As Integer = 0
    Dim PathAplicacion As String = ""
    Dim urlInteraccionFoto As String = String.Empty
    Dim elementoAfectado As String = String.Empty
    Dim urlEnviarWacom As String
    Dim BindingSource1 As New System.Windows.Forms.BindingSource
    Dim miCola As New Queue
    Dim miColaPDF As New Queue
    Dim esperandoImprimir As Boolean = False
    Dim cadenaCert As String = String.Empty
    Dim buclePDF As Boolean = False
    Dim shiftActivo As Boolean
    Dim TIMEOUTWEB As Integer = 360

    ''' <summary>
    ''' HTCAPTION is the Win32 hit-test code for the title bar, and WM_NCLBUTTONDOWN is the
    ''' non-client left-button-down message. Sending the pair makes Windows act as if the caption
    ''' was clicked.
    ''' </summary>
    Private Const HTCAPTION As Integer = 2
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1

    <DllImport("user32.dll", EntryPoint:="SendMessage")> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    ''' <summary>
    ''' ReleaseCapture drops the control's mouse capture. A following WM_NCLBUTTONDOWN/HTCAPTION
    ''' message can then start the system's window-move loop.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="ReleaseCapture")> _
    Private Shared Function ReleaseCapture() As Integer
    End Function

    ''' <summary>
    ''' Field initializers such as the queues, DataTable and NotifyIcon run before this body.
    ''' InitializeComponent must come first here so that the control fields exist before anything
    ''' uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
