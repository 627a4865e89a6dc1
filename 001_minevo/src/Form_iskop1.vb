Public Class Form_iskop1

    ''' <summary>
    ''' Trench options for ESSiskop. Closing the dialog any other way than with Button1 leaves
    ''' preskoci_naredbu at 1, so the command skips the earthworks report.
    ''' </summary>
    Private Sub Form_iskop1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        preskoci_naredbu = 1
        ' kut_beta is 0 only before the options were first set; after that the dialog shows them.
        If kut_beta <> 0 Then
            NumericUpDown1.Value = kut_beta
            NumericUpDown2.Value = OBLOGA_ISKOP
            CheckBox1.Checked = pro_okna
            NumericUpDown3.Value = pro_okna_sirina
            CheckBox2.Checked = razupiranje
            NumericUpDown4.Value = min_razupiranja
            NumericUpDown5.Value = dbl_pros_RAZUPIRANJE
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        kut_beta = NumericUpDown1.Value
        OBLOGA_ISKOP = NumericUpDown2.Value
        pro_okna = CheckBox1.Checked
        pro_okna_sirina = NumericUpDown3.Value
        razupiranje = CheckBox2.Checked
        min_razupiranja = NumericUpDown4.Value
        dbl_pros_RAZUPIRANJE = NumericUpDown5.Value
        preskoci_naredbu = 0
        Me.Close()
    End Sub

End Class
