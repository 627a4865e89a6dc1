' Fills a BricsCAD pipe dialog in one of two modes chosen by the shared flag b_crtanje_cijevi.
' Drawing mode is seeded from G_PODATAK_4_CI, ESS_P_PAD and mypalleteWD.CheckBox7. Edit mode is
' seeded from the podatakN_c strings and G_PODATAK_ globals of an existing pipe. RadioButton1 to
' RadioButton3 pick the pipe type, and RadioButton4/RadioButton5 pick DN/ID or DN/OD. The type
' handlers refill ComboBox2 and select a material, which runs ComboBox2_SelectedIndexChanged to
' set ComboBox1's text, ComboBox3's size list and default, NumericUpDown3 and NumericUpDown1.
' These handlers cascade and overwrite each other, so Load writes stored values again after
' setting the type radio.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime

Imports System.Data.OleDb
Imports System.Data.SqlClient


Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' As Load maps them, ComboBox1, ComboBox2 and ComboBox3 carry podatak3_c, podatak4_c and
    ''' podatak5_c. NumericUpDown1 carries podatak6_c (or G_PODATAK_4_CI when drawing),
    ''' NumericUpDown2 carries podatak8_c (or ESS_P_PAD), and NumericUpDown3 carries
    ''' G_PODATAK_DEB_CIJEV_ID.
    ''' </summary>
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' RadioButton1, RadioButton2 and RadioButton3 correspond to G_PODATAK_5_CI values "0", "1" and
    ''' "2" in edit mode; only RadioButton2 and RadioButton3 have handlers here that refill the
    ''' material and size lists.
    ''' </summary>
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents NumericUpDown3 As System.Windows.Forms.NumericUpDown
    ''' <summary>
    ''' RadioButton4 stands for DN/ID and RadioButton5 for DN/OD; RadioButton3_CheckedChanged and
    ''' ComboBox2_SelectedIndexChanged read them to choose which material catalogue applies, and
    ''' with neither checked those handlers change no list.
    ''' </summary>
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton5 As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' The two If blocks on b_crtanje_cijevi are exclusive, so exactly one setup runs; every value
    ''' assigned to a NumericUpDown must lie within its Minimum and Maximum or the assignment
    ''' throws, and CInt/CDec throw on non-numeric strings.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Drawing mode: the DN choice follows the palette's CheckBox7 caption; a caption that is
        ' neither "DN/ID" nor "DN/OD" leaves both radios in their designer state.
        If b_crtanje_cijevi = True Then
            If mypalleteWD.CheckBox7.Text = "DN/ID" Then
                RadioButton4.Checked = True
            End If

            If mypalleteWD.CheckBox7.Text = "DN/OD" Then
                RadioButton5.Checked = True
            End If

            ' CheckBox4 is unchecked and locked while drawing, whereas edit mode unchecks it but
            ' leaves it enabled.
            CheckBox4.Checked = False
            CheckBox4.Enabled = False
            frm_cijev.Text = "Crtanje cijevi [ESScad]"
            frm_cijev.Button1.Text = "Crtaj"

            ' An empty G_PODATAK_4_CI is replaced by "8" and written back to the global, so later
            ' dialogs also start from 8; any other non-numeric text makes CInt throw.
            If G_PODATAK_4_CI = "" Then
                G_PODATAK_4_CI = "8"
            End If
            NumericUpDown1.Value = CInt(G_PODATAK_4_CI)

            ' CheckBox2 and CheckBox3 are enabled here only if CheckBox1 is already checked;
            ' otherwise they keep their current state until CheckBox1_CheckedChanged runs.
            CheckBox1.Enabled = True
            If CheckBox1.Checked = True Then
                CheckBox2.Enabled = True
                CheckBox3.Enabled = True
            End If

            NumericUpDown2.Value = ESS_P_PAD
            Label5.Enabled = True
            NumericUpDown2.Enabled = True
            Label6.Enabled = True

            ' Button3 is hidden while drawing and shown only in edit mode.
            Button3.Visible = False
        End If

        ' Edit mode: values come from the podatakN_c strings of the pipe being edited, and
        ' CInt/CDec throw if those strings are not numeric.
        If b_crtanje_cijevi = False Then
            ' The pipe's DN/ID or DN/OD (field 30), before its type fills the catalogue lists.
            If podatak30_c = "ID" Then RadioButton4.Checked = True
            If podatak30_c = "OD" Then RadioButton5.Checked = True

            NumericUpDown2.Value = CDec(podatak8_c)
            NumericUpDown1.Value = CInt(podatak6_c)
            ' A podatak22_c of "#" enables NumericUpDown2 and its labels; any other value, empty
            ' included, greys them out while still showing podatak8_c.
            If podatak22_c = "#" Then
                Label5.Enabled = True
                NumericUpDown2.Enabled = True
                Label6.Enabled = True
            Else
                Label5.Enabled = False
                NumericUpDown2.Enabled = False
                Label6.Enabled = False
            End If

            ' CheckBox1 is locked in edit mode, and because CheckBox1_CheckedChanged acts only
            ' when b_crtanje_cijevi is True, CheckBox2 and CheckBox3 stay enabled regardless of
            ' it.
            CheckBox1.Enabled = False
            CheckBox2.Enabled = True
            CheckBox3.Enabled = True
            CheckBox4.Checked = False
            CheckBox4.Enabled = True

            frm_cijev.Text = "Postavke cijevi [ESScad]"
            frm_cijev.Button1.Text = "Spremi"

            ' A "#" in podatak3_c is shown as an empty ComboBox1 rather than as the literal
            ' placeholder.
            ComboBox1.Text = podatak3_c

            If ComboBox1.Text = "#" Then ComboBox1.Text = ""

            ' These first assignments show the stored material and size, but checking a type radio
            ' just below can replace them through the type handlers.
            ComboBox2.Text = podatak4_c
            ComboBox3.Text = podatak5_c

            ' Checking RadioButton2 or RadioButton3 when it was not already checked runs its
            ' CheckedChanged handler, which refills ComboBox2 and ComboBox3 and selects defaults;
            ' an unknown G_PODATAK_5_CI leaves all three radios as they are.
            If G_PODATAK_5_CI = "0" Then RadioButton1.Checked = True
            If G_PODATAK_5_CI = "1" Then RadioButton2.Checked = True
            If G_PODATAK_5_CI = "2" Then RadioButton3.Checked = True

            ' Written again because a type handler may just have replaced ComboBox2's items and
            ' text; if podatak4_c matches one of the new items, the selection changes and
            ' ComboBox2_SelectedIndexChanged runs once more.
            ComboBox2.Text = podatak4_c
            ' Applied after ComboBox2, because a change of material selection runs
            ' ComboBox2_SelectedIndexChanged, which resets ComboBox1, ComboBox3, NumericUpDown3
            ' and NumericUpDown1 to that material's defaults.
            NumericUpDown3.Value = CDec(G_PODATAK_DEB_CIJEV_ID)
            ' Example: a GRP pipe stored with podatak6_c "10" has NumericUpDown1 set to 16 when
            ' GRP is selected above, and this line puts 10 back.
            NumericUpDown1.Value = CInt(podatak6_c)
            ' The same "#" rule applies again, because the material handler overwrote ComboBox1's
            ' text.
            ComboBox1.Text = podatak3_c
            If ComboBox1.Text = "#" Then ComboBox1.Text = ""
            ComboBox3.Text = podatak5_c

            Button3.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Forces DN/OD, then offers "PEHD" and "PE" and selects "PE". Setting ComboBox2.Text to "PE"
    ''' selects that item, so ComboBox2_SelectedIndexChanged takes its DN/OD PE branch: ComboBox3
    ''' shows "90", NumericUpDown3 becomes 3.5 and NumericUpDown1 becomes 8. This handler then
    ''' rebuilds ComboBox3 with the same 20 sizes.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton2.CheckedChanged
        'PEHD --------------------------------------------------------------------------------------------------------

        RadioButton5.Checked = True

        ComboBox2.Items.Clear()
        Label4.Enabled = True
        NumericUpDown1.Enabled = True


        ' The PE branch of the material handler later sets ComboBox1 to this same text.
        ComboBox1.Text = "HEPLAST"
        ComboBox2.Items.Add("PEHD")
        ComboBox2.Items.Add("PE")
        ComboBox2.Text = "PE"


        ' Rebuilt after the material handler has already filled it; the list matches the one the
        ' PE branch adds.
        ComboBox3.Items.Clear()
        ComboBox3.Items.Add("40")
        ComboBox3.Items.Add("50")
        ComboBox3.Items.Add("63")
        ComboBox3.Items.Add("75")
        ComboBox3.Items.Add("90")
        ComboBox3.Items.Add("110")
        ComboBox3.Items.Add("125")
        ComboBox3.Items.Add("140")
        ComboBox3.Items.Add("160")
        ComboBox3.Items.Add("180")
        ComboBox3.Items.Add("200")
        ComboBox3.Items.Add("225")
        ComboBox3.Items.Add("250")
        ComboBox3.Items.Add("280")
        ComboBox3.Items.Add("315")
        ComboBox3.Items.Add("355")
        ComboBox3.Items.Add("400")
        ComboBox3.Items.Add("500")
        ComboBox3.Items.Add("560")
        ComboBox3.Items.Add("630")

    End Sub

    ''' <summary>
    ''' Corrugated pipe type: the catalogue depends on which DN radio is checked, and with neither
    ''' checked nothing changes; ComboBox1 is emptied and disabled, so its text is then set only
    ''' from code.
    ''' </summary>
    Private Sub RadioButton3_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton3.CheckedChanged
        'PEHD KORUGIRANA--------------------------------------------------------------------------------------------------------

        If RadioButton5.Checked = True Then

            ComboBox1.Items.Clear()
            ComboBox1.Enabled = False

            NumericUpDown1.Enabled = True 'kad se odabere pehd korugirana dopusti unos vanjskog promjer

            ComboBox2.Items.Clear()
            ' Selecting "PE-HD KOR", the only item, runs the material handler's DN/OD branch,
            ' which sets this same ComboBox1 text, the same ten sizes, "160" and 11; this block
            ' then sets them again.
            ComboBox1.Text = "VARGON"
            ComboBox2.Items.Add("PE-HD KOR")
            ComboBox2.Text = "PE-HD KOR"

            ComboBox3.Items.Clear()
            ComboBox3.Items.Add("160")
            ComboBox3.Items.Add("200")
            ComboBox3.Items.Add("250")
            ComboBox3.Items.Add("315")
            ComboBox3.Items.Add("400")
            ComboBox3.Items.Add("500")
            ComboBox3.Items.Add("630")
            ComboBox3.Items.Add("800")
            ComboBox3.Items.Add("1000")
            ComboBox3.Items.Add("1200")

            ComboBox3.Text = "160"
            NumericUpDown3.Value = 11

        End If

        ' DN/ID offers "PE KOR" and "PP KOR" and selects "PP KOR", which runs the material
        ' handler's DN/ID branch setting "200" and 12.85 before this block sets them again.
        If RadioButton4.Checked = True Then
            'PE/PP KORUGIRANA--------------------------------------------------------------------------------------------------------

            ComboBox1.Items.Clear()
            ComboBox1.Enabled = False

            NumericUpDown1.Enabled = True 'kad se odabere pp korugirana dopusti unos vanjskog promjer

            ComboBox2.Items.Clear()
            ComboBox1.Text = "HEPLAST"
            ComboBox2.Items.Add("PE KOR")
            ComboBox2.Items.Add("PP KOR")
            ComboBox2.Text = "PP KOR"

            ComboBox3.Items.Clear()
            ComboBox3.Items.Add("200")
            ComboBox3.Items.Add("250")
            ComboBox3.Items.Add("300")
            ComboBox3.Items.Add("400")
            ComboBox3.Items.Add("500")
            ComboBox3.Items.Add("600")
            ComboBox3.Items.Add("800")
            ComboBox3.Items.Add("1000")

            ComboBox3.Text = "200"
            NumericUpDown3.Value = 12.85D  'deb cijevi
        End If

    End Sub

    ''' <summary>
    ''' Only drawing mode reacts: clearing CheckBox1 also clears and disables CheckBox2 and
    ''' CheckBox3, so they are never left checked without it; in edit mode nothing happens.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If b_crtanje_cijevi = True Then

            If CheckBox1.Checked = True Then
                CheckBox2.Enabled = True
                CheckBox3.Enabled = True

            Else
                CheckBox2.Enabled = False
                CheckBox3.Enabled = False
                CheckBox2.Checked = False
                CheckBox3.Checked = False

            End If
        End If
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub NumericUpDown2_ValueChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' From the selected material and the DN radio, sets ComboBox1's text, ComboBox3's size list
    ''' with its default entry, and NumericUpDown3. The DN/OD and DN/ID blocks are separate Ifs,
    ''' each with an Else fallback for materials it does not list. The method ends by setting
    ''' NumericUpDown1 on every call, so Load must write stored values back after any selection.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox2.SelectedIndexChanged
        Dim i As Integer = ComboBox2.SelectedIndex
        Dim odabrani_materijal As Object = ComboBox2.SelectedItem

        ' Example: DN/OD with "PP" gives sizes 160 to 500, default "160" and NumericUpDown3 6.3;
        ' DN/OD with "PP KOR", not listed here, falls to the Else.
        If RadioButton5.Checked = True Then
            'PE korugirana-----------------------------------------------------------------------------------------------
            If odabrani_materijal.ToString = "PE-HD KOR" Or odabrani_materijal.ToString = "PP" Or odabrani_materijal.ToString = "PE" Or odabrani_materijal.ToString = "PEHD" Then

                If odabrani_materijal.ToString = "PE-HD KOR" Then
                    ComboBox1.Text = "VARGON"

                    ComboBox3.Items.Clear()
                    ComboBox3.Items.Add("160")
                    ComboBox3.Items.Add("200")
                    ComboBox3.Items.Add("250")
                    ComboBox3.Items.Add("315")
                    ComboBox3.Items.Add("400")
                    ComboBox3.Items.Add("500")
                    ComboBox3.Items.Add("630")
                    ComboBox3.Items.Add("800")
                    ComboBox3.Items.Add("1000")
                    ComboBox3.Items.Add("1200")

                    ComboBox3.Text = "160"        'promjer cijevi
                    NumericUpDown3.Value = 11      'deb cijevi

                End If

                If odabrani_materijal.ToString = "PP" Then
                    ComboBox1.Text = "PIPELIFE"

                    ComboBox3.Items.Clear()
                    ComboBox3.Items.Add("160")
                    ComboBox3.Items.Add("200")
                    ComboBox3.Items.Add("250")
                    ComboBox3.Items.Add("315")
                    ComboBox3.Items.Add("400")
                    ComboBox3.Items.Add("500")

                    ComboBox3.Text = "160"        'promjer cijevi
                    NumericUpDown3.Value = 6.3D      'deb cijevi

                End If

                If odabrani_materijal.ToString = "PE" Or odabrani_materijal.ToString = "PEHD" Then
                    ComboBox1.Text = "HEPLAST"

                    ComboBox3.Items.Clear()
                    ComboBox3.Items.Add("40")
                    ComboBox3.Items.Add("50")
                    ComboBox3.Items.Add("63")
                    ComboBox3.Items.Add("75")
                    ComboBox3.Items.Add("90")
                    ComboBox3.Items.Add("110")
                    ComboBox3.Items.Add("125")
                    ComboBox3.Items.Add("140")
                    ComboBox3.Items.Add("160")
                    ComboBox3.Items.Add("180")
                    ComboBox3.Items.Add("200")
                    ComboBox3.Items.Add("225")
                    ComboBox3.Items.Add("250")
                    ComboBox3.Items.Add("280")
                    ComboBox3.Items.Add("315")
                    ComboBox3.Items.Add("355")
                    ComboBox3.Items.Add("400")
                    ComboBox3.Items.Add("500")
                    ComboBox3.Items.Add("560")
                    ComboBox3.Items.Add("630")

                    ComboBox3.Text = "90"        'promjer cijevi
                    NumericUpDown3.Value = 3.5D      'deb cijevi
                End If

            Else
                ' Fallback for any material outside the four DN/OD names: ComboBox1 is cleared,
                ' and the sizes run from 160 to 1200 with "160" and 11.
                ComboBox1.Text = ""

                ComboBox3.Items.Clear()
                ComboBox3.Items.Add("160")
                ComboBox3.Items.Add("200")
                ComboBox3.Items.Add("250")
                ComboBox3.Items.Add("315")
                ComboBox3.Items.Add("400")
                ComboBox3.Items.Add("500")
                ComboBox3.Items.Add("630")
                ComboBox3.Items.Add("800")
                ComboBox3.Items.Add("1000")
                ComboBox3.Items.Add("1200")

                ComboBox3.Text = "160"         'promjer cijevi
                NumericUpDown3.Value = 11      'deb cijevi
            End If

        End If

        ' DN/ID catalogue: six recognised names set their own size list and default, with "PE KOR"
        ' and "PP KOR" sharing one. Example: "BC" gives eight sizes from 300 to 1400, default
        ' "300" and NumericUpDown3 65.
        If RadioButton4.Checked = True Then
            'PE/PP korugirana-----------------------------------------------------------------------------------------------
            If odabrani_materijal.ToString = "PE-HD KOR" Or odabrani_materijal.ToString = "PP KOR" Or odabrani_materijal.ToString = "PE KOR" Or odabrani_materijal.ToString = "PVC" Or odabrani_materijal.ToString = "BC" Or odabrani_materijal.ToString = "GRP" Then

                If odabrani_materijal.ToString = "GRP" Then
                    ComboBox1.Text = "HOBAS"

                    ComboBox3.Items.Clear()
                    ComboBox3.Items.Add("150")
                    ComboBox3.Items.Add("200")
                    ComboBox3.Items.Add("250")
                    ComboBox3.Items.Add("300")
                    ComboBox3.Items.Add("350")
                    ComboBox3.Items.Add("400")
                    ComboBox3.Items.Add("450")
                    ComboBox3.Items.Add("500")
                    ComboBox3.Items.Add("550")
                    ComboBox3.Items.Add("600")
                    ComboBox3.Items.Add("650")
                    ComboBox3.Items.Add("700")
                    ComboBox3.Items.Add("750")
                    ComboBox3.Items.Add("800")
                    ComboBox3.Items.Add("860")
                    ComboBox3.Items.Add("900")
                    ComboBox3.Items.Add("960")
                    ComboBox3.Items.Add("1000")
                    ComboBox3.Items.Add("1100")
                    ComboBox3.Items.Add("1200")
                    ComboBox3.Items.Add("1280")
                    ComboBox3.Items.Add("1350")
                    ComboBox3.Items.Add("1400")
                    ComboBox3.Items.Add("1500")
                    ComboBox3.Items.Add("1535")
                    ComboBox3.Items.Add("1600")
                    ComboBox3.Items.Add("1720")
                    ComboBox3.Items.Add("1800")
                    ComboBox3.Items.Add("1940")
                    ComboBox3.Items.Add("2000")
                    ComboBox3.Items.Add("2160")
                    ComboBox3.Items.Add("2200")
                    ComboBox3.Items.Add("2400")
                    ComboBox3.Items.Add("2555")
                    ComboBox3.Items.Add("3000")
                    ComboBox3.Items.Add("3270")
                    ComboBox3.Items.Add("3600")

                    ComboBox3.Text = "150"         'promjer cijevi
                    NumericUpDown3.Value = 6       'deb cijevi
                End If

                If odabrani_materijal.ToString = "PE-HD KOR" Then
                    ComboBox1.Text = "VARGON"

                    ComboBox3.Items.Clear()
                    ComboBox3.Items.Add("250")
                    ComboBox3.Items.Add("300")
                    ComboBox3.Items.Add("400")

                    ComboBox3.Text = "250"         'promjer cijevi
                    NumericUpDown3.Value = 19  'deb cijevi
                End If

                If odabrani_materijal.ToString = "PP KOR" Or odabrani_materijal.ToString = "PE KOR" Then
                    ComboBox1.Text = "HEPLAST"

                    ComboBox3.Items.Clear()
                    ComboBox3.Items.Add("200")
                    ComboBox3.Items.Add("250")
                    ComboBox3.Items.Add("300")
                    ComboBox3.Items.Add("400")
                    ComboBox3.Items.Add("500")
                    ComboBox3.Items.Add("600")
                    ComboBox3.Items.Add("800")
                    ComboBox3.Items.Add("1000")

                    ComboBox3.Text = "200"        'promjer cijevi
                    NumericUpDown3.Value = 12.85D  'deb cijevi

                End If

                If odabrani_materijal.ToString = "PVC" Then
                    ComboBox1.Text = "PIPELIFE"

                    ComboBox3.Items.Clear()
                    ComboBox3.Items.Add("100")
                    ComboBox3.Items.Add("125")
                    ComboBox3.Items.Add("150")
                    ComboBox3.Items.Add("200")
                    ComboBox3.Items.Add("250")
                    ComboBox3.Items.Add("300")
                    ComboBox3.Items.Add("400")
                    ComboBox3.Items.Add("500")

                    ComboBox3.Text = "100"         'promjer cijevi
                    NumericUpDown3.Value = 3.2D 'deb cijevi
                End If

                If odabrani_materijal.ToString = "BC" Then
                    ComboBox1.Text = "SAMOBORKA"

                    ComboBox3.Items.Clear()
                    ComboBox3.Items.Add("300")
                    ComboBox3.Items.Add("400")
                    ComboBox3.Items.Add("500")
                    ComboBox3.Items.Add("600")
                    ComboBox3.Items.Add("800")
                    ComboBox3.Items.Add("1000")
                    ComboBox3.Items.Add("1200")
                    ComboBox3.Items.Add("1400")

                    ComboBox3.Text = "300"         'promjer cijevi
                    NumericUpDown3.Value = 65   'deb cijevi
                End If

            Else
                ' Fallback for unlisted DN/ID materials: ComboBox1 is emptied, and the eight sizes
                ' run from 200 to 1000 with "200" and 12.85.
                ComboBox1.Text = ""

                ComboBox3.Items.Clear()
                ComboBox3.Items.Add("200")
                ComboBox3.Items.Add("250")
                ComboBox3.Items.Add("315")
                ComboBox3.Items.Add("400")
                ComboBox3.Items.Add("500")
                ComboBox3.Items.Add("630")
                ComboBox3.Items.Add("800")
                ComboBox3.Items.Add("1000")

                ComboBox3.Text = "200"         'promjer cijevi
                NumericUpDown3.Value = 12.85D  'deb cijevi
            End If

        End If

        ' Runs whatever the DN radio, even when neither is checked: "GRP" gives NumericUpDown1 16
        ' and every other material gives 8.
        If odabrani_materijal.ToString = "GRP" Then

            NumericUpDown1.Value = 16

        Else

            NumericUpDown1.Value = 8

        End If


    End Sub


End Class
