' Declares two delegate types on the Principal form: one takes two strings and a Boolean, the
' other a single string.
Imports System.Data.OleDb

Imports Microsoft.Office.Interop.Word

Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    Public Delegate Sub actualizarFormularioEnviadoD(ByVal respuesta As String, ByVal nombre As String, ByVal Reintento As Boolean)
    Public Delegate Sub actualizarFormularioEnviandoD(ByVal nombre As String)


End Class
