Imports System.IO
Imports System.Security.Cryptography
Imports System.Web


Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once the form is disposed, so the external Getstrokes process is stopped along with the
    ''' main window instead of being left running.
    ''' </summary>
    Private Sub Principal_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        ' GetProcessesByName matches the name without the ".exe" extension and returns every local
        ' process with that name, including ones this form did not start.
        Dim pProcesses As Process() = Diagnostics.Process.GetProcessesByName("Getstrokes")

        ' An empty array means there is nothing to stop. Only the first match is killed, so any
        ' other instances with the same name keep running.
        If pProcesses.Length > 0 Then
            ' Kill asks for termination and returns without waiting for the process to exit.
            pProcesses(0).Kill()
        End If

    End Sub

End Class
