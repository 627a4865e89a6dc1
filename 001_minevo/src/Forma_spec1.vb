''' <summary>
''' The settings of a longitudinal profile (ESSposprof): spec_uzduzni puts the profile's
''' horizontal scale in skala_form and its depth below the pipe in d_iskopa_form; U redu leaves
''' the typed ones there and closes with OK, a scale that is no number above 0 refused.
''' </summary>
Public Class Forma_spec1

    Private Sub Forma_spec1_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Exit Sub
        TextBox1.Text = skala_form
        TextBox2.Text = d_iskopa_form.ToString
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Not IsNumeric(TextBox1.Text) OrElse tekst_u_broj(TextBox1.Text) <= 0 Then
            MsgBox("Krivo ste upisali mjerilo profila!", , "ESScad - Upozorenje")
            Exit Sub
        End If
        skala_form = TextBox1.Text
        d_iskopa_form = tekst_u_broj(TextBox2.Text)
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
