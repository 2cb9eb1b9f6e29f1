' Holds the application's per-user settings as a single shared, synchronized instance of
' MySettings that is reached through My.Settings. Every setting is typed as String and stored by
' name through the ApplicationSettingsBase indexer, so numeric- or flag-looking values such as
' "0", "1", "24" or "1000" come back as text that callers must parse. In a Windows Forms build,
' the first read of Default hooks application shutdown so that changed values are written back
' when SaveMySettingsOnExit is set. Without that hook, values persist only when Save is called
' explicitly.
Option Compare Text
Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        ''' <summary>
        ''' Built once, when the class is first used, and wrapped by Synchronized so that reads and
        ''' writes from several threads go through a thread-safe instance; Default always hands out
        ''' this same object.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    ''' <summary>
    ''' Becomes True once the shutdown handler has been attached, so later reads of Default skip the
    ''' lock entirely.
    ''' </summary>
    Private Shared addedHandler As Boolean

    ''' <summary>
    ''' Private lock object for the handler check; no outside code can lock it, so only Default
    ''' contends for it.
    ''' </summary>
    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        ' Saving depends on the project-level SaveMySettingsOnExit flag at the moment of shutdown,
        ' so turning that flag off drops any unsaved changes made during the session.
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        ''' <summary>
        ''' Single entry point to the settings; in Windows Forms builds each read also makes sure
        ''' the auto-save handler is registered, so the first access from anywhere arms saving on
        ''' exit.
        ''' </summary>
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               ' First, unlocked check keeps the common path cheap once the handler exists.
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        ' Checked again inside the lock because two threads can both pass the
                        ' outer test; without this second test both would attach the handler and
                        ' Save would run twice at shutdown.
                        If Not addedHandler Then
                            ' Registers AutoSaveSettings on the application's Shutdown event; the
                            ' flag is set right after so this happens at most once per process.
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                ' Returns the shared synchronized instance whether or not the handler branch was
                ' compiled in.
                Return defaultInstance
            End Get
        End Property
        
        ''' <summary>
        ''' User-scoped settings can be changed at run time and saved per user; when no saved value
        ''' exists, the DefaultSettingValue text is returned, here "0".
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property TiempoAlmacen() As String
            Get
                ' The indexer key must match the property name exactly, because
                ' ApplicationSettingsBase registers each setting under its property's name;
                ' renaming the property without changing this string breaks the lookup. CType is
                ' required under Option Strict because the indexer yields Object.
                Return CType(Me("TiempoAlmacen"),String)
            End Get
            Set
                ' Assigning only updates the in-memory value; nothing reaches storage until Save
                ' runs, either explicitly or through the shutdown handler.
                Me("TiempoAlmacen") = value
            End Set
        End Property
        
        ''' <summary>
        ''' Default is empty text, so code reading this before anything is saved gets an empty
        ''' string and has to treat that as "not set".
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Impresora() As String
            Get
                Return CType(Me("Impresora"),String)
            End Get
            Set
                Me("Impresora") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property IDPuesto() As String
            Get
                Return CType(Me("IDPuesto"),String)
            End Get
            Set
                Me("IDPuesto") = value
            End Set
        End Property
        
        ''' <summary>
        ''' Default "1" is still text; comparisons such as = "1" work, but arithmetic needs an
        ''' explicit conversion.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property MetodoImpresion() As String
            Get
                Return CType(Me("MetodoImpresion"),String)
            End Get
            Set
                Me("MetodoImpresion") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property verConfiguracion() As String
            Get
                Return CType(Me("verConfiguracion"),String)
            End Get
            Set
                Me("verConfiguracion") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RutaEscucha() As String
            Get
                Return CType(Me("RutaEscucha"),String)
            End Get
            Set
                Me("RutaEscucha") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property Reintentos() As String
            Get
                Return CType(Me("Reintentos"),String)
            End Get
            Set
                Me("Reintentos") = value
            End Set
        End Property
        
        ''' <summary>
        ''' The default is a single string holding several items separated by "; "; any splitting
        ''' into parts happens in the calling code, not here.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("92.2266.1; 21.572.5")>  _
        Public Property bookscopiado() As String
            Get
                Return CType(Me("bookscopiado"),String)
            End Get
            Set
                Me("bookscopiado") = value
            End Set
        End Property
        
        ''' <summary>
        ''' Default holds a full address as text; the value is returned unchanged, with no checking
        ''' of its format.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://router.example/ash.aspx")>  _
        Public Property URL() As String
            Get
                Return CType(Me("URL"),String)
            End Get
            Set
                Me("URL") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property URLImpresion() As String
            Get
                Return CType(Me("URLImpresion"),String)
            End Get
            Set
                Me("URLImpresion") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property verImprimir() As String
            Get
                Return CType(Me("verImprimir"),String)
            End Get
            Set
                Me("verImprimir") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property configurarPenDirector() As String
            Get
                Return CType(Me("configurarPenDirector"),String)
            End Get
            Set
                Me("configurarPenDirector") = value
            End Set
        End Property
        
        ''' <summary>
        ''' Stored as the text "1000", not as a number, so callers that use it as a count or
        ''' interval must parse it and handle text that does not parse.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1000")>  _
        Public Property limpiar() As String
            Get
                Return CType(Me("limpiar"),String)
            End Get
            Set
                Me("limpiar") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property penStrokes() As String
            Get
                Return CType(Me("penStrokes"),String)
            End Get
            Set
                Me("penStrokes") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property URLProxy() As String
            Get
                Return CType(Me("URLProxy"),String)
            End Get
            Set
                Me("URLProxy") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UsuarioProxy() As String
            Get
                Return CType(Me("UsuarioProxy"),String)
            End Get
            Set
                Me("UsuarioProxy") = value
            End Set
        End Property
        
        ''' <summary>
        ''' Stored like every other setting, as plain text in the user's settings store, and written
        ''' back with the rest on Save.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property PasswordProxy() As String
            Get
                Return CType(Me("PasswordProxy"),String)
            End Get
            Set
                Me("PasswordProxy") = value
            End Set
        End Property
        
        ''' <summary>
        ''' Default "24" is text; a caller that needs a number must convert it, and an edited value
        ''' that is not numeric would fail at that conversion rather than here.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("24")>  _
        Public Property BPP() As String
            Get
                Return CType(Me("BPP"),String)
            End Get
            Set
                Me("BPP") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property IniciarMinimizado() As String
            Get
                Return CType(Me("IniciarMinimizado"),String)
            End Get
            Set
                Me("IniciarMinimizado") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property URLWacom() As String
            Get
                Return CType(Me("URLWacom"),String)
            End Get
            Set
                Me("URLWacom") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property verCertificado() As String
            Get
                Return CType(Me("verCertificado"),String)
            End Get
            Set
                Me("verCertificado") = value
            End Set
        End Property
        
        ''' <summary>
        ''' Default "0"; being user-scoped, each user's saved choice is kept separately from other
        ''' users on the same machine.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property Multiinstancia() As String
            Get
                Return CType(Me("Multiinstancia"),String)
            End Get
            Set
                Me("Multiinstancia") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property verFirmaWacom() As String
            Get
                Return CType(Me("verFirmaWacom"),String)
            End Get
            Set
                Me("verFirmaWacom") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RutaAdobe() As String
            Get
                Return CType(Me("RutaAdobe"),String)
            End Get
            Set
                Me("RutaAdobe") = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same pattern as the other flags: text default "1", read and written by its property
        ''' name.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property ap701c() As String
            Get
                Return CType(Me("ap701c"),String)
            End Get
            Set
                Me("ap701c") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VisorTrazos() As String
            Get
                Return CType(Me("VisorTrazos"),String)
            End Get
            Set
                Me("VisorTrazos") = value
            End Set
        End Property
        
        ''' <summary>
        ''' Last setting in the class; an empty default means code that reads it must handle the
        ''' case where no value has been configured.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property ignorarPatron() As String
            Get
                Return CType(Me("ignorarPatron"),String)
            End Get
            Set
                Me("ignorarPatron") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    ''' <summary>
    ''' HideModuleName lets code write My.Settings directly instead of naming MySettingsProperty.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        ''' <summary>
        ''' Module-level property that makes My.Settings refer to the shared instance.
        ''' </summary>
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.RenmeVex.My.MySettings
            Get
                ' Goes through Default rather than the private field, so the first use of
                ' My.Settings also triggers the shutdown-handler registration in Windows Forms
                ' builds.
                Return Global.RenmeVex.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
