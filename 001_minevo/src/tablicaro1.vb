Imports ess_v20_1
Partial Class tablicaro1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Load handler with an empty body, so opening runs no setup here.
    ''' </summary>
    Private Sub tablicaro1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
