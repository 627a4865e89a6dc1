' Handles Button1 on a form that either adds a new shaft to the active drawing or edits an
' existing one, turning the form's controls into 31 ordered strings. The global INSERTIRANJE_ro
' picks the path. With 1, the strings are normalized and passed to ro, and the G_PODATAK globals
' record the raw control state. With 0, the checked shape, size and type string are compared with
' spec_tip_ro, spec_broj_ro, spec_x_ro, spec_y_ro and iden_promjena_koljeno_str: if all match, the
' entity at Specifikacija_id gets new extended data in place; otherwise ro_zamjeni is called with
' tocka1, rotacija1 and the podatakN_c values, and the old entity is erased. Both edit outcomes
' then run the same helpers keyed by the shaft's time-date string, call ESSULT14, and reset the
' controls.
Imports Bricscad.Windows
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Math
Imports Teigha.Colors
Imports Teigha.GraphicsInterface
Imports Teigha.GraphicsSystem
Imports Newtonsoft.Json

Partial Public Class Form2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks run before the form is hidden, so a rejected input leaves the form open with the
    ''' user's entries intact. Every later step reads the controls and module-level values directly,
    ''' so they must still hold the user's choices when this runs.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' One string per extended-data slot, 31 in all, declared in slot order. The same order is
        ' used for the XData array in the in-place branch and for the arguments to ro and
        ' ro_zamjeni, so any new field must go into the same position everywhere.
        Dim registered_app_name_ro, timedate_red_RO, naziv_okna_RO, promjer_okna_RO, dubina_okna_RO, broj_okna_RO, visina_HA_RO, visina_kote_sag_RO, kota_dna_RO, Novok_dubina_RO, a_kruti_otvor_RO, dno_rubnjaka_RO, dno_kan_RO, tip_grla_RO, tip_slivnokraka_RO, tip_vodno_zatvorenog_sustava_RO, broj_spojeva_RO, tip_okna_RO, shema_RO, vrsta_RO, kote_zemlje_RO, kruna_poklopca_RO, poklopac_RO, konusna_rampa_RO, visina_konusne_rampe_RO, visina_poklopca_RO, prsten_RO, visina_prstena_RO, tip_konure_ro_RO, tip_usjeka_ro_RO, kota_dn_usjeka_ro_RO As String

        ' The three parts of the type string: a type word, a row number from "1" to "3", and the
        ' TextBox1 text. They start empty, so a part whose button is not checked adds nothing
        ' between the separators.
        Dim tip_sagrade As String = ""
        Dim tip_sagrade_red_broj As String = ""
        Dim tip_sagrade_kote As String = ""

        ' Holds the freshly built type string. It is used only to test whether it differs from
        ' iden_promjena_koljeno_str, which decides between in-place update and replacement.
        Dim _Xdata As String

        Dim presjek_ro As String
        Dim rubniak_ro As String
        Dim dno_ro As String
        Dim oblik_ro As String
        ' dno_ro, rubniak_ro and presjek_ro start empty. When no size button is checked they stay
        ' empty, and the normalization later turns the slot-11 and slot-12 copies into "0".
        dno_ro = ""
        rubniak_ro = ""
        presjek_ro = ""
        ' "OKRUGLO" is the default shape word, so if neither RadioButton1 nor RadioButton2 is
        ' checked, slot 17 is written as "OKRUGLO".
        oblik_ro = "OKRUGLO"
        ' From here on, any statement that raises an error is skipped and execution continues with
        ' the next line. A failed database call or a failed conversion therefore does not stop the
        ' handler: later steps run with whatever values were set before the failure. The edit
        ' paths stop only when the existing shaft cannot be opened or replaced.
        On Error Resume Next

        ' While TextBox1 is enabled, its text must be non-empty and contain no ";". The edit path
        ' joins it with ";" into a three-part string, so an embedded ";" would add a fourth part:
        ' "160;200" would give "KOLJENO;2;160;200".
        If TextBox1.Enabled = True Then
            If TextBox1.Text = "" Then
                MsgBox("Upisite dimenziju koljena ili racve!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                Exit Sub
            Else
                If InStr(1, TextBox1.Text, ";", CompareMethod.Binary) = 0 Then
                Else
                    MsgBox("Neispravna dimenzija koljena ili racve!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                    Exit Sub
                End If
            End If
        End If

        ' In insert mode the TextBox3 text may be empty only when CheckBox1 is checked. The slot-5
        ' value is then TextBox3 plus the NumericUpDown1 value, so an empty box and a value of 7
        ' still give "7".
        If INSERTIRANJE_ro = 1 Then
            If TextBox3.Text = "" And Not CheckBox1.Checked Then
                MsgBox("Upisite naziv okna!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                Exit Sub
            End If
        End If


        ' In edit mode TextBox3 is always required, whether or not CheckBox1 is checked.
        If INSERTIRANJE_ro = 0 Then
            If TextBox3.Text = "" Then
                MsgBox("Upisite naziv okna!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                Exit Sub
            End If
        End If


        ' Reached only after every check above has passed; each early Exit Sub before this point
        ' leaves the form visible.
        Me.Hide()

        ' Decision flag for the edit path: 1 means replace the entity, 0 means rewrite its
        ' extended data in place. It is reset at the start of each edit.
        Dim inicijalizacija As Integer
        ' Assigned from RadioButton11 and passed to promjeni_vidljivost_tdi.
        Dim prikazi_kote_variabla As Boolean
        Dim doc1 As Document
        Dim db1 As Database

        Dim grupa_odvodnja As BlockTable

        Dim ent As DBObject
        Dim ResBuf As ResultBuffer

        Dim resbuff_kote As ResultBuffer
        Dim RegTable As RegAppTable
        Dim RegApp_kote As RegAppTable
        Dim val1() As TypedValue
        Dim RegAppRec_kote As RegAppTableRecord
        Dim Splitted1() As String
        Dim teken1 As Integer
        Dim RegAppRec1 As RegAppTableRecord
        Dim grupa2 As BlockTable
        Dim doc2 As Document
        Dim db2 As Database

        Dim Splitted2 As String()
        Dim teken2 As Integer

        ' Insert path. The same shape, size and slot derivations are repeated in both edit
        ' branches. Any change to a size table, default or normalization rule here must be copied
        ' there too, or new and edited shafts will store different strings for the same choice.
        If INSERTIRANJE_ro = 1 Then

            ' Slot 17 takes "CETVRTASTO" for RadioButton1 and "OKRUGLO" for RadioButton2. The
            ' shape code stored in G_PODATAK_2_RO below follows the same buttons.
            If RadioButton1.Checked = True Then 'ovaj sam dodao
                oblik_ro = "CETVRTASTO"
            End If
            If RadioButton2.Checked = True Then
                oblik_ro = "OKRUGLO"
            End If

            ' dno_ro is the caption of the checked size button. For the custom size
            ' (RadioButton10) it is NumericUpDown6 alone when NumericUpDown7 is disabled, and both
            ' values joined by "x" otherwise, so 120 and 80 give "120x80".
            If RadioButton3.Checked = True Then
                dno_ro = (RadioButton3).Text
            End If
            If RadioButton4.Checked = True Then
                dno_ro = (RadioButton4).Text
            End If
            If RadioButton5.Checked = True Then
                dno_ro = (RadioButton5).Text
            End If
            If RadioButton6.Checked = True Then
                dno_ro = (RadioButton6).Text
            End If
            If RadioButton7.Checked = True Then
                dno_ro = (RadioButton7).Text
            End If
            If RadioButton8.Checked = True Then
                dno_ro = (RadioButton8).Text
            End If
            If RadioButton9.Checked = True Then
                dno_ro = (RadioButton9).Text
            End If
            If RadioButton10.Checked = True Then
                If NumericUpDown7.Enabled = False Then
                    dno_ro = NumericUpDown6.Text

                Else
                    dno_ro = NumericUpDown6.Value.ToString & "x" & NumericUpDown7.Value.ToString
                End If

            End If

            ' For RadioButton2, rubniak_ro is the caption of the checked size button, or
            ' NumericUpDown6 for the custom size. presjek_ro is emptied, so slot 12 ends up "0"
            ' after normalization.
            If RadioButton2.Checked = True Then
                If RadioButton3.Checked = True Then
                    rubniak_ro = (RadioButton3).Text
                End If
                If RadioButton4.Checked = True Then
                    rubniak_ro = (RadioButton4).Text
                End If
                If RadioButton5.Checked = True Then
                    rubniak_ro = (RadioButton5).Text
                End If
                If RadioButton6.Checked = True Then
                    rubniak_ro = (RadioButton6).Text
                End If
                If RadioButton7.Checked = True Then
                    rubniak_ro = (RadioButton7).Text
                End If
                If RadioButton8.Checked = True Then
                    rubniak_ro = (RadioButton8).Text
                End If
                If RadioButton9.Checked = True Then
                    rubniak_ro = (RadioButton9).Text
                End If
                If RadioButton10.Checked = True Then
                    rubniak_ro = NumericUpDown6.Value.ToString
                End If
                presjek_ro = ""
            End If

            ' For RadioButton1, each preset maps to a fixed rubniak_ro/presjek_ro pair that steps
            ' up alternately: RadioButton3 gives 60/60, RadioButton4 80/60, RadioButton5 80/80,
            ' RadioButton6 100/80, and so on up to 120/120 for RadioButton9. The custom size takes
            ' the two spinners as they are.
            If RadioButton1.Checked = True Then
                If RadioButton3.Checked = True Then
                    rubniak_ro = "60"
                    presjek_ro = "60"
                End If
                If RadioButton4.Checked = True Then
                    rubniak_ro = "80"
                    presjek_ro = "60"
                End If
                If RadioButton5.Checked = True Then
                    rubniak_ro = "80"
                    presjek_ro = "80"
                End If
                If RadioButton6.Checked = True Then
                    rubniak_ro = "100"
                    presjek_ro = "80"
                End If
                If RadioButton7.Checked = True Then
                    rubniak_ro = "100"
                    presjek_ro = "100"
                End If
                If RadioButton8.Checked = True Then
                    rubniak_ro = "120"
                    presjek_ro = "100"
                End If
                If RadioButton9.Checked = True Then
                    rubniak_ro = "120"
                    presjek_ro = "120"
                End If
                If RadioButton10.Checked = True Then
                    rubniak_ro = NumericUpDown6.Value.ToString
                    presjek_ro = NumericUpDown7.Value.ToString
                End If
            End If

            ' Slot 0 is the fixed application name. Slot 1 is a new key made of "R" followed by
            ' the result of Timedate(). Both edit branches reuse the stored
            ' timedate_specifikacija_public instead, so the key set here never changes on later
            ' edits.
            registered_app_name_ro = "ESScad"
            timedate_red_RO = "R" & Timedate()
            naziv_okna_RO = "REVIZIJSKO OKNO"
            ' ComboBox2 feeds slot 3 and ComboBox1 feeds slot 4. G_PODATAK_6_RO and G_PODATAK_7_RO
            ' below store the same two texts in the opposite order.
            promjer_okna_RO = ComboBox2.Text
            dubina_okna_RO = ComboBox1.Text

            ' With CheckBox1 checked, the NumericUpDown1 value is appended with no separator: "RO"
            ' and 12 give "RO12".
            If CheckBox1.Checked = False Then
                broj_okna_RO = TextBox3.Text
            Else
                broj_okna_RO = TextBox3.Text & NumericUpDown1.Value.ToString
            End If

            ' NumericUpDown values go through Decimal.ToString, so the text depends on the current
            ' culture and the spinner's decimal places. That is why the zero checks below accept
            ' both "0,00" and "0.00".
            visina_HA_RO = NumericUpDown2.Value.ToString
            visina_kote_sag_RO = NumericUpDown3.Value.ToString

            ' Inside this branch INSERTIRANJE_ro is 1, so the test below never holds and slot 8 is
            ' always "0" for a new shaft.
            kota_dna_RO = "0"
            If INSERTIRANJE_ro = 0 Then
                kota_dna_RO = podatak8_c
            End If
            Novok_dubina_RO = NumericUpDown5.Value.ToString
            ' Fixed values for a new shaft: "#" for slots 10, 19, 20, 21 and 22, and "0" for slots
            ' 23 to 30. These are the same markers the normalization produces for empty fields.
            a_kruti_otvor_RO = "#"
            dno_rubnjaka_RO = rubniak_ro
            dno_kan_RO = presjek_ro
            tip_grla_RO = ComboBox4.Text
            tip_slivnokraka_RO = ComboBox6.Text
            tip_vodno_zatvorenog_sustava_RO = ComboBox5.Text
            broj_spojeva_RO = ComboBox3.Text
            tip_okna_RO = oblik_ro
            ' Slot 18 comes from the global ESS_SIT for a new shaft. Both edit paths take it from
            ' the stored podatak18_c instead.
            shema_RO = ESS_SIT
            vrsta_RO = "#"

            kote_zemlje_RO = "#"
            kruna_poklopca_RO = "#"
            poklopac_RO = "#"
            konusna_rampa_RO = "0"
            visina_konusne_rampe_RO = "0"
            visina_poklopca_RO = "0"
            prsten_RO = "0"
            visina_prstena_RO = "0"
            tip_konure_ro_RO = "0"
            tip_usjeka_ro_RO = "0"
            kota_dn_usjeka_ro_RO = "0"


            ' Empty text slots become "#". Empty or zero numeric slots become "0", covering both
            ' decimal separators. Together with the fixed values above, this means no slot in this
            ' branch is passed as an empty string.
            If naziv_okna_RO = "" Then
                naziv_okna_RO = "#"
            End If
            If promjer_okna_RO = "" Then
                promjer_okna_RO = "#"
            End If
            If dubina_okna_RO = "" Then
                dubina_okna_RO = "#"
            End If
            If broj_okna_RO = "" Then
                broj_okna_RO = "#"
            End If
            ' The comparison is exact text, so a zero written with another number of decimals,
            ' such as "0,0", is kept as it is.
            If visina_HA_RO = "" Or visina_HA_RO = "0,00" Or visina_HA_RO = "0.00" Then
                visina_HA_RO = "0"
            End If
            If visina_kote_sag_RO = "" Or visina_kote_sag_RO = "0,00" Or visina_kote_sag_RO = "0.00" Then
                visina_kote_sag_RO = "0"
            End If
            If kota_dna_RO = "" Or kota_dna_RO = "0,00" Or kota_dna_RO = "0.00" Then
                kota_dna_RO = "0"
            End If
            If Novok_dubina_RO = "" Or Novok_dubina_RO = "0,00" Or Novok_dubina_RO = "0.00" Then
                Novok_dubina_RO = "0"
            End If
            If a_kruti_otvor_RO = "" Or a_kruti_otvor_RO = "0,00" Or a_kruti_otvor_RO = "0.00" Then
                a_kruti_otvor_RO = "0"
            End If
            If dno_rubnjaka_RO = "" Then
                dno_rubnjaka_RO = "0"
            End If
            If dno_kan_RO = "" Then
                dno_kan_RO = "0"
            End If
            If tip_grla_RO = "" Then
                tip_grla_RO = "#"
            End If
            If tip_slivnokraka_RO = "" Then
                tip_slivnokraka_RO = "#"
            End If
            If tip_vodno_zatvorenog_sustava_RO = "" Then
                tip_vodno_zatvorenog_sustava_RO = "#"
            End If
            If broj_spojeva_RO = "" Then
                broj_spojeva_RO = "#"
            End If
            If tip_okna_RO = "" Then
                tip_okna_RO = "#"
            End If
            If shema_RO = "" Then
                shema_RO = "#"
            End If
            If vrsta_RO = "" Then
                vrsta_RO = "#"
            End If
            If kote_zemlje_RO = "" Then
                kote_zemlje_RO = "#"
            End If
            If kruna_poklopca_RO = "" Then
                kruna_poklopca_RO = "#"
            End If
            If poklopac_RO = "" Then
                poklopac_RO = "#"
            End If
            ' This must come after the normalization, which first reduces "0.00" to "0". A zero in
            ' slot 6 then falls back to slot 7: NumericUpDown2 at 0.00 and NumericUpDown3 at 1.25
            ' put "1.25" in both slots (with "." as the separator).
            If visina_HA_RO = "0" Then
                visina_HA_RO = visina_kote_sag_RO
            End If

            ' The G_PODATAK globals hold the raw form state rather than slot strings: the TextBox3
            ' text without the counter, "1" or "0" for CheckBox1, "0" for RadioButton1 or "1"
            ' otherwise, and a size index.
            G_PODATAK_0_RO = TextBox3.Text
            If CheckBox1.Checked = True Then
                G_PODATAK_1_RO = "1"
            Else
                G_PODATAK_1_RO = "0"
            End If
            If RadioButton1.Checked = True Then 'ovaj sam dodao
                G_PODATAK_2_RO = "0"
            Else
                G_PODATAK_2_RO = "1"
            End If

            ' Size index: RadioButton3 to RadioButton10 map to "0" to "7". The edit path uses the
            ' same numbering when comparing with spec_broj_ro, just as the "0"/"1" shape code
            ' matches spec_tip_ro there.
            If RadioButton3.Checked = True Then
                G_PODATAK_3_RO = "0"
            End If
            If RadioButton4.Checked = True Then
                G_PODATAK_3_RO = "1"
            End If
            If RadioButton5.Checked = True Then
                G_PODATAK_3_RO = "2"
            End If
            If RadioButton6.Checked = True Then
                G_PODATAK_3_RO = "3"
            End If
            If RadioButton7.Checked = True Then
                G_PODATAK_3_RO = "4"
            End If
            If RadioButton8.Checked = True Then
                G_PODATAK_3_RO = "5"
            End If
            If RadioButton9.Checked = True Then
                G_PODATAK_3_RO = "6"
            End If
            If RadioButton10.Checked = True Then
                G_PODATAK_3_RO = "7"
            End If

            ' Both custom-size spinners and all six combo box texts are stored whether or not this
            ' shaft's size or fields used them.
            G_PODATAK_4_RO = NumericUpDown6.Value.ToString
            G_PODATAK_5_RO = NumericUpDown7.Value.ToString
            G_PODATAK_6_RO = ComboBox1.Text
            G_PODATAK_7_RO = ComboBox2.Text
            G_PODATAK_8_RO = ComboBox3.Text
            G_PODATAK_9_RO = ComboBox4.Text
            G_PODATAK_10_RO = ComboBox5.Text
            G_PODATAK_11_RO = ComboBox6.Text

            ' All 31 normalized slot strings are passed to ro in slot order.
            ro(registered_app_name_ro, timedate_red_RO, naziv_okna_RO, promjer_okna_RO, dubina_okna_RO, broj_okna_RO, visina_HA_RO, visina_kote_sag_RO, kota_dna_RO, Novok_dubina_RO, a_kruti_otvor_RO, dno_rubnjaka_RO, dno_kan_RO, tip_grla_RO, tip_slivnokraka_RO, tip_vodno_zatvorenog_sustava_RO, broj_spojeva_RO, tip_okna_RO, shema_RO, vrsta_RO, kote_zemlje_RO, kruna_poklopca_RO, poklopac_RO, konusna_rampa_RO, visina_konusne_rampe_RO, visina_poklopca_RO, prsten_RO, visina_prstena_RO, tip_konure_ro_RO, tip_usjeka_ro_RO, kota_dn_usjeka_ro_RO)
        End If

        ' Edit path. It first calls promjeni_vidljivost_tdi with the stored key, the stored layer
        ' and whether RadioButton11 is checked. It then decides whether the existing entity can
        ' keep its geometry.
        If INSERTIRANJE_ro = 0 Then

            prikazi_kote_variabla = True

            If RadioButton11.Checked = True Then
                prikazi_kote_variabla = True
            Else
                prikazi_kote_variabla = False
            End If

            promjeni_vidljivost_tdi(timedate_specifikacija_public, prikazi_kote_variabla, layer_specifikacija_public)

            ' inicijalizacija starts at 1 and drops to 0 only when the checked shape and size
            ' match spec_tip_ro and spec_broj_ro. For example, stored 0 and 3 with RadioButton1
            ' and RadioButton6 checked gives 0; checking RadioButton7 instead leaves it at 1.
            inicijalizacija = 1

            If RadioButton1.Checked = True Then 'ovaj sam dodao

                If RadioButton3.Checked = True Then
                    If spec_tip_ro = 0 And spec_broj_ro = 0 Then
                        inicijalizacija = 0
                    End If
                End If
                If RadioButton4.Checked = True Then
                    If spec_tip_ro = 0 And spec_broj_ro = 1 Then
                        inicijalizacija = 0
                    End If
                End If
                If RadioButton5.Checked = True Then
                    If spec_tip_ro = 0 And spec_broj_ro = 2 Then
                        inicijalizacija = 0
                    End If
                End If
                If RadioButton6.Checked = True Then
                    If spec_tip_ro = 0 And spec_broj_ro = 3 Then
                        inicijalizacija = 0
                    End If
                End If
                If RadioButton7.Checked = True Then
                    If spec_tip_ro = 0 And spec_broj_ro = 4 Then
                        inicijalizacija = 0
                    End If
                End If
                If RadioButton8.Checked = True Then
                    If spec_tip_ro = 0 And spec_broj_ro = 5 Then
                        inicijalizacija = 0
                    End If
                End If
                If RadioButton9.Checked = True Then
                    If spec_tip_ro = 0 And spec_broj_ro = 6 Then
                        inicijalizacija = 0
                    End If
                End If
                ' For RadioButton1 with the custom size, both spinner texts must also equal
                ' spec_x_ro and spec_y_ro. These are text comparisons of Decimal.ToString output.
                If RadioButton10.Checked = True Then
                    If spec_tip_ro = 0 And spec_broj_ro = 7 Then
                        If spec_x_ro = NumericUpDown6.Value.ToString And spec_y_ro = NumericUpDown7.Value.ToString Then 'provjerava duzina i sirina
                            inicijalizacija = 0
                        End If
                    End If
                End If

            End If

            ' For RadioButton2, only RadioButton3 to RadioButton6 and the custom size are
            ' compared; any other size keeps inicijalizacija at 1 and goes to replacement. For the
            ' custom size, only NumericUpDown6 is compared with spec_x_ro.
            If RadioButton2.Checked = True Then
                If RadioButton3.Checked = True Then
                    If spec_tip_ro = 1 And spec_broj_ro = 0 Then
                        inicijalizacija = 0
                    End If
                End If
                If RadioButton4.Checked = True Then
                    If spec_tip_ro = 1 And spec_broj_ro = 1 Then
                        inicijalizacija = 0
                    End If
                End If
                If RadioButton5.Checked = True Then
                    If spec_tip_ro = 1 And spec_broj_ro = 2 Then
                        inicijalizacija = 0
                    End If
                End If
                If RadioButton6.Checked = True Then
                    If spec_tip_ro = 1 And spec_broj_ro = 3 Then
                        inicijalizacija = 0
                    End If
                End If
                If RadioButton10.Checked = True Then
                    If spec_tip_ro = 1 And spec_broj_ro = 7 Then
                        If spec_x_ro = NumericUpDown6.Value.ToString Then
                            inicijalizacija = 0
                        End If
                    End If
                End If
            End If

            ' _Xdata is rebuilt in the same "type;row;text" form that is later written into slot
            ' 30. It stays empty when none of RadioButton12, RadioButton13 or RadioButton17 is
            ' checked. For example, RadioButton12, RadioButton15 and "200" give "KOLJENO;2;200".
            _Xdata = ""

            If RadioButton12.Checked Then
                tip_sagrade = "KOLJENO"
                If RadioButton14.Checked Then
                    tip_sagrade_red_broj = "1"
                End If
                If RadioButton15.Checked Then
                    tip_sagrade_red_broj = "2"
                End If
                If RadioButton16.Checked Then
                    tip_sagrade_red_broj = "3"
                End If
                tip_sagrade_kote = TextBox1.Text
                _Xdata = tip_sagrade & ";" & tip_sagrade_red_broj & ";" & tip_sagrade_kote
            End If

            If RadioButton13.Checked Then
                tip_sagrade = "RACVA"
                If RadioButton14.Checked Then
                    tip_sagrade_red_broj = "1"
                End If
                If RadioButton15.Checked Then
                    tip_sagrade_red_broj = "2"
                End If
                If RadioButton16.Checked Then
                    tip_sagrade_red_broj = "3"
                End If
                tip_sagrade_kote = TextBox1.Text
                _Xdata = tip_sagrade & ";" & tip_sagrade_red_broj & ";" & tip_sagrade_kote
            End If

            If RadioButton17.Checked Then
                tip_sagrade = "CVOR"
                If RadioButton14.Checked Then
                    tip_sagrade_red_broj = "1"
                End If
                If RadioButton15.Checked Then
                    tip_sagrade_red_broj = "2"
                End If
                If RadioButton16.Checked Then
                    tip_sagrade_red_broj = "3"
                End If
                ' For RadioButton17, an empty TextBox1 is filled with "160" in the box itself. The
                ' slot-30 string built later reads the same text, so both strings agree.
                If TextBox1.Text = "" Then
                    TextBox1.Text = "160"
                End If
                tip_sagrade_kote = TextBox1.Text
                _Xdata = tip_sagrade & ";" & tip_sagrade_red_broj & ";" & tip_sagrade_kote

            End If

            ' A type string that differs from the stored one forces replacement even when shape
            ' and size match, and sets iden_promjena_koljeno_broj to 1. An unchanged string leaves
            ' that flag as it was.
            If iden_promjena_koljeno_str <> _Xdata Then
                iden_promjena_koljeno_broj = 1
                inicijalizacija = 1
            End If

            ' In-place update. All drawing changes up to the commit happen in one transaction, so
            ' leaving before ts1.Commit discards them.
            If inicijalizacija = 0 Then

                doc1 = Application.DocumentManager.MdiActiveDocument
                db1 = doc1.Database
                Using ts1 As Transaction = db1.TransactionManager.StartTransaction()
                    grupa_odvodnja = ts1.GetObject(db1.BlockTableId, OpenMode.ForRead)
                    ' Err is cleared first so the test below reflects only the open of
                    ' Specifikacija_id. If that open fails, the handler exits, and the Using block
                    ' disposes the uncommitted transaction, which aborts it.
                    Err.Clear()
                    ent = ts1.GetObject(Specifikacija_id, OpenMode.ForWrite)
                    If Err.Number <> 0 Then Exit Sub
                    ' Extended data can be attached only under a registered application name. The
                    ' fixed name is added to the table if missing, and the table is upgraded to
                    ' write mode only in that case.
                    RegTable = ts1.GetObject(db1.RegAppTableId, OpenMode.ForRead)
                    If RegTable.Has("ESScad") = False Then
                        RegTable.UpgradeOpen()
                        RegAppRec1 = New RegAppTableRecord
                        RegAppRec1.Name = "ESScad"
                        RegTable.Add(RegAppRec1)
                        ts1.AddNewlyCreatedDBObject(RegAppRec1, True)
                    End If

                    ' Same shape, dno_ro, rubniak_ro and presjek_ro derivation as the insert path,
                    ' repeated inside the transaction.
                    If RadioButton1.Checked = True Then 'ovaj sam dodao
                        oblik_ro = "CETVRTASTO"
                    End If

                    If RadioButton2.Checked = True Then
                        oblik_ro = "OKRUGLO"
                    End If

                    If RadioButton3.Checked = True Then
                        dno_ro = (RadioButton3).Text
                    End If
                    If RadioButton4.Checked = True Then
                        dno_ro = (RadioButton4).Text
                    End If
                    If RadioButton5.Checked = True Then
                        dno_ro = (RadioButton5).Text
                    End If
                    If RadioButton6.Checked = True Then
                        dno_ro = (RadioButton6).Text
                    End If
                    If RadioButton7.Checked = True Then
                        dno_ro = (RadioButton7).Text
                    End If
                    If RadioButton8.Checked = True Then
                        dno_ro = (RadioButton8).Text
                    End If
                    If RadioButton9.Checked = True Then
                        dno_ro = (RadioButton9).Text
                    End If
                    If RadioButton10.Checked = True Then
                        If NumericUpDown7.Enabled = False Then
                            dno_ro = NumericUpDown6.Value.ToString
                        Else
                            dno_ro = NumericUpDown6.Value.ToString & "x" & NumericUpDown7.Value.ToString
                        End If

                    End If

                    If RadioButton2.Checked = True Then
                        If RadioButton3.Checked = True Then
                            rubniak_ro = (RadioButton3).Text
                        End If
                        If RadioButton4.Checked = True Then
                            rubniak_ro = (RadioButton4).Text
                        End If
                        If RadioButton5.Checked = True Then
                            rubniak_ro = (RadioButton5).Text
                        End If
                        If RadioButton6.Checked = True Then
                            rubniak_ro = (RadioButton6).Text
                        End If
                        If RadioButton7.Checked = True Then
                            rubniak_ro = (RadioButton7).Text
                        End If
                        If RadioButton8.Checked = True Then
                            rubniak_ro = (RadioButton8).Text
                        End If
                        If RadioButton9.Checked = True Then
                            rubniak_ro = (RadioButton9).Text
                        End If
                        If RadioButton10.Checked = True Then
                            rubniak_ro = NumericUpDown6.Value.ToString
                        End If
                        presjek_ro = ""
                    End If

                    If RadioButton1.Checked = True Then
                        If RadioButton3.Checked = True Then
                            rubniak_ro = "60"
                            presjek_ro = "60"
                        End If
                        If RadioButton4.Checked = True Then
                            rubniak_ro = "80"
                            presjek_ro = "60"
                        End If
                        If RadioButton5.Checked = True Then
                            rubniak_ro = "80"
                            presjek_ro = "80"
                        End If
                        If RadioButton6.Checked = True Then
                            rubniak_ro = "100"
                            presjek_ro = "80"
                        End If
                        If RadioButton7.Checked = True Then
                            rubniak_ro = "100"
                            presjek_ro = "100"
                        End If
                        If RadioButton8.Checked = True Then
                            rubniak_ro = "120"
                            presjek_ro = "100"
                        End If
                        If RadioButton9.Checked = True Then
                            rubniak_ro = "120"
                            presjek_ro = "120"
                        End If
                        If RadioButton10.Checked = True Then
                            rubniak_ro = NumericUpDown6.Value.ToString
                            presjek_ro = NumericUpDown7.Value.ToString

                        End If
                    End If

                    registered_app_name_ro = "ESScad"
                    ' Slot 1 keeps the stored key, so an in-place edit never changes the key that
                    ' all the helper calls below receive.
                    timedate_red_RO = timedate_specifikacija_public

                    naziv_okna_RO = "REVIZIJSKO OKNO"
                    promjer_okna_RO = ComboBox2.Text
                    dubina_okna_RO = ComboBox1.Text

                    If CheckBox1.Checked = False Then
                        broj_okna_RO = TextBox3.Text
                    Else
                        broj_okna_RO = TextBox3.Text & NumericUpDown1.Value.ToString
                    End If

                    visina_HA_RO = NumericUpDown2.Value.ToString

                    ' KT_RAZLIKA takes the stored podatak7_c minus the new NumericUpDown3 value,
                    ' computed before slot 7 is overwritten. Stored 2.50 and new 2.10 give 0.40.
                    KT_RAZLIKA = podatak7_c - NumericUpDown3.Value

                    visina_kote_sag_RO = NumericUpDown3.Value.ToString
                    kota_dna_RO = "0"
                    ' INSERTIRANJE_ro is 0 here, so slot 8 always takes the stored podatak8_c.
                    If INSERTIRANJE_ro = 0 Then
                        kota_dna_RO = podatak8_c
                    End If

                    Novok_dubina_RO = NumericUpDown5.Value.ToString
                    a_kruti_otvor_RO = "#"

                    dno_rubnjaka_RO = rubniak_ro
                    dno_kan_RO = presjek_ro

                    tip_grla_RO = ComboBox4.Text
                    tip_slivnokraka_RO = ComboBox6.Text
                    tip_vodno_zatvorenog_sustava_RO = ComboBox5.Text
                    broj_spojeva_RO = ComboBox3.Text
                    tip_okna_RO = oblik_ro
                    ' Slots 18 to 30 start from the stored podatak18_c to podatak30_c values.
                    ' Fields the form does not show therefore keep their stored text unless a
                    ' checkbox or type button below overrides them.
                    shema_RO = podatak18_c
                    vrsta_RO = podatak19_c

                    kote_zemlje_RO = podatak20_c
                    kruna_poklopca_RO = podatak21_c
                    poklopac_RO = podatak22_c
                    konusna_rampa_RO = podatak23_c

                    visina_konusne_rampe_RO = podatak24_c

                    Dim provjerit_visina_RO As String
                    provjerit_visina_RO = ""

                    ' With CheckBox3 checked, slot 24 takes NumericUpDown5. When slot 22 holds
                    ' several ";"-separated parts, slot 23 gets one copy per part so the part
                    ' counts stay aligned: "x;y;z" with 1.5 gives "1.5;1.5;1.5".
                    If CheckBox3.Checked = True Then
                        visina_konusne_rampe_RO = NumericUpDown5.Value.ToString
                        If InStr(1, poklopac_RO, ";", CompareMethod.Binary) = 0 Then
                            konusna_rampa_RO = NumericUpDown5.Value.ToString
                        Else
                            Splitted1 = poklopac_RO.Split(";")

                            ' UBound of the split array equals the number of ";" separators, so
                            ' the loop runs once per part. The first copy is written without a
                            ' leading ";".
                            For teken1 = 0 To UBound(Splitted1)
                                If teken1 = 0 Then
                                    provjerit_visina_RO = NumericUpDown5.Value.ToString
                                Else
                                    provjerit_visina_RO = provjerit_visina_RO & ";" & NumericUpDown5.Value.ToString
                                End If
                            Next teken1

                            konusna_rampa_RO = provjerit_visina_RO
                        End If

                    End If

                    visina_poklopca_RO = podatak25_c
                    prsten_RO = podatak26_c
                    visina_prstena_RO = podatak27_c
                    tip_konure_ro_RO = podatak28_c

                    ' Slot 29 becomes "S" when CheckBox5 is checked and "0" otherwise, replacing
                    ' the stored podatak29_c value.
                    If CheckBox5.Checked = True Then
                        tip_usjeka_ro_RO = "S"
                    Else
                        tip_usjeka_ro_RO = "0"
                    End If

                    ' Slot 30 starts as the stored value and is replaced below by the type string
                    ' when a type button is checked. RadioButton11 then forces "0", and because
                    ' that test runs last it overrides any type string.
                    kota_dn_usjeka_ro_RO = podatak30_c
                    ' Normalization matches the insert path. Values taken directly from
                    ' podatak23_c to podatak30_c are not normalized and are written as stored.
                    If naziv_okna_RO = "" Then
                        naziv_okna_RO = "#"
                    End If
                    If promjer_okna_RO = "" Then
                        promjer_okna_RO = "#"
                    End If
                    If dubina_okna_RO = "" Then
                        dubina_okna_RO = "#"
                    End If
                    If broj_okna_RO = "" Then
                        broj_okna_RO = "#"
                    End If
                    If visina_HA_RO = "" Or visina_HA_RO = "0,00" Or visina_HA_RO = "0.00" Then
                        visina_HA_RO = "0"
                    End If
                    If visina_kote_sag_RO = "" Or visina_kote_sag_RO = "0,00" Or visina_kote_sag_RO = "0.00" Then
                        visina_kote_sag_RO = "0"
                    End If
                    If kota_dna_RO = "" Or kota_dna_RO = "0,00" Or kota_dna_RO = "0.00" Then
                        kota_dna_RO = "0"
                    End If
                    If Novok_dubina_RO = "" Or Novok_dubina_RO = "0,00" Or Novok_dubina_RO = "0.00" Then
                        Novok_dubina_RO = "0"
                    End If
                    If a_kruti_otvor_RO = "" Or a_kruti_otvor_RO = "0,00" Or a_kruti_otvor_RO = "0.00" Then
                        a_kruti_otvor_RO = "0"
                    End If
                    If dno_rubnjaka_RO = "" Then
                        dno_rubnjaka_RO = "0"
                    End If
                    If dno_kan_RO = "" Then
                        dno_kan_RO = "0"
                    End If
                    If tip_grla_RO = "" Then
                        tip_grla_RO = "#"
                    End If
                    If tip_slivnokraka_RO = "" Then
                        tip_slivnokraka_RO = "#"
                    End If
                    If tip_vodno_zatvorenog_sustava_RO = "" Then
                        tip_vodno_zatvorenog_sustava_RO = "#"
                    End If
                    If broj_spojeva_RO = "" Then
                        broj_spojeva_RO = "#"
                    End If
                    If tip_okna_RO = "" Then
                        tip_okna_RO = "#"
                    End If
                    If shema_RO = "" Then
                        shema_RO = "#"
                    End If
                    If vrsta_RO = "" Then
                        vrsta_RO = "#"
                    End If
                    If kote_zemlje_RO = "" Then
                        kote_zemlje_RO = "#"
                    End If
                    If kruna_poklopca_RO = "" Then
                        kruna_poklopca_RO = "#"
                    End If
                    If poklopac_RO = "" Then
                        poklopac_RO = "#"
                    End If
                    If visina_HA_RO = "0" Then
                        visina_HA_RO = visina_kote_sag_RO
                    End If

                    ' Builds the same "type;row;text" string as _Xdata above, this time into slot
                    ' 30. With an unchanged type string it equals iden_promjena_koljeno_str, since
                    ' only then is this branch reached.
                    If RadioButton12.Checked Then
                        tip_sagrade = "KOLJENO"
                        If RadioButton14.Checked Then
                            tip_sagrade_red_broj = "1"
                        End If
                        If RadioButton15.Checked Then
                            tip_sagrade_red_broj = "2"
                        End If
                        If RadioButton16.Checked Then
                            tip_sagrade_red_broj = "3"
                        End If
                        tip_sagrade_kote = TextBox1.Text
                        kota_dn_usjeka_ro_RO = tip_sagrade & ";" & tip_sagrade_red_broj & ";" & tip_sagrade_kote
                    End If

                    If RadioButton13.Checked Then
                        tip_sagrade = "RACVA"
                        If RadioButton14.Checked Then
                            tip_sagrade_red_broj = "1"
                        End If
                        If RadioButton15.Checked Then
                            tip_sagrade_red_broj = "2"
                        End If
                        If RadioButton16.Checked Then
                            tip_sagrade_red_broj = "3"
                        End If
                        tip_sagrade_kote = TextBox1.Text
                        kota_dn_usjeka_ro_RO = tip_sagrade & ";" & tip_sagrade_red_broj & ";" & tip_sagrade_kote
                    End If


                    If RadioButton17.Checked Then
                        tip_sagrade = "CVOR"
                        If RadioButton14.Checked Then
                            tip_sagrade_red_broj = "1"
                        End If
                        If RadioButton15.Checked Then
                            tip_sagrade_red_broj = "2"
                        End If
                        If RadioButton16.Checked Then
                            tip_sagrade_red_broj = "3"
                        End If
                        If TextBox1.Text = "" Then
                            ' Assigning the number 160 to Text stores the string "160", the same
                            ' default as the earlier check.
                            TextBox1.Text = 160
                        End If
                        tip_sagrade_kote = TextBox1.Text
                        kota_dn_usjeka_ro_RO = tip_sagrade & ";" & tip_sagrade_red_broj & ";" & tip_sagrade_kote
                    End If

                    ' Runs after the three type tests on purpose, so RadioButton11 always leaves
                    ' slot 30 at "0".
                    If RadioButton11.Checked Then
                        kota_dn_usjeka_ro_RO = "0"

                    End If


                    ' Bounds 0 to 30 give 31 entries. Group code 1001 names the application and
                    ' 1000 marks a string. The slot positions line up with the podatakN_c
                    ' numbering used above (podatak18_c to slot 18, podatak22_c to slot 22), so
                    ' inserting or reordering an entry would shift every later field.
                    Dim graphdate(30) As TypedValue

                    graphdate.SetValue(New TypedValue(1001, registered_app_name_ro), 0)
                    graphdate.SetValue(New TypedValue(1000, timedate_red_RO), 1)
                    graphdate.SetValue(New TypedValue(1000, naziv_okna_RO), 2)
                    graphdate.SetValue(New TypedValue(1000, promjer_okna_RO), 3)
                    graphdate.SetValue(New TypedValue(1000, dubina_okna_RO), 4)
                    graphdate.SetValue(New TypedValue(1000, broj_okna_RO), 5)
                    graphdate.SetValue(New TypedValue(1000, visina_HA_RO), 6)
                    graphdate.SetValue(New TypedValue(1000, visina_kote_sag_RO), 7)
                    graphdate.SetValue(New TypedValue(1000, kota_dna_RO), 8)
                    graphdate.SetValue(New TypedValue(1000, Novok_dubina_RO), 9)
                    graphdate.SetValue(New TypedValue(1000, a_kruti_otvor_RO), 10)
                    graphdate.SetValue(New TypedValue(1000, dno_rubnjaka_RO), 11)
                    graphdate.SetValue(New TypedValue(1000, dno_kan_RO), 12)
                    graphdate.SetValue(New TypedValue(1000, tip_grla_RO), 13)
                    graphdate.SetValue(New TypedValue(1000, tip_slivnokraka_RO), 14)
                    graphdate.SetValue(New TypedValue(1000, tip_vodno_zatvorenog_sustava_RO), 15)
                    graphdate.SetValue(New TypedValue(1000, broj_spojeva_RO), 16)
                    graphdate.SetValue(New TypedValue(1000, tip_okna_RO), 17)
                    graphdate.SetValue(New TypedValue(1000, shema_RO), 18)
                    graphdate.SetValue(New TypedValue(1000, vrsta_RO), 19)
                    graphdate.SetValue(New TypedValue(1000, kote_zemlje_RO), 20)
                    graphdate.SetValue(New TypedValue(1000, kruna_poklopca_RO), 21)
                    graphdate.SetValue(New TypedValue(1000, poklopac_RO), 22)
                    graphdate.SetValue(New TypedValue(1000, konusna_rampa_RO), 23)
                    graphdate.SetValue(New TypedValue(1000, visina_konusne_rampe_RO), 24)
                    graphdate.SetValue(New TypedValue(1000, visina_poklopca_RO), 25)
                    graphdate.SetValue(New TypedValue(1000, prsten_RO), 26)
                    graphdate.SetValue(New TypedValue(1000, visina_prstena_RO), 27)
                    graphdate.SetValue(New TypedValue(1000, tip_konure_ro_RO), 28)
                    graphdate.SetValue(New TypedValue(1000, tip_usjeka_ro_RO), 29)
                    graphdate.SetValue(New TypedValue(1000, kota_dn_usjeka_ro_RO), 30)


                    ' Assigning XData replaces the entity's extended data for the application
                    ' named in the buffer.
                    ResBuf = New ResultBuffer(graphdate)
                    ent.XData = ResBuf

                    ' The key itself is registered as a second application name if missing. A
                    ' two-entry record under that name, holding the key as its only string, is
                    ' then attached to the same entity.
                    RegApp_kote = ts1.GetObject(db1.RegAppTableId, OpenMode.ForRead)
                    If RegApp_kote.Has(timedate_red_RO) = False Then
                        RegApp_kote.UpgradeOpen()
                        RegAppRec_kote = New RegAppTableRecord
                        RegAppRec_kote.Name = timedate_red_RO
                        RegApp_kote.Add(RegAppRec_kote)
                        ts1.AddNewlyCreatedDBObject(RegAppRec_kote, True)
                    End If

                    val1 = New TypedValue(1) {}
                    val1.SetValue(New TypedValue(1001, timedate_red_RO), 0)
                    val1.SetValue(New TypedValue(1000, timedate_red_RO), 1)
                    resbuff_kote = New ResultBuffer(val1)
                    ent.XData = resbuff_kote

                    'KT
                    pomakni_kote_svih_uzduznih(timedate_red_RO, layer_specifikacija_public, "KT", visina_kote_sag_RO, visina_HA_RO)
                    'KN
                    pomakni_kote_svih_uzduznih(timedate_red_RO, layer_specifikacija_public, "KN", Novok_dubina_RO, visina_HA_RO)

                    ' pomakni_kote_svih_uzduznih has already run for "KT" with slot 7 and for "KN"
                    ' with slot 9, both also given slot 6. With CheckBox3 checked it runs for "KD"
                    ' and "KU" with slot 9 as well. Every call gets the key and the stored layer.
                    If CheckBox3.Checked Then
                        pomakni_kote_svih_uzduznih(timedate_red_RO, layer_specifikacija_public, "KD", Novok_dubina_RO, visina_HA_RO)
                        pomakni_kote_svih_uzduznih(timedate_red_RO, layer_specifikacija_public, "KU", Novok_dubina_RO, visina_HA_RO)
                    End If


                    ' The text helpers receive slot 7 and slot 9 separately.
                    ' promjena_TEKST_RO_ime_RO_A receives the layer, the key, slot 18 and slot 5.
                    promjeni_vrijednost_TEKST_RO1_KT(timedate_red_RO, layer_specifikacija_public, visina_kote_sag_RO)
                    promjeni_vrijednost_TEKST_RO1_KN(timedate_red_RO, layer_specifikacija_public, Novok_dubina_RO)

                    promjena_TEKST_RO_ime_RO_A(layer_specifikacija_public, timedate_red_RO, shema_RO, broj_okna_RO)

                    ' ime_okna_refresh_broj is set to 1 only when slot 5 differs from
                    ' ime_okna_refresh as text. An unchanged value leaves the flag as it was.
                    If ime_okna_refresh.ToString = broj_okna_RO.ToString Then
                    Else : ime_okna_refresh_broj = 1
                    End If


                    ' Both calls take slot 22 and the key. The second also takes slot 30, so a
                    ' RadioButton11 selection passes "0".
                    promjena_imena_ro_a_u_uzduznom_profilu(poklopac_RO, timedate_red_RO, broj_okna_RO)

                    promjena_vidljivosti_kota_u_svim_uzduznima(timedate_red_RO, poklopac_RO, kota_dn_usjeka_ro_RO)

                    'Regtable.dispose
                    RegTable.Dispose()

                    'Commit
                    ts1.Commit()

                    'Dispose
                    ts1.Dispose()
                End Using

                ' The trimmed layer name drops the first 10 characters of
                ' layer_specifikacija_public, so a 14-character name keeps its last 4. A name
                ' shorter than 10 characters makes Strings.Right raise an error, which is skipped
                ' and leaves the variable as Nothing. ESSULT14 runs only after the transaction has
                ' committed.
                Dim layer_specifikacija_public_luk As String
                layer_specifikacija_public_luk = Strings.Right(layer_specifikacija_public, layer_specifikacija_public.Length - 10)
                ess_v20_1.Class1.ESSULT14(timedate_red_RO, layer_specifikacija_public_luk)

            Else
                ' Replacement branch. It makes the same derivations as the in-place branch, but
                ' the slot strings go to ro_zamjeni instead of onto the existing entity, and no
                ' transaction is open while they are built.
                If RadioButton1.Checked = True Then 'ovaj sam dodao
                    oblik_ro = "CETVRTASTO"
                End If
                If RadioButton2.Checked = True Then
                    oblik_ro = "OKRUGLO"

                End If

                If RadioButton3.Checked = True Then
                    dno_ro = (RadioButton3).Text
                End If
                If RadioButton4.Checked = True Then
                    dno_ro = (RadioButton4).Text
                End If
                If RadioButton5.Checked = True Then
                    dno_ro = (RadioButton5).Text
                End If
                If RadioButton6.Checked = True Then
                    dno_ro = (RadioButton6).Text
                End If
                If RadioButton7.Checked = True Then
                    dno_ro = (RadioButton7).Text
                End If
                If RadioButton8.Checked = True Then
                    dno_ro = (RadioButton8).Text
                End If
                If RadioButton9.Checked = True Then
                    dno_ro = (RadioButton9).Text
                End If
                If RadioButton10.Checked = True Then
                    If NumericUpDown7.Enabled = False Then
                        dno_ro = NumericUpDown6.Value.ToString
                    Else
                        dno_ro = NumericUpDown6.Value.ToString & "x" & NumericUpDown7.Value.ToString
                    End If

                End If

                If RadioButton2.Checked = True Then
                    If RadioButton3.Checked = True Then
                        rubniak_ro = (RadioButton3).Text
                    End If
                    If RadioButton4.Checked = True Then
                        rubniak_ro = (RadioButton4).Text
                    End If
                    If RadioButton5.Checked = True Then
                        rubniak_ro = (RadioButton5).Text
                    End If
                    If RadioButton6.Checked = True Then
                        rubniak_ro = (RadioButton6).Text
                    End If
                    If RadioButton7.Checked = True Then
                        rubniak_ro = (RadioButton7).Text
                    End If
                    If RadioButton8.Checked = True Then
                        rubniak_ro = (RadioButton8).Text
                    End If
                    If RadioButton9.Checked = True Then
                        rubniak_ro = (RadioButton9).Text
                    End If
                    If RadioButton10.Checked = True Then
                        rubniak_ro = NumericUpDown6.Value.ToString
                    End If
                    presjek_ro = ""
                End If

                If RadioButton1.Checked = True Then
                    If RadioButton3.Checked = True Then
                        rubniak_ro = "60"
                        presjek_ro = "60"
                    End If
                    If RadioButton4.Checked = True Then
                        rubniak_ro = "80"
                        presjek_ro = "60"
                    End If
                    If RadioButton5.Checked = True Then
                        rubniak_ro = "80"
                        presjek_ro = "80"
                    End If
                    If RadioButton6.Checked = True Then
                        rubniak_ro = "100"
                        presjek_ro = "80"
                    End If
                    If RadioButton7.Checked = True Then
                        rubniak_ro = "100"
                        presjek_ro = "100"
                    End If
                    If RadioButton8.Checked = True Then
                        rubniak_ro = "120"
                        presjek_ro = "100"
                    End If
                    If RadioButton9.Checked = True Then
                        rubniak_ro = "120"
                        presjek_ro = "120"
                    End If
                    If RadioButton10.Checked = True Then
                        rubniak_ro = NumericUpDown6.Value.ToString
                        presjek_ro = NumericUpDown7.Value.ToString
                    End If
                End If

                registered_app_name_ro = "ESScad"
                ' Reuses the stored key, as the in-place branch does, so the replacement gets the
                ' same slot-1 value as the entity it replaces.
                timedate_red_RO = timedate_specifikacija_public
                naziv_okna_RO = "REVIZIJSKO OKNO"
                promjer_okna_RO = ComboBox2.Text
                dubina_okna_RO = ComboBox1.Text

                If CheckBox1.Checked = False Then
                    broj_okna_RO = TextBox3.Text
                Else
                    broj_okna_RO = TextBox3.Text & NumericUpDown1.Value.ToString
                End If

                visina_HA_RO = NumericUpDown2.Value.ToString

                ' Same KT_RAZLIKA rule as the in-place branch: the stored podatak7_c minus the new
                ' NumericUpDown3 value.
                KT_RAZLIKA = podatak7_c - NumericUpDown3.Value

                visina_kote_sag_RO = NumericUpDown3.Value.ToString
                kota_dna_RO = "0"
                If INSERTIRANJE_ro = 0 Then
                    kota_dna_RO = podatak8_c
                End If

                Novok_dubina_RO = NumericUpDown5.Value.ToString
                a_kruti_otvor_RO = "#"

                dno_rubnjaka_RO = rubniak_ro
                dno_kan_RO = presjek_ro

                tip_grla_RO = ComboBox4.Text
                tip_slivnokraka_RO = ComboBox6.Text
                tip_vodno_zatvorenog_sustava_RO = ComboBox5.Text
                broj_spojeva_RO = ComboBox3.Text
                tip_okna_RO = oblik_ro
                shema_RO = podatak18_c
                vrsta_RO = podatak19_c

                kote_zemlje_RO = podatak20_c
                kruna_poklopca_RO = podatak21_c
                poklopac_RO = podatak22_c
                konusna_rampa_RO = podatak23_c
                visina_konusne_rampe_RO = podatak24_c

                Dim provjerit_visina_RO As String
                provjerit_visina_RO = ""

                ' Same rule for slots 23 and 24: one NumericUpDown5 copy per ";"-separated part of
                ' slot 22 when CheckBox3 is checked.
                If CheckBox3.Checked = True Then
                    visina_konusne_rampe_RO = NumericUpDown5.Value.ToString
                    If InStr(1, poklopac_RO, ";", CompareMethod.Binary) = 0 Then
                        konusna_rampa_RO = NumericUpDown5.Value.ToString
                    Else
                        Splitted2 = poklopac_RO.Split(";")

                        For teken2 = 0 To UBound(Splitted2)
                            If teken2 = 0 Then
                                provjerit_visina_RO = NumericUpDown5.Value.ToString
                            Else
                                provjerit_visina_RO = provjerit_visina_RO & ";" & NumericUpDown5.Value.ToString
                            End If
                        Next teken2

                        konusna_rampa_RO = provjerit_visina_RO
                    End If

                End If

                visina_poklopca_RO = podatak25_c
                prsten_RO = podatak26_c
                visina_prstena_RO = podatak27_c
                tip_konure_ro_RO = podatak28_c

                ' Slot 29 follows CheckBox5 here as well.
                If CheckBox5.Checked = True Then
                    tip_usjeka_ro_RO = "S"
                Else
                    tip_usjeka_ro_RO = "0"
                End If

                kota_dn_usjeka_ro_RO = podatak30_c
                ' Same normalization as the other two paths; the stored values for slots 23 to 30
                ' are passed unnormalized.
                If naziv_okna_RO = "" Then
                    naziv_okna_RO = "#"
                End If
                If promjer_okna_RO = "" Then
                    promjer_okna_RO = "#"
                End If
                If dubina_okna_RO = "" Then
                    dubina_okna_RO = "#"
                End If
                If broj_okna_RO = "" Then
                    broj_okna_RO = "#"
                End If
                If visina_HA_RO = "" Or visina_HA_RO = "0,00" Or visina_HA_RO = "0.00" Then
                    visina_HA_RO = "0"
                End If
                If visina_kote_sag_RO = "" Or visina_kote_sag_RO = "0,00" Or visina_kote_sag_RO = "0.00" Then
                    visina_kote_sag_RO = "0"
                End If
                If kota_dna_RO = "" Or kota_dna_RO = "0,00" Or kota_dna_RO = "0.00" Then
                    kota_dna_RO = "0"
                End If
                If Novok_dubina_RO = "" Or Novok_dubina_RO = "0,00" Or Novok_dubina_RO = "0.00" Then
                    Novok_dubina_RO = "0"
                End If
                If a_kruti_otvor_RO = "" Or a_kruti_otvor_RO = "0,00" Or a_kruti_otvor_RO = "0.00" Then
                    a_kruti_otvor_RO = "0"
                End If
                If dno_rubnjaka_RO = "" Then
                    dno_rubnjaka_RO = "0"
                End If
                If dno_kan_RO = "" Then
                    dno_kan_RO = "0"
                End If
                If tip_grla_RO = "" Then
                    tip_grla_RO = "#"
                End If
                If tip_slivnokraka_RO = "" Then
                    tip_slivnokraka_RO = "#"
                End If
                If tip_vodno_zatvorenog_sustava_RO = "" Then
                    tip_vodno_zatvorenog_sustava_RO = "#"
                End If
                If broj_spojeva_RO = "" Then
                    broj_spojeva_RO = "#"
                End If
                If tip_okna_RO = "" Then
                    tip_okna_RO = "#"
                End If
                If shema_RO = "" Then
                    shema_RO = "#"
                End If
                If vrsta_RO = "" Then
                    vrsta_RO = "#"
                End If
                If kote_zemlje_RO = "" Then
                    kote_zemlje_RO = "#"
                End If
                If kruna_poklopca_RO = "" Then
                    kruna_poklopca_RO = "#"
                End If
                If poklopac_RO = "" Then
                    poklopac_RO = "#"
                End If
                If visina_HA_RO = "0" Then
                    visina_HA_RO = visina_kote_sag_RO
                End If

                If RadioButton12.Checked Then
                    tip_sagrade = "KOLJENO"
                    If RadioButton14.Checked Then
                        tip_sagrade_red_broj = "1"
                    End If
                    If RadioButton15.Checked Then
                        tip_sagrade_red_broj = "2"
                    End If
                    If RadioButton16.Checked Then
                        tip_sagrade_red_broj = "3"
                    End If
                    tip_sagrade_kote = TextBox1.Text
                    kota_dn_usjeka_ro_RO = tip_sagrade & ";" & tip_sagrade_red_broj & ";" & tip_sagrade_kote
                End If

                If RadioButton13.Checked Then
                    tip_sagrade = "RACVA"
                    If RadioButton14.Checked Then
                        tip_sagrade_red_broj = "1"
                    End If
                    If RadioButton15.Checked Then
                        tip_sagrade_red_broj = "2"
                    End If
                    If RadioButton16.Checked Then
                        tip_sagrade_red_broj = "3"
                    End If
                    tip_sagrade_kote = TextBox1.Text
                    kota_dn_usjeka_ro_RO = tip_sagrade & ";" & tip_sagrade_red_broj & ";" & tip_sagrade_kote
                End If


                If RadioButton17.Checked Then
                    tip_sagrade = "CVOR"
                    If RadioButton14.Checked Then
                        tip_sagrade_red_broj = "1"
                    End If
                    If RadioButton15.Checked Then
                        tip_sagrade_red_broj = "2"
                    End If
                    If RadioButton16.Checked Then
                        tip_sagrade_red_broj = "3"
                    End If
                    If TextBox1.Text = "" Then
                        TextBox1.Text = "160"
                    End If
                    tip_sagrade_kote = TextBox1.Text
                    kota_dn_usjeka_ro_RO = tip_sagrade & ";" & tip_sagrade_red_broj & ";" & tip_sagrade_kote
                End If

                ' Runs after the type tests, so RadioButton11 again wins over any type string in
                ' slot 30.
                If RadioButton11.Checked Then
                    kota_dn_usjeka_ro_RO = "0"
                End If

                ' Err is cleared so the test after ro_zamjeni reflects only that call. If it
                ' raised an error, the handler exits before any helper runs and before the old
                ' entity is erased, so the original stays in the drawing. Slot 18 is passed as
                ' podatak18_c directly, not the normalized shema_RO.
                Err.Clear()
                ro_zamjeni(tocka1, rotacija1, podatak1_c, registered_app_name_ro, timedate_red_RO, naziv_okna_RO, promjer_okna_RO, dubina_okna_RO, broj_okna_RO, visina_HA_RO, visina_kote_sag_RO, kota_dna_RO, Novok_dubina_RO, a_kruti_otvor_RO, dno_rubnjaka_RO, dno_kan_RO, tip_grla_RO, tip_slivnokraka_RO, tip_vodno_zatvorenog_sustava_RO, broj_spojeva_RO, tip_okna_RO, podatak18_c, vrsta_RO, kote_zemlje_RO, kruna_poklopca_RO, poklopac_RO, konusna_rampa_RO, visina_konusne_rampe_RO, visina_poklopca_RO, prsten_RO, visina_prstena_RO, tip_konure_ro_RO, tip_usjeka_ro_RO, kota_dn_usjeka_ro_RO)
                If Err.Number <> 0 Then Exit Sub

                'KT
                pomakni_kote_svih_uzduznih(timedate_red_RO, layer_specifikacija_public, "KT", visina_kote_sag_RO, visina_HA_RO)
                'KN
                pomakni_kote_svih_uzduznih(timedate_red_RO, layer_specifikacija_public, "KN", Novok_dubina_RO, visina_HA_RO)
                ' The helpers run after ro_zamjeni and before the old entity is erased, with the
                ' same key, layer and arguments as in the in-place branch. Here they run outside
                ' any transaction opened by this handler.
                If CheckBox3.Checked Then
                    pomakni_kote_svih_uzduznih(timedate_red_RO, layer_specifikacija_public, "KD", Novok_dubina_RO, visina_HA_RO)
                    pomakni_kote_svih_uzduznih(timedate_red_RO, layer_specifikacija_public, "KU", Novok_dubina_RO, visina_HA_RO)
                End If
                promjeni_vrijednost_TEKST_RO1_KT(timedate_red_RO, layer_specifikacija_public, visina_kote_sag_RO)
                promjeni_vrijednost_TEKST_RO1_KN(timedate_red_RO, layer_specifikacija_public, Novok_dubina_RO)

                promjena_TEKST_RO_ime_RO_A(layer_specifikacija_public, timedate_red_RO, shema_RO, broj_okna_RO)

                ' Same name check as the in-place branch; ime_okna_refresh_broj is set only when
                ' slot 5 changed.
                If ime_okna_refresh.ToString = broj_okna_RO.ToString Then
                Else : ime_okna_refresh_broj = 1
                End If

                promjena_imena_ro_a_u_uzduznom_profilu(poklopac_RO, timedate_red_RO, broj_okna_RO)
                promjena_vidljivosti_kota_u_svim_uzduznima(timedate_red_RO, poklopac_RO, kota_dn_usjeka_ro_RO)

                ' The old entity is erased in a transaction of its own, after the replacement and
                ' all helpers. There is no Err test here, so a failed open of Specifikacija_id is
                ' skipped like any other error and leaves the old entity in place.
                doc2 = Application.DocumentManager.MdiActiveDocument
                db2 = doc2.Database
                Using ts1 As Transaction = db2.TransactionManager.StartTransaction()
                    grupa2 = ts1.GetObject(db2.BlockTableId, OpenMode.ForRead)
                    ent = ts1.GetObject(Specifikacija_id, OpenMode.ForWrite)
                    'Brisanje tela
                    ent.Erase()

                    ts1.Commit()
                    ts1.Dispose()
                End Using

                ' Same trimming as the in-place branch: the first 10 characters of the layer name
                ' are dropped before ESSULT14 is called with the key.
                Dim layer_specifikacija_public_luk As String
                layer_specifikacija_public_luk = Strings.Right(layer_specifikacija_public, layer_specifikacija_public.Length - 10)
                ess_v20_1.Class1.ESSULT14(timedate_red_RO, layer_specifikacija_public_luk)


            End If 'ono ako nema promjene tipa ro

        End If

        ' Runs whenever the handler reaches its end; the validation exits and the two Err exits
        ' skip it. The type-string controls are disabled and RadioButton15 is re-selected as the
        ' default row. The shape, size and TextBox3 controls are enabled, and CheckBox3 is left
        ' checked and locked.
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
        CheckBox2.Enabled = True
        CheckBox3.Checked = True
        CheckBox3.Enabled = False

    End Sub

End Class
