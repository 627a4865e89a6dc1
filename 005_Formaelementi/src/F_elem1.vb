' Edits the shared text-output settings. On load it shows int_Ispis_Teksta as two check boxes and
' dbl_Vel_Ispis_Teksta as a size, and the confirm button writes both back and closes the dialog.
Imports Bricscad
Imports BMP = System.Drawing.Imaging.PixelFormat
Public Class F_elem1
    Private Sub F_elem1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        CheckBox1.Checked = True
        CheckBox1.Enabled = False

        ' int_Ispis_Teksta is a bit set: 1 for CheckBox2 and 2 for CheckBox3, so 3 checks both.
        ' Values outside 0 to 3 leave the boxes as designed.
        If int_Ispis_Teksta = 0 Then
            CheckBox2.Checked = False
            CheckBox3.Checked = False
        End If

        If int_Ispis_Teksta = 1 Then
            CheckBox2.Checked = True
            CheckBox3.Checked = False
        End If

        If int_Ispis_Teksta = 2 Then
            CheckBox2.Checked = False
            CheckBox3.Checked = True
        End If

        If int_Ispis_Teksta = 3 Then
            CheckBox2.Checked = True
            CheckBox3.Checked = True
        End If

        ' A stored size of 0 counts as unset and shows 1.
        If dbl_Vel_Ispis_Teksta = 0 Then
            NumericUpDown1.Value = 1
        Else
            NumericUpDown1.Value = dbl_Vel_Ispis_Teksta
        End If

    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Rebuilds the bit set; for example, only CheckBox3 checked gives 0 + 2 = 2.
        int_Ispis_Teksta = 0
        If CheckBox2.Checked = True Then int_Ispis_Teksta = int_Ispis_Teksta + 1
        If CheckBox3.Checked = True Then int_Ispis_Teksta = int_Ispis_Teksta + 2
        dbl_Vel_Ispis_Teksta = NumericUpDown1.Value
        Me.Close()
    End Sub
End Class
