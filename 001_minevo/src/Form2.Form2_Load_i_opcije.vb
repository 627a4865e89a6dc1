' Sets up one dialog for two uses, chosen by the shared value INSERTIRANJE_ro: 1 gives the "Ubaci"
' form and 0 gives the "Spremi" settings form. Form2_Load reads shared state that is set before
' the form opens (INSERTIRANJE_ro, identifikator, SUFIX_RO, the G_PODATAK_n_RO strings,
' podatak29_c and podatak30_c). From that state it enables, checks and fills the controls. After
' loading, two handlers keep things in step: CheckBox1 controls whether NumericUpDown1 is enabled,
' and CheckBox2 writes its inverted state into ident_stac_2.
Imports Bricscad.ApplicationServices
Imports BricscadApp = Bricscad.ApplicationServices.Application
Imports BricscadDb = Bricscad.DatabaseServices
Imports BricscadEd = Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.Windows

Partial Public Class Form2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses in this class can bind to their events;
    ''' Form2_Load sets Enabled, Checked and Text on most of them according to the mode.
    ''' </summary>
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents RadioButton2 As RadioButton
    Friend WithEvents RadioButton10 As RadioButton
    Friend WithEvents RadioButton9 As RadioButton
    Friend WithEvents RadioButton8 As RadioButton
    Friend WithEvents RadioButton7 As RadioButton
    Friend WithEvents RadioButton6 As RadioButton
    Friend WithEvents RadioButton5 As RadioButton
    Friend WithEvents RadioButton4 As RadioButton
    Friend WithEvents RadioButton3 As RadioButton
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents ComboBox2 As ComboBox
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents ComboBox5 As ComboBox
    Friend WithEvents ComboBox4 As ComboBox
    Friend WithEvents ComboBox3 As ComboBox
    Friend WithEvents Button1 As Button
    Friend WithEvents ComboBox6 As ComboBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents TextBox3 As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents NumericUpDown1 As NumericUpDown
    Friend WithEvents NumericUpDown2 As NumericUpDown
    Friend WithEvents NumericUpDown3 As NumericUpDown
    Friend WithEvents NumericUpDown5 As NumericUpDown
    Friend WithEvents Button4 As Button
    Friend WithEvents Button5 As Button
    Friend WithEvents NumericUpDown7 As NumericUpDown
    Friend WithEvents NumericUpDown6 As NumericUpDown
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CheckBox3 As CheckBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents RadioButton13 As RadioButton
    Friend WithEvents RadioButton12 As RadioButton
    Friend WithEvents RadioButton11 As RadioButton
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents RadioButton16 As RadioButton
    Friend WithEvents RadioButton15 As RadioButton
    Friend WithEvents RadioButton14 As RadioButton
    Friend WithEvents CheckBox5 As CheckBox
    Friend WithEvents RadioButton17 As RadioButton

    ''' <summary>
    ''' Copies CheckBox1's state into NumericUpDown1.Enabled. It runs only when the checked state
    ''' actually changes, and that includes changes made from code in Form2_Load. Assigning the
    ''' value a box already has leaves NumericUpDown1 as it was.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged

        If CheckBox1.Checked = True Then
            NumericUpDown1.Enabled = True
        Else
            NumericUpDown1.Enabled = False
        End If

    End Sub

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Cleared on every load, so no count from an earlier showing of the form remains.
        iden_promjena_koljeno_broj = 0

        ' Zero counts as unset, and the shared SUFIX_RO itself is rewritten to 1 before the
        ' spinner shows it. NumericUpDown.Value throws ArgumentOutOfRangeException for a number
        ' outside the control's Minimum to Maximum range.
        If SUFIX_RO = 0 Then
            SUFIX_RO = 1
        End If
        NumericUpDown1.Value = SUFIX_RO
        ' The blocks below set CheckBox2 again for 0 and 1, so this test decides the result only
        ' for other values. For those values no later block runs, and the caption and button text
        ' stay unchanged.
        If INSERTIRANJE_ro = 0 Then
            CheckBox2.Enabled = False
        Else
            CheckBox2.Enabled = True
        End If

        ' Insertion mode: locks the fields used only by settings mode (CheckBox5,
        ' NumericUpDown2/3/5, Button4/5, GroupBox5/6) and enables the RO data fields.
        If INSERTIRANJE_ro = 1 Then

            CheckBox5.Checked = False
            CheckBox5.Enabled = False
            Label20.Enabled = False
            Label14.Enabled = False

            NumericUpDown5.Enabled = False
            NumericUpDown3.Enabled = False
            NumericUpDown2.Enabled = False

            Me.Text = "Ubacivanje RO-a [ElneVo]"

            Button1.Text = "Ubaci"

            Button4.Enabled = False
            Button5.Enabled = False
            ' Touches a checkbox on another form object, so frm_insro must already exist whenever
            ' this form loads with INSERTIRANJE_ro = 1.
            frm_insro.CheckBox1.Enabled = True

            GroupBox5.Enabled = False
            GroupBox6.Enabled = False

            RadioButton14.Enabled = False
            RadioButton15.Enabled = False
            RadioButton16.Enabled = False

            Label9.Enabled = False
            TextBox1.Enabled = False
            ' Resets the choice to RadioButton15; only settings mode later picks another option
            ' from the parsed code.
            RadioButton15.Checked = True

            RadioButton1.Enabled = True
            RadioButton2.Enabled = True
            GroupBox2.Enabled = True
            GroupBox4.Enabled = True
            GroupBox3.Enabled = True
            Label10.Enabled = True
            TextBox3.Enabled = True
            CheckBox1.Enabled = True
            NumericUpDown1.Enabled = True

            CheckBox2.Enabled = True
            CheckBox3.Checked = True
            CheckBox3.Enabled = True

            ' In this block this overrides the unconditional enable just above, so NumericUpDown1
            ' ends enabled only when G_PODATAK_1_RO is exactly "1".
            If G_PODATAK_1_RO = "1" Then
                NumericUpDown1.Enabled = True
            Else
                NumericUpDown1.Enabled = False
            End If

        End If
        ' Runs after the block above with the same mode, so it refills the fields from the
        ' G_PODATAK strings and then reapplies the enable pattern on top of what that block set.
        If INSERTIRANJE_ro = 1 And identifikator = 1 Then 'samo kod "promjena ro"


            ' The G_PODATAK fields map by position: 0 goes to TextBox3, 1 to CheckBox1, and 2 to
            ' RadioButton1 when "0" and to RadioButton2 for any other string.
            TextBox3.Text = G_PODATAK_0_RO
            If G_PODATAK_1_RO = "1" Then
                CheckBox1.Checked = True
            Else
                CheckBox1.Checked = False
            End If

            If G_PODATAK_2_RO = "0" Then
                RadioButton1.Checked = True
            Else
                RadioButton2.Checked = True
            End If
            ' Codes "0" to "7" map to RadioButton3 to RadioButton10 in order; for example "5"
            ' checks RadioButton8. Any other string checks none, so the existing selection stays.
            If G_PODATAK_3_RO = "0" Then
                RadioButton3.Checked = True
            End If
            If G_PODATAK_3_RO = "1" Then
                RadioButton4.Checked = True
            End If
            If G_PODATAK_3_RO = "2" Then
                RadioButton5.Checked = True
            End If
            If G_PODATAK_3_RO = "3" Then
                RadioButton6.Checked = True
            End If
            If G_PODATAK_3_RO = "4" Then
                RadioButton7.Checked = True
            End If
            If G_PODATAK_3_RO = "5" Then
                RadioButton8.Checked = True
            End If
            If G_PODATAK_3_RO = "6" Then
                RadioButton9.Checked = True
            End If
            If G_PODATAK_3_RO = "7" Then
                RadioButton10.Checked = True
            End If



            ' CInt throws InvalidCastException on a non-numeric string. A number outside the
            ' spinner's range then throws on assignment to Value.
            NumericUpDown6.Value = CInt(G_PODATAK_4_RO)
            NumericUpDown7.Value = CInt(G_PODATAK_5_RO)
            ComboBox1.Text = G_PODATAK_6_RO
            ComboBox2.Text = G_PODATAK_7_RO
            ComboBox3.Text = G_PODATAK_8_RO
            ComboBox4.Text = G_PODATAK_9_RO
            ComboBox5.Text = G_PODATAK_10_RO
            ComboBox6.Text = G_PODATAK_11_RO
            ' "#" is turned into an empty field only for ComboBox1 and ComboBox3; the other combo
            ' boxes show "#" as given.
            If ComboBox1.Text = "#" Then
                ComboBox1.Text = ""
            End If
            If ComboBox3.Text = "#" Then
                ComboBox3.Text = ""
            End If
            ' These three spinners are zeroed and disabled in this mode, so any value they held
            ' earlier is not kept.
            NumericUpDown2.Value = 0
            NumericUpDown3.Value = 0
            NumericUpDown5.Value = 0


            GroupBox5.Enabled = False
            GroupBox6.Enabled = False

            RadioButton14.Enabled = False
            RadioButton15.Enabled = False
            RadioButton16.Enabled = False

            Label9.Enabled = False
            TextBox1.Enabled = False
            RadioButton15.Checked = True

            RadioButton1.Enabled = True
            RadioButton2.Enabled = True
            GroupBox2.Enabled = True
            GroupBox4.Enabled = True
            GroupBox3.Enabled = True
            Label10.Enabled = True
            TextBox3.Enabled = True
            CheckBox1.Enabled = True


            ' Comes after CheckBox1.Checked is assigned above, so NumericUpDown1 ends enabled
            ' whatever G_PODATAK_1_RO was, even if the CheckedChanged handler has just disabled
            ' it.
            NumericUpDown1.Enabled = True
            CheckBox2.Enabled = True
            CheckBox3.Checked = True
            ' Here CheckBox3 is checked and locked, unlike the insertion-only path above, where it
            ' is checked but left editable.
            CheckBox3.Enabled = False

        End If

        ' Settings mode: unlocks the spinners and buttons that insertion mode disables. The rest
        ' depends on whether podatak30_c carries a semicolon-separated code.
        If INSERTIRANJE_ro = 0 Then


            Label20.Enabled = True
            Label14.Enabled = True

            CheckBox2.Enabled = False
            CheckBox1.Checked = False
            NumericUpDown5.Enabled = True
            NumericUpDown3.Enabled = True
            NumericUpDown2.Enabled = True
            Button4.Enabled = True
            Button5.Enabled = True
            Me.Text = "Postavke objekta [ElneVo]"


            Button1.Text = "Spremi"
            ' Keeps the raw, unparsed string in the shared value for use outside this method.
            iden_promjena_koljeno_str = podatak30_c
            ' InStr is 1-based and returns 0 when no semicolon is found. A string like that is
            ' handled as a plain object, and CheckBox5 is ticked only when podatak29_c equals "S".
            If InStr(1, podatak30_c, ";") = 0 Then
                CheckBox5.Enabled = True
                If podatak29_c = "S" Then
                    CheckBox5.Checked = True
                Else
                    CheckBox5.Checked = False
                End If
                RadioButton11.Checked = True
                GroupBox5.Enabled = True
                GroupBox6.Enabled = False

                RadioButton14.Enabled = False
                RadioButton15.Enabled = False
                RadioButton16.Enabled = False

                Label9.Enabled = False
                TextBox1.Enabled = False
                RadioButton15.Checked = True

                RadioButton1.Enabled = True
                RadioButton2.Enabled = True
                GroupBox2.Enabled = True
                GroupBox4.Enabled = True
                GroupBox3.Enabled = True
                Label10.Enabled = True
                TextBox3.Enabled = True
                CheckBox1.Enabled = True
                NumericUpDown1.Enabled = True

                ' In the plain case CheckBox3 starts unchecked but editable, while every coded
                ' case below forces it checked and locked.
                CheckBox3.Checked = False
                CheckBox3.Enabled = True
            Else
                'prvo dissasembly
                CheckBox5.Enabled = False
                CheckBox5.Checked = False

                ' The fields are kind;code;text. For example, "KOLJENO;2;abc" gives the parts
                ' "KOLJENO", "2" and "abc", which checks RadioButton12 and RadioButton15 and puts
                ' "abc" in TextBox1. At least three fields are needed, or reading index 2 throws
                ' IndexOutOfRangeException. A first field other than the three names below leaves
                ' only CheckBox5 changed.
                Dim dissasembly() As String = podatak30_c.Split(";")
                ' The code field selects RadioButton14 for "1", 15 for "2" and 16 for "3"; any
                ' other value keeps the default 15. GroupBox3, GroupBox4 and the NumericUpDown1
                ' controls are locked in all coded cases.
                If dissasembly(0) = "KOLJENO" Then

                    GroupBox5.Enabled = True
                    RadioButton12.Checked = True
                    GroupBox6.Enabled = True

                    RadioButton14.Enabled = True
                    RadioButton15.Enabled = True
                    RadioButton16.Enabled = True

                    Label9.Enabled = True
                    TextBox1.Enabled = True
                    TextBox1.Text = dissasembly(2)
                    RadioButton15.Checked = True
                    If dissasembly(1) = "1" Then RadioButton14.Checked = True
                    If dissasembly(1) = "2" Then RadioButton15.Checked = True
                    If dissasembly(1) = "3" Then RadioButton16.Checked = True
                    RadioButton1.Enabled = True
                    RadioButton2.Enabled = True
                    GroupBox2.Enabled = True
                    GroupBox4.Enabled = False
                    GroupBox3.Enabled = False
                    CheckBox1.Enabled = False
                    NumericUpDown1.Enabled = False
                    CheckBox3.Checked = True
                    CheckBox3.Enabled = False
                End If
                ' Same layout as the KOLJENO case, but only RadioButton15 is enabled. A code of
                ' "1" or "3" still checks the disabled RadioButton14 or RadioButton16.
                If dissasembly(0) = "RACVA" Then

                    GroupBox5.Enabled = True
                    RadioButton13.Checked = True
                    GroupBox6.Enabled = True

                    RadioButton14.Enabled = False
                    RadioButton15.Enabled = True
                    RadioButton16.Enabled = False

                    Label9.Enabled = True
                    TextBox1.Enabled = True
                    TextBox1.Text = dissasembly(2)
                    RadioButton15.Checked = True
                    If dissasembly(1) = "1" Then RadioButton14.Checked = True
                    If dissasembly(1) = "2" Then RadioButton15.Checked = True
                    If dissasembly(1) = "3" Then RadioButton16.Checked = True
                    RadioButton1.Enabled = True
                    RadioButton2.Enabled = True
                    GroupBox2.Enabled = True
                    GroupBox4.Enabled = False
                    GroupBox3.Enabled = False
                    CheckBox1.Enabled = False
                    NumericUpDown1.Enabled = False
                    CheckBox3.Checked = True
                    CheckBox3.Enabled = False
                End If

                ' GroupBox6 and all three code options are disabled here, yet TextBox1 is enabled
                ' and filled from the third field.
                If dissasembly(0) = "CVOR" Then

                    GroupBox5.Enabled = True
                    RadioButton17.Checked = True
                    GroupBox6.Enabled = False

                    RadioButton14.Enabled = False
                    RadioButton15.Enabled = False
                    RadioButton16.Enabled = False

                    Label9.Enabled = True
                    TextBox1.Enabled = True
                    TextBox1.Text = dissasembly(2)
                    RadioButton15.Checked = True
                    If dissasembly(1) = "1" Then RadioButton14.Checked = True
                    If dissasembly(1) = "2" Then RadioButton15.Checked = True
                    If dissasembly(1) = "3" Then RadioButton16.Checked = True
                    RadioButton1.Enabled = True
                    RadioButton2.Enabled = True
                    GroupBox2.Enabled = True
                    GroupBox4.Enabled = False
                    GroupBox3.Enabled = False
                    CheckBox1.Enabled = False
                    NumericUpDown1.Enabled = False
                    CheckBox3.Checked = True
                    CheckBox3.Enabled = False
                End If
            End If


        End If


    End Sub

    Private Sub GroupBox1_Enter(sender As Object, e As EventArgs) Handles GroupBox1.Enter

    End Sub

    Private Sub GroupBox2_Enter(sender As Object, e As EventArgs) Handles GroupBox2.Enter

    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click

    End Sub

    Private Sub NumericUpDown7_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown7.ValueChanged

    End Sub

    Private Sub NumericUpDown6_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown6.ValueChanged

    End Sub

    Private Sub Label12_Click(sender As Object, e As EventArgs) Handles Label12.Click

    End Sub

    Private Sub Label8_Click(sender As Object, e As EventArgs) Handles Label8.Click

    End Sub

    Private Sub ComboBox4_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox4.SelectedIndexChanged

    End Sub

    Private Sub ComboBox5_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox5.SelectedIndexChanged

    End Sub

    Private Sub ComboBox6_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox6.SelectedIndexChanged

    End Sub

    Private Sub Label11_Click(sender As Object, e As EventArgs) Handles Label11.Click

    End Sub

    Private Sub Label7_Click(sender As Object, e As EventArgs) Handles Label7.Click

    End Sub

    Private Sub Label6_Click(sender As Object, e As EventArgs) Handles Label6.Click

    End Sub

    Private Sub Label5_Click(sender As Object, e As EventArgs) Handles Label5.Click

    End Sub

    Private Sub ComboBox3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox3.SelectedIndexChanged

    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox2.SelectedIndexChanged

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged

    End Sub

    Private Sub Label4_Click(sender As Object, e As EventArgs) Handles Label4.Click

    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click

    End Sub

    Private Sub GroupBox3_Enter(sender As Object, e As EventArgs) Handles GroupBox3.Enter

    End Sub

    Private Sub GroupBox4_Enter(sender As Object, e As EventArgs) Handles GroupBox4.Enter

    End Sub

    Private Sub NumericUpDown5_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown5.ValueChanged

    End Sub


    ''' <summary>
    ''' The stored value is the inverse of the box: checked gives 0 and unchecked gives 1. The
    ''' handler runs only on a change, and Form2_Load never assigns CheckBox2.Checked. So
    ''' ident_stac_2 keeps its earlier value until the user toggles the box, which settings mode
    ''' prevents by disabling it.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged

        If CheckBox2.Checked = True Then
            ident_stac_2 = 0
        Else
            ident_stac_2 = 1
        End If

    End Sub
End Class
