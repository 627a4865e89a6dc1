' Refills the option controls whenever RadioButton4 or RadioButton5 changes state. Each handler
' reads RadioButton1, RadioButton3 and RadioButton2 to pick which type list goes into ComboBox2
' and which size list goes into ComboBox3. It also sets a fixed, disabled text in ComboBox1 and a
' preset NumericUpDown3 value. Both handlers write to the same ComboBox1–3 and NumericUpDown
' controls, so whichever handler ran last decides what the user sees.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Threading.Thread
Imports System.Management
Imports BrxMgd
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    Private Sub CheckBox4_CheckedChanged(sender As System.Object, e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Runs on every CheckedChanged of RadioButton4, both when it becomes checked and when it
    ''' becomes unchecked, because it never tests RadioButton4.Checked itself.
    ''' </summary>
    Private Sub RadioButton4_CheckedChanged_1(sender As System.Object, e As System.EventArgs) Handles RadioButton4.CheckedChanged


        If RadioButton1.Checked Then
            ' Items are cleared before refilling so repeated toggles do not append duplicate
            ' entries. ComboBox1 is then disabled, so it shows only the fixed text assigned below.
            ComboBox1.Items.Clear()
            ComboBox1.Enabled = False
            NumericUpDown1.Enabled = True
            ComboBox2.Items.Clear()


            ComboBox1.Text = "HEPLAST"
            ComboBox2.Items.Add("BC")
            ComboBox2.Items.Add("GRP")
            ComboBox2.Items.Add("PE-HD KOR")
            ComboBox2.Items.Add("PE KOR")
            ComboBox2.Items.Add("PP KOR")
            ComboBox2.Items.Add("PVC")
            ' The default text is assigned after the items are added, so it matches an existing
            ' entry.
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

        ' The range between NumericUpDown3's Minimum and Maximum must include 12.85, or setting
        ' Value throws ArgumentOutOfRangeException.
        NumericUpDown3.Value = 12.85D




        End If


        ' Loads only two type entries, with the same size list and NumericUpDown3 value as the
        ' RadioButton1 branch. If both radio buttons were checked, this branch would run last and
        ' its lists would win.
        If RadioButton3.Checked Then
            ComboBox1.Items.Clear()
            ComboBox1.Enabled = False
            NumericUpDown1.Enabled = True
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

            NumericUpDown3.Value = 12.85D


        End If
        ' The RadioButton1 test above has already been evaluated, so checking RadioButton1 here
        ' does not refill the lists within this call.
        If RadioButton2.Checked Then
            RadioButton1.Checked = True

        End If

    End Sub

    ''' <summary>
    ''' Follows the same pattern as the RadioButton4 handler, but with a different fixed ComboBox1
    ''' text, sizes 160 to 1200 defaulting to "160", and NumericUpDown3 set to 11.
    ''' </summary>
    Private Sub RadioButton5_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButton5.CheckedChanged
        If RadioButton1.Checked Then
            ComboBox1.Items.Clear()
            ComboBox1.Enabled = False
            NumericUpDown1.Enabled = True
            ComboBox1.Text = "VARGON"

            ComboBox2.Items.Clear()

            ComboBox2.Items.Add("PP")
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
            ' Value 11 must also lie within NumericUpDown3's Minimum–Maximum range, or the
            ' assignment throws.
            NumericUpDown3.Value = 11


        End If


        If RadioButton3.Checked Then
            ComboBox1.Items.Clear()
            ComboBox1.Enabled = False
            NumericUpDown1.Enabled = True
            ComboBox2.Items.Clear()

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
        ' Unlike the other branches, this one does not clear or disable ComboBox1 and does not
        ' change NumericUpDown3. ComboBox1 keeps any items it had and stays editable. It also
        ' enables Label4 and loads the widest size list, 40 to 630, defaulting to "90", which is
        ' one of the added entries.
        If RadioButton2.Checked Then
            ComboBox2.Items.Clear()
            Label4.Enabled = True
            NumericUpDown1.Enabled = True
            ComboBox1.Text = "HEPLAST"

            ComboBox2.Items.Add("PEHD")
            ComboBox2.Items.Add("PE")

            ComboBox2.Text = "PE"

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
            ComboBox3.Text = "90"

        End If


    End Sub


End Class
