' Runs the tool panel's buttons, radio options and angle spinner inside the CAD host. Each command
' button returns focus to the main window, sends two Escape characters to cancel whatever is
' running, then queues a named command on the active document. A category button whose
' UseVisualStyleBackColor is False, together with the shared index BROJ_LW1, picks a preview image
' from one of six image lists. That image is rotated by the spinner's angle into PictureBox2. The
' mouse-move handlers share the alat_int latch, so Label7 shows a tool description once each time
' the pointer moves from the panel background onto a button.
Imports Bricscad
Imports BMP = System.Drawing.Imaging.PixelFormat
Imports Bricscad.ApplicationServices

Imports acWind = Bricscad.ApplicationServices.Application

Imports System.Drawing
Partial Public Class Container1
    Inherits System.Windows.Forms.UserControl

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged

    End Sub
    ''' <summary>
    ''' Every command button follows the same order: return focus, cancel, then queue the command.
    ''' The trailing space in the command string acts as Enter, so the command starts without
    ''' further input. The True, False, False arguments activate the document and do not echo the
    ''' input.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click

        SetFocus(acWind.MainWindow.Handle)

        Dim acDoc As Document = acWind.DocumentManager.MdiActiveDocument
        ' Two Escape characters clear both an active command and any nested prompt before the new
        ' command is queued.
        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("Vodubaci ", True, False, False)
        Exit Sub
    End Sub
    ''' <summary>
    ''' Rebuilds the rotated preview whenever the spinner value changes.
    ''' </summary>
    Private Sub NumericUpDown2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown2.ValueChanged

        ' slika stays Nothing when every category button still uses its visual style colour.
        Dim slika As Object

        ' The checks run in order and each later match overwrites slika. If several buttons have
        ' UseVisualStyleBackColor False, the highest-numbered one wins. BROJ_LW1 indexes the same
        ' position in whichever list is picked.
        If Not Button1.UseVisualStyleBackColor Then
            slika = ImageListZ.Images(BROJ_LW1)
        End If
        If Not Button2.UseVisualStyleBackColor Then
            slika = ImageListV.Images(BROJ_LW1)
        End If
        If Not Button3.UseVisualStyleBackColor Then
            slika = ImageListPK.Images(BROJ_LW1)
        End If
        If Not Button4.UseVisualStyleBackColor Then
            slika = ImageListH.Images(BROJ_LW1)
        End If
        If Not Button5.UseVisualStyleBackColor Then
            slika = ImageListFP.Images(BROJ_LW1)
        End If
        If Not Button6.UseVisualStyleBackColor Then
            slika = ImageListFK.Images(BROJ_LW1)
        End If

        ' Value is Decimal, and the assignment to Integer rounds halves to the even neighbour, so
        ' 12.5 becomes 12.
        Dim kut As Integer = NumericUpDown2.Value

        ' A full turn of 360 or -360 is treated as no rotation; every other value passes through
        ' unchanged.
        If NumericUpDown2.Value = 360 Then kut = 0
        If NumericUpDown2.Value = -360 Then kut = 0

        ' The angle is negated before rotating, so a spinner value of 90 passes -90 and -45 passes
        ' 45.
        PictureBox2.Image = RotateImageByAngle(slika, 0 - kut)

    End Sub

    ''' <summary>
    ''' Makes the same image choice and rotation as the spinner handler, but on demand, after
    ''' returning focus to the main window.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button7.Click

        SetFocus(acWind.MainWindow.Handle)

        Dim slika As Object

        If Not Button1.UseVisualStyleBackColor Then
            slika = ImageListZ.Images(BROJ_LW1)
        End If
        If Not Button2.UseVisualStyleBackColor Then
            slika = ImageListV.Images(BROJ_LW1)
        End If
        If Not Button3.UseVisualStyleBackColor Then
            slika = ImageListPK.Images(BROJ_LW1)
        End If
        If Not Button4.UseVisualStyleBackColor Then
            slika = ImageListH.Images(BROJ_LW1)
        End If
        If Not Button5.UseVisualStyleBackColor Then
            slika = ImageListFP.Images(BROJ_LW1)
        End If
        If Not Button6.UseVisualStyleBackColor Then
            slika = ImageListFK.Images(BROJ_LW1)
        End If

        Dim kut As Integer = NumericUpDown2.Value

        If NumericUpDown2.Value = 360 Then kut = 0
        If NumericUpDown2.Value = -360 Then kut = 0

        PictureBox2.Image = RotateImageByAngle(slika, 0 - kut)

    End Sub

    ''' <summary>
    ''' Public way to refresh the preview from outside the panel. Unlike the two handlers, it
    ''' negates the spinner's Decimal value directly, without the Integer step or the folding of
    ''' ±360 to 0.
    ''' </summary>
    Public Sub rotiraj_boks()
        Dim slika As Object

        If Not Button1.UseVisualStyleBackColor Then
            slika = ImageListZ.Images(BROJ_LW1)
        End If
        If Not Button2.UseVisualStyleBackColor Then
            slika = ImageListV.Images(BROJ_LW1)
        End If
        If Not Button3.UseVisualStyleBackColor Then
            slika = ImageListPK.Images(BROJ_LW1)
        End If
        If Not Button4.UseVisualStyleBackColor Then
            slika = ImageListH.Images(BROJ_LW1)
        End If
        If Not Button5.UseVisualStyleBackColor Then
            slika = ImageListFP.Images(BROJ_LW1)
        End If
        If Not Button6.UseVisualStyleBackColor Then
            slika = ImageListFK.Images(BROJ_LW1)
        End If

        PictureBox2.Image = RotateImageByAngle(slika, 0 - NumericUpDown2.Value)
    End Sub

    ''' <summary>
    ''' Keeps the colour choice valid after options are disabled. If any of RadioButton4 to
    ''' RadioButton8 is still checked while disabled, RadioButton3 is checked instead.
    ''' </summary>
    Public Sub ispitaj_boju()
        If RadioButton4.Checked And RadioButton4.Enabled = False Then RadioButton3.Checked = True
        If RadioButton5.Checked And RadioButton5.Enabled = False Then RadioButton3.Checked = True
        If RadioButton6.Checked And RadioButton6.Enabled = False Then RadioButton3.Checked = True
        If RadioButton7.Checked And RadioButton7.Enabled = False Then RadioButton3.Checked = True
        If RadioButton8.Checked And RadioButton8.Enabled = False Then RadioButton3.Checked = True
    End Sub
    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click

        SetFocus(acWind.MainWindow.Handle)

        Dim acDoc As Document = acWind.DocumentManager.MdiActiveDocument
        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("Vodtekstpost ", True, False, False)
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click

        SetFocus(acWind.MainWindow.Handle)

        Dim acDoc As Document = acWind.DocumentManager.MdiActiveDocument
        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("Vodtekst1 ", True, False, False)
        Exit Sub
    End Sub
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click

        SetFocus(acWind.MainWindow.Handle)

        Dim acDoc As Document = acWind.DocumentManager.MdiActiveDocument
        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("Vodtekst2 ", True, False, False)
    End Sub
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click

        SetFocus(acWind.MainWindow.Handle)

        Dim acDoc As Document = acWind.DocumentManager.MdiActiveDocument
        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("Vodblok ", True, False, False)
    End Sub
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click

        SetFocus(acWind.MainWindow.Handle)

        Dim acDoc As Document = acWind.DocumentManager.MdiActiveDocument
        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("Vodzbroj ", True, False, False)
    End Sub

    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click

        ' Any runtime error in the rest of this handler, such as having no active document, is
        ' skipped and execution continues with the next statement.
        On Error Resume Next
        SetFocus(acWind.MainWindow.Handle)

        Dim acDoc As Document = acWind.DocumentManager.MdiActiveDocument
        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("OTVORI_ESS ", True, False, False)

    End Sub

    ''' <summary>
    ''' Leaving the panel hands focus back to the CAD main window.
    ''' </summary>
    Private Sub Container1_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseLeave
        SetFocus(acWind.MainWindow.Handle)
    End Sub

    ''' <summary>
    ''' Moving over the panel background re-arms the description latch and clears the label, so the
    ''' next button hovered can show its text.
    ''' </summary>
    Private Sub Container1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        alat_int = 1
        Label7.Text = ""
    End Sub
    ''' <summary>
    ''' Writes the tool description only when the latch is armed and the label is visible. It then
    ''' disarms the latch, so further mouse-move events over the same button leave the text alone
    ''' until the pointer crosses the background again.
    ''' </summary>
    Private Sub Button14_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button14.MouseMove
        If alat_int = 1 Then
            If Label7.Visible = True Then
                Label7.Text = "Alat: Aktiviraj ESScad"
                alat_int = 0
            End If
        End If
    End Sub
    Private Sub Button12_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button12.MouseMove
        If alat_int = 1 Then
            If Label7.Visible = True Then
                Label7.Text = "Alat: Brojac objekata"
                alat_int = 0
            End If
        End If
    End Sub
    Private Sub Button11_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button11.MouseMove
        If alat_int = 1 Then
            If Label7.Visible = True Then
                Label7.Text = "Alat: Izradi element cvorista"
                alat_int = 0
            End If
        End If
    End Sub
    Private Sub Button10_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button10.MouseMove
        If alat_int = 1 Then
            If Label7.Visible = True Then
                Label7.Text = "Alat: Ispisi podatke elementa cvorista (opcija 2)"
                alat_int = 0
            End If
        End If
    End Sub
    Private Sub Button8_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button8.MouseMove
        If alat_int = 1 Then
            If Label7.Visible = True Then
                Label7.Text = "Alat: Ispisi podatke elementa cvorista (opcija 1)"
                alat_int = 0
            End If
        End If
    End Sub
    Private Sub Button13_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button13.MouseMove
        If alat_int = 1 Then
            If Label7.Visible = True Then
                Label7.Text = "Alat: Postavke ispisa teksta"
                alat_int = 0
            End If
        End If
    End Sub
    Private Sub Button9_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button9.MouseMove
        If alat_int = 1 Then
            If Label7.Visible = True Then
                Label7.Text = "Alat: Ubaci element na crtez"
                alat_int = 0
            End If
        End If
    End Sub
    Private Sub Container1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

    End Sub
    ''' <summary>
    ''' Each radio change hands focus back to the main window, so the panel does not keep focus
    ''' after a click.
    ''' </summary>
    Private Sub RadioButton3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton3.CheckedChanged
        SetFocus(acWind.MainWindow.Handle)
    End Sub
    Private Sub RadioButton4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton4.CheckedChanged
        SetFocus(acWind.MainWindow.Handle)
    End Sub
    Private Sub RadioButton5_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton5.CheckedChanged
        SetFocus(acWind.MainWindow.Handle)
    End Sub
    Private Sub RadioButton6_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton6.CheckedChanged
        SetFocus(acWind.MainWindow.Handle)
    End Sub
    Private Sub RadioButton7_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton7.CheckedChanged
        SetFocus(acWind.MainWindow.Handle)
    End Sub
    Private Sub RadioButton1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        SetFocus(acWind.MainWindow.Handle)
    End Sub
    Private Sub RadioButton2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        SetFocus(acWind.MainWindow.Handle)
    End Sub
    Private Sub RadioButton8_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton8.CheckedChanged
        SetFocus(acWind.MainWindow.Handle)
    End Sub

End Class
