''' <summary>
''' ESSpostavke: the drawing's settings. The command puts the profile scale, the pipe bedding and
''' the text and pipe values Pocetne_postavke loaded into the controls; the form adds the drawing
''' unit, the pointer size, the 3D terrain and the manhole name position each time it is shown.
''' Spremi stores them all in the drawing (spremi_postavke). Turning the 3D terrain on reads the
''' terrain into memory (Form_Progress), as the commands that use it need.
''' </summary>
Public Class Form4

    Private Sub Form4_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Exit Sub
        If ESS_SIT = "m" Then
            RadioButton1.Checked = True
        Else
            RadioButton2.Checked = True
        End If
        NumericUpDown6.Value = ESS_POINTER
        CheckBox1.Checked = (ESS_3D_TEREN = 1)
        CheckBox2.Checked = (ESS_I_OKNA <> 0)
        NumericUpDown7.Enabled = RadioButton14.Checked
    End Sub

    Private Sub RadioButton14_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton14.CheckedChanged
        NumericUpDown7.Enabled = RadioButton14.Checked
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If RadioButton3.Checked Then ESS_SKALA = 1
        If RadioButton4.Checked Then ESS_SKALA = 2
        If RadioButton5.Checked Then ESS_SKALA = 5
        If RadioButton6.Checked Then ESS_SKALA = 10
        If RadioButton7.Checked Then ESS_SKALA = 20
        If RadioButton8.Checked Then ESS_SKALA = 50
        If RadioButton9.Checked Then ESS_SKALA = 100

        If RadioButton11.Checked Then ESS_D_ISKOPA = 0.1
        If RadioButton12.Checked Then ESS_D_ISKOPA = 0.15
        If RadioButton13.Checked Then ESS_D_ISKOPA = 0.2
        If RadioButton14.Checked Then ESS_D_ISKOPA = NumericUpDown7.Value

        ESS_V_TEKSTA = NumericUpDown1.Value
        ESS_V_RO1_TEKSTA = NumericUpDown4.Value
        ESS_V_RO2_TEKSTA = NumericUpDown5.Value
        ESS_N_DULJINA = NumericUpDown2.Value
        ESS_P_PAD = NumericUpDown3.Value
        If RadioButton1.Checked Then
            ESS_SIT = "m"
        Else
            ESS_SIT = "cm"
        End If
        ESS_POINTER = NumericUpDown6.Value
        Dim ukljuci_teren As Boolean = CheckBox1.Checked And ESS_3D_TEREN = 0
        ESS_3D_TEREN = If(CheckBox1.Checked, 1, 0)
        ESS_I_OKNA = If(CheckBox2.Checked, 1, 0)

        spremi_postavke()
        Me.Hide()
        If ukljuci_teren Then Bricscad.ApplicationServices.Application.ShowModelessDialog(New Form_Progress())
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Hide()
    End Sub

End Class
