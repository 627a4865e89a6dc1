' A user control, hosted in BricsCAD, for picking a group of elements with Button1 to Button6, a
' type from that group in ListView1 and a size in ListView2. The picked rows are kept in BROJ_LW1
' and BROJ_LW2 for other code to read. Load fills the panel with the same group that Button5
' shows. Button1 fills both lists itself, while Button2 to Button6 go through prikazi_grupu, which
' hands the rest to ListView1_MouseClick. The active group is marked by the one button whose
' UseVisualStyleBackColor is False.
Imports BricscadDb
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Partial Public Class Container1
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Holds the types of the active group, and each row's image index is its position in the
    ''' group. The group's ImageShema list must therefore keep its icons in the same order as the
    ''' names.
    ''' </summary>
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Holds the sizes, labelled "DN n", for the active type; the index of the selected row is
    ''' copied into BROJ_LW2.
    ''' </summary>
    Friend WithEvents ListView2 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton6 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton5 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents Button9 As System.Windows.Forms.Button
    ''' <summary>
    ''' ImageShema1 to ImageShema6 are the icon sets for the groups. Load and Button5 use
    ''' ImageShema1, Button6 uses 2, Button1 uses 3, Button4 uses 4, Button3 uses 5 and Button2 uses
    ''' 6.
    ''' </summary>
    Friend WithEvents ImageShema1 As System.Windows.Forms.ImageList
    Friend WithEvents ImageShema2 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList3 As System.Windows.Forms.ImageList
    Friend WithEvents ImageShema3 As System.Windows.Forms.ImageList
    Friend WithEvents ImageShema4 As System.Windows.Forms.ImageList
    Friend WithEvents ImageShema5 As System.Windows.Forms.ImageList
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents RadioButton7 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton8 As System.Windows.Forms.RadioButton
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ImageList4 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList5 As System.Windows.Forms.ImageList
    Friend WithEvents ImageListFK As System.Windows.Forms.ImageList
    Friend WithEvents ImageListFP As System.Windows.Forms.ImageList
    Friend WithEvents ImageListH As System.Windows.Forms.ImageList
    Friend WithEvents ImageListPK As System.Windows.Forms.ImageList
    Friend WithEvents ImageListV As System.Windows.Forms.ImageList
    Friend WithEvents ImageListZ As System.Windows.Forms.ImageList
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents ImageShema6 As System.Windows.Forms.ImageList
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Slikegumba1 As System.Windows.Forms.ImageList
    Friend WithEvents Slikegumba2 As System.Windows.Forms.ImageList
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ImageList6 As System.Windows.Forms.ImageList

    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

    End Sub

    Private Sub Container1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' On Error Resume Next
        RadioButton1.Checked = True
        ' RadioButton6 and RadioButton7 start disabled; Button1_Click disables them again for its
        ' group.
        RadioButton3.Checked = True
        RadioButton6.Enabled = False
        RadioButton7.Enabled = False
        ' Load marks Button5 because the type list filled below is Button5's group, with the same
        ' names in the same order as Button5_Click passes.
        Button5.BackColor = Color.LightSkyBlue
        ' The group is read back from this flag, which only Windows clears when BackColor is set.
        Button5.UseVisualStyleBackColor = False
        ' The other five buttons get their flag set to True, so none of them reads as the active
        ' group when the panel opens.
        Button1.UseVisualStyleBackColor = True
        Button2.UseVisualStyleBackColor = True
        Button3.UseVisualStyleBackColor = True
        Button4.UseVisualStyleBackColor = True
        Button6.UseVisualStyleBackColor = True
        ListView1.SmallImageList = ImageShema1

        ' The starting pictures are the first image of ImageList1 and of ImageListFP; Button1 uses
        ' ImageList3 and ImageListZ instead.
        PictureBox1.Image = ImageList1.Images(0)
        PictureBox2.Image = ImageListFP.Images(0)
        Dim elem_tvorba As New ListViewItem
        ListView1.Items.Clear()
        ' The second argument is the image index into ImageShema1, so "ALK" shows icon 0 and "TT
        ' komad" shows icon 11.
        elem_tvorba = ListView1.Items.Add("ALK", 0)
        elem_tvorba = ListView1.Items.Add("F komad", 1)
        elem_tvorba = ListView1.Items.Add("FF komad", 2)
        elem_tvorba = ListView1.Items.Add("FFK 11 komad", 3)
        elem_tvorba = ListView1.Items.Add("FFK 22 komad", 4)
        elem_tvorba = ListView1.Items.Add("FFK 30 komad", 5)
        elem_tvorba = ListView1.Items.Add("FFK 45 komad", 6)
        elem_tvorba = ListView1.Items.Add("FFR komad", 7)
        elem_tvorba = ListView1.Items.Add("N komad", 8)
        elem_tvorba = ListView1.Items.Add("Q komad", 9)
        elem_tvorba = ListView1.Items.Add("T komad", 10)
        elem_tvorba = ListView1.Items.Add("TT komad", 11)
        ' Load offers 18 sizes from DN 80 to DN 1800, and Button1's group offers a different range
        ' from DN 50 to DN 500.
        Dim sr_tvorba As New ListViewItem
        ListView2.Items.Clear()
        sr_tvorba = ListView2.Items.Add("DN 80")
        sr_tvorba = ListView2.Items.Add("DN 100")
        sr_tvorba = ListView2.Items.Add("DN 125")
        sr_tvorba = ListView2.Items.Add("DN 150")
        sr_tvorba = ListView2.Items.Add("DN 200")
        sr_tvorba = ListView2.Items.Add("DN 250")
        sr_tvorba = ListView2.Items.Add("DN 300")
        sr_tvorba = ListView2.Items.Add("DN 400")
        sr_tvorba = ListView2.Items.Add("DN 500")
        sr_tvorba = ListView2.Items.Add("DN 600")
        sr_tvorba = ListView2.Items.Add("DN 700")
        sr_tvorba = ListView2.Items.Add("DN 800")
        sr_tvorba = ListView2.Items.Add("DN 900")
        sr_tvorba = ListView2.Items.Add("DN 1000")
        sr_tvorba = ListView2.Items.Add("DN 1200")
        sr_tvorba = ListView2.Items.Add("DN 1400")
        sr_tvorba = ListView2.Items.Add("DN 1600")
        sr_tvorba = ListView2.Items.Add("DN 1800")
        ' Each list gets the focus before its first row is selected, so the focus ends on
        ' ListView2. Selecting row 0 there runs ListView2's handler below, which sets BROJ_LW2 to
        ' 0.
        ListView1.Focus()
        ListView1.Items(0).Selected = True
        ListView2.Focus()
        ListView2.Items(0).Selected = True

        PictureBox2.BackColor = Color.White
        dbl_Vel_Ispis_Teksta = 1.0
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Passes the BricsCAD main window's handle to SetFocus before the panel is updated.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
        ' Setting BackColor marks Button1; the five lines after it return the other buttons to
        ' their visual-style look.
        Button1.BackColor = Color.LightSkyBlue
        Button1.UseVisualStyleBackColor = False
        Button2.UseVisualStyleBackColor = True
        Button3.UseVisualStyleBackColor = True
        Button4.UseVisualStyleBackColor = True
        Button5.UseVisualStyleBackColor = True
        Button6.UseVisualStyleBackColor = True
        ListView1.SmallImageList = ImageShema3

        PictureBox1.Image = ImageList3.Images(0)
        PictureBox2.Image = ImageListZ.Images(0)
        Dim elem_tvorba As New ListViewItem
        ListView1.Items.Clear()
        ' Five types are shown, with image indexes 0 to 4 into ImageShema3.
        elem_tvorba = ListView1.Items.Add("EV zasun", 0)
        elem_tvorba = ListView1.Items.Add("EVO zasun", 1)
        elem_tvorba = ListView1.Items.Add("Okrugli zasun", 2)
        elem_tvorba = ListView1.Items.Add("Ovalni zasun", 3)
        elem_tvorba = ListView1.Items.Add("Plosnati zasun", 4)
        Dim sr_tvorba As New ListViewItem
        ListView2.Items.Clear()

        ' Thirteen sizes run from DN 50 to DN 500. For example, picking "DN 125" leaves 5 in
        ' BROJ_LW2.
        sr_tvorba = ListView2.Items.Add("DN 50")
        sr_tvorba = ListView2.Items.Add("DN 65")
        sr_tvorba = ListView2.Items.Add("DN 80")
        sr_tvorba = ListView2.Items.Add("DN 90")
        sr_tvorba = ListView2.Items.Add("DN 100")
        sr_tvorba = ListView2.Items.Add("DN 125")
        sr_tvorba = ListView2.Items.Add("DN 150")
        sr_tvorba = ListView2.Items.Add("DN 200")
        sr_tvorba = ListView2.Items.Add("DN 250")
        sr_tvorba = ListView2.Items.Add("DN 300")
        sr_tvorba = ListView2.Items.Add("DN 350")
        sr_tvorba = ListView2.Items.Add("DN 400")
        sr_tvorba = ListView2.Items.Add("DN 500")

        ListView1.Focus()
        ListView1.Items(0).Selected = True
        ListView2.Focus()
        ListView2.Items(0).Selected = True
        ' Both indexes are reset to the first rows, matching the selections made just above.
        BROJ_LW1 = 0
        BROJ_LW2 = 0
        rotiraj_boks()
        ' In this group only RadioButton3 to RadioButton5 can be chosen.
        RadioButton3.Enabled = True
        RadioButton4.Enabled = True
        RadioButton5.Enabled = True
        RadioButton6.Enabled = False
        RadioButton7.Enabled = False
        ispitaj_boju()
    End Sub

    ''' <summary>
    ''' Switches the panel to the group of Button2 to Button6 as Button1_Click does for its own: the
    ''' group's button is marked, ListView1 takes the group's icons and types (in the order of the
    ''' group's image lists and of ubaci's names), and the first type is opened as a click on it
    ''' opens it: pictures, sizes, BROJ_LW1/BROJ_LW2 and the radio buttons.
    ''' </summary>
    Private Sub prikazi_grupu(ByVal gumb As Button, ByVal ikone As ImageList, ByVal ParamArray vrste() As String)
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
        ' Every button, the target included, is reset first and then the target is marked;
        ' reversing the order would leave no button marked. While the flag is True, any
        ' LightSkyBlue left in a button's BackColor is not drawn.
        For Each b As Button In New Button() {Button1, Button2, Button3, Button4, Button5, Button6}
            b.UseVisualStyleBackColor = True
        Next
        gumb.BackColor = Color.LightSkyBlue
        gumb.UseVisualStyleBackColor = False
        ListView1.SmallImageList = ikone
        ListView1.Items.Clear()
        ' Row i gets image i, so the order of vrste must match the order of the icons in ikone.
        For i As Integer = 0 To vrste.Length - 1
            ListView1.Items.Add(vrste(i), i)
        Next
        ListView1.Focus()
        ' Row 0 must exist, so every caller passes at least one name. Each caller shown passes two
        ' or more.
        ListView1.Items(0).Focused = True
        ListView1.Items(0).Selected = True
        ' Nothing is passed for the mouse arguments, so ListView1_MouseClick must work from the
        ' focus and selection set just above and not from e.
        ListView1_MouseClick(ListView1, Nothing)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Three types are shown, with icons 0 to 2 of ImageShema6.
        prikazi_grupu(Button2, ImageShema6, "Leptirasti zatvarac", "Nepovratni ventil", "Povratni ventil")
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Eight types are shown, with icons 0 to 7 of ImageShema5.
        prikazi_grupu(Button3, ImageShema5, "Elektrospojnica", "PE Luk 45", "PE Luk 90", "PE Redukcija", "PE T komad",
                      "PE Tuljak", "PE Tuljak s prirubnicom", "Prirubnica")
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Two types are shown, with icons 0 and 1 of ImageShema4.
        prikazi_grupu(Button4, ImageShema4, "Nadzemni hidrant", "Podzemni hidrant")
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' The names and their order must stay the same as the list Load fills, since both use
        ' ImageShema1.
        prikazi_grupu(Button5, ImageShema1, "ALK", "F komad", "FF komad", "FFK 11 komad", "FFK 22 komad", "FFK 30 komad",
                      "FFK 45 komad", "FFR komad", "N komad", "Q komad", "T komad", "TT komad")
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Thirteen types are shown, with icons 0 to 12 of ImageShema2.
        prikazi_grupu(Button6, ImageShema2, "ALK", "Cijev", "E komad", "MMA komad", "MMB komad", "MMK 11 komad",
                      "MMK 22 komad", "MMK 30 komad", "MMK 45 komad", "MMQ komad", "MMR komad", "U komad", "UEM komad")
    End Sub

    ''' <summary>
    ''' The size picked in ListView2, by mouse or keys, is the profile ubaci writes: its row goes
    ''' into BROJ_LW2.
    ''' </summary>
    Private Sub ListView2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView2.SelectedIndexChanged, ListView2.MouseClick, ListView2.MouseDoubleClick
        ' SelectedIndexChanged also fires while the selection is empty between two picks, and this
        ' check skips it. In that case BROJ_LW2 keeps the last picked row until a new row is
        ' selected.
        If ListView2.SelectedItems.Count > 0 Then
            BROJ_LW2 = ListView2.SelectedItems(0).Index
        End If
    End Sub

End Class
