''' <summary>
''' A form whose Load handler is empty, so loading it runs no extra setup.
''' </summary>
Public Class verError

    Private Sub verError_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
