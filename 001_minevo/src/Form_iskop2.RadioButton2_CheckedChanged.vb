' Fills a grid of section quantities when RadioButton2 becomes checked. For each entry of ListBox5
' it picks an odd grid row, reads that row's cells 2 to 6, and writes derived areas and volumes
' into cells 7 to 16, using form-level values such as kut_beta, pro_okna, pro_okna_sirina,
' OBLOGA_ISKOP, razupiranje and min_razupiranja. The even rows on either side of a section row
' line up by index with ListBox1, ListBox2 and ListBox3, and can receive a box volume of their
' own. Every quantity branches on whether kut_beta is 90: plain products when it is, and a term
' built from the tangent of (90 - kut_beta) degrees when it is not. After each section, selected
' columns are re-summed into a SUMA row, and numbers pass through the cells as text whose decimal
' separator is matched to the current culture.
Partial Public Class Form_iskop2
    Inherits Form

    ''' <summary>
    ''' Runs on both checking and unchecking, so the If below limits the work to the moment the
    ''' button becomes checked.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton2.CheckedChanged
        ' Any statement that throws is skipped and the next one runs. A failed conversion leaves
        ' its variable at its previous or default value, for example 0 for a freshly declared
        ' Double, instead of stopping the whole fill.
        On Error Resume Next
        If RadioButton2.Checked = True Then

            ' Grid row of the current section. It takes the values 1, 3, 5, … so ListBox5 entry i
            ' lands on row 2*i+1, and the even rows between sections belong to the ListBox1–3
            ' entries of the same index.
            Dim broj_stacionaze As Integer = 1
            Dim ii, iiii, iiiii, d_iskopa_od_do, d_iskopa_pocetni, precnik_cijevi As Double
            Dim i, ii_m, iii_m As Integer
            Dim x As Double
            Dim iii As Integer
            Dim zapremina_podloge, materijal_podloge, zapremina_zamene, zapremina_zatrpavanja As Double
            ' One pass per section. An empty ListBox5 runs no pass, so nothing is written and no
            ' SUMA row appears.
            For i = 0 To ListBox5.Items.Count - 1
                If i = 0 Then
                    broj_stacionaze = 1
                Else
                    broj_stacionaze = broj_stacionaze + 2
                End If

                ' Seeds cell 2 of the section row from ListBox5 before it is normalised and read
                ' back as iiiii below.
                DataGridView1.Rows.Item(broj_stacionaze).Cells(2).Value = ListBox5.Items.Item(i)
                iii = broj_stacionaze
                ' 0.6 is a probe value: the second character of its culture-formatted text is the
                ' decimal separator in use, "." or ",". Cells 2 and 6 are rewritten to use that
                ' separator, so the implicit string-to-Double conversions further down parse them
                ' correctly. The Replace calls assume these cells hold strings.
                iiiii = 0.6
                If Mid(iiiii.ToString, 2, 1) = "." Then
                    DataGridView1.Rows(iii).Cells(2).Value = DataGridView1.Rows(iii).Cells(2).Value.Replace(",", ".")
                    DataGridView1.Rows(iii).Cells(6).Value = DataGridView1.Rows(iii).Cells(6).Value.Replace(",", ".")
                End If
                If Mid(iiiii.ToString, 2, 1) = "," Then
                    DataGridView1.Rows(iii).Cells(2).Value = DataGridView1.Rows(iii).Cells(2).Value.Replace(".", ",")
                    DataGridView1.Rows(iii).Cells(6).Value = DataGridView1.Rows(iii).Cells(6).Value.Replace(".", ",")
                End If
                ' Values read from form-level fields on every pass. d_iskopa_pocetni is the height
                ' used for the cell 13 quantity and for the slanted cell 10 case, and ii_m is the
                ' last row included in the column sums.
                d_iskopa_pocetni = d_iskopa_za_iskop
                ii_m = list2_count_za_iskop
                iii_m = iii

                ' From here, iiiii holds the converted cell 2 value of the section row and no
                ' longer the 0.6 probe.
                iiiii = DataGridView1.Rows(iii).Cells(2).Value

                d_iskopa_od_do = DataGridView1.Rows(iii).Cells(4).Value

                ' Cell 5 is scaled by 0.001 wherever it is used below (cells 10 and 11), so a
                ' value of 200 becomes 0.2.
                precnik_cijevi = DataGridView1.Rows(iii).Cells(5).Value
                ' iiii holds cell 6. It acts as the base width in every cross-section below, until
                ' it is reused for the cell 16 result near the end of the pass.
                iiii = DataGridView1.Rows(iii).Cells(6).Value
                ii = 0
                ' Cell 7 is cell 6 times cell 4, rounded to two places; for example 1.2 × 10.5
                ' gives 12.6. Later cells reuse this product ii as a plan area.
                ii = Math.Round(iiii * d_iskopa_od_do, 2)

                DataGridView1.Rows(iii).Cells(7).Value = ii.ToString

                ' Ukupno_B ends up in cell 8. Količina_nasipnog ends up in cell 9 and stays 0 when
                ' cell 2 is at most 2.
                Dim Ukupno_B As Double = 0
                Dim Količina_nasipnog As Double = 0

                ' A cell 2 value of 2 is the split point. Up to 2 the whole height goes to cell 8
                ' and cell 9 is 0; above 2 the first 2 go to cell 8 and the rest to cell 9.
                If iiiii <= 2 Then   ' <=2m nema nasipne

                    ' With kut_beta at 90 the section is a rectangle, so cell 8 is cell 7 times
                    ' the cell 2 value; for example 12.6 × 1.5 gives 18.9.
                    If kut_beta = 90 Then
                        Ukupno_B = (ii) * iiiii
                        Ukupno_B = Math.Round(Ukupno_B, 2)
                        DataGridView1.Rows(iii).Cells(8).Value = Ukupno_B.ToString
                        DataGridView1.Rows(iii).Cells(9).Value = Količina_nasipnog.ToString

                        ' The entry of ListBox1, ListBox2 and ListBox3 at index iii_m - 1 belongs
                        ' to the even row just above this section. The neighbour-row volumes are
                        ' only computed when that ListBox1 entry is the text "1" and pro_okna is
                        ' set.
                        If ListBox1.Items(iii_m - 1) = "1" Then
                            If pro_okna = True Then
                                ' ListBox2 and ListBox3 entries are divided by 100 before use, so
                                ' an entry of 150 becomes 1.5.
                                Dim prozor_d As Double = CDbl(ListBox2.Items(iii_m - 1)) / 100  'duzina prozora x širina 
                                Dim prozor_db As Double = CDbl(ListBox3.Items(iii_m - 1)) / 100
                                ' Box volume of the neighbour minus a square prism of the section
                                ' width, both over the cell 2 height. For example, 150 and 120
                                ' with pro_okna_sirina 0.3, cell 6 = 1.0 and height 1.5 give 1.8 ×
                                ' 1.5 × 1.5 − 1.0 × 1.0 × 1.5 = 2.55.
                                Dim Površina_ii_m_prv As Double = (prozor_d + pro_okna_sirina) * (prozor_db + pro_okna_sirina) * iiiii
                                Dim Površina_ii_m_sac As Double = iiii * iiii * iiiii
                                Površina_ii_m_prv = Math.Round(Površina_ii_m_prv - Površina_ii_m_sac, 2)
                                ' A negative difference is clamped to 0, so a neighbour no larger
                                ' than the section square contributes nothing.
                                If Površina_ii_m_prv < 0 Then Površina_ii_m_prv = 0
                                ' Written to the row above the section, into cell 8 and again into
                                ' cell 16. That row's cell 16 is not overwritten later in this
                                ' pass, because the recomputation of cell 16 near the end targets
                                ' only row iii.
                                DataGridView1.Rows(iii - 1).Cells(8).Value = Površina_ii_m_prv.ToString

                                DataGridView1.Rows(iii - 1).Cells(9).Value = Količina_nasipnog.ToString
                                DataGridView1.Rows(iii - 1).Cells(16).Value = Površina_ii_m_prv.ToString

                                ' Only the section two rows before ii_m also fills the row below
                                ' it (iii + 1), using the ListBox entries at index iii_m + 1.
                                ' Every other lower neighbour is filled as the upper neighbour of
                                ' the next section.
                                If iii_m = ii_m - 2 Then
                                    Dim prozor_d_1 As Double = CDbl(ListBox2.Items(iii_m + 1)) / 100  'duzina prozora x širina 
                                    Dim prozor_db_1 As Double = CDbl(ListBox3.Items(iii_m + 1)) / 100
                                    Dim Površina_iii_posl As Double = (prozor_d_1 + pro_okna_sirina) * (prozor_db_1 + pro_okna_sirina) * iiiii
                                    Dim Površina_iii_posl_sac As Double = iiii * iiii * iiiii
                                    Površina_iii_posl = Math.Round(Površina_iii_posl - Površina_iii_posl_sac, 2)
                                    If Površina_iii_posl < 0 Then Površina_iii_posl = 0
                                    DataGridView1.Rows(iii + 1).Cells(8).Value = Površina_iii_posl.ToString

                                    DataGridView1.Rows(iii + 1).Cells(9).Value = Količina_nasipnog.ToString
                                    DataGridView1.Rows(iii + 1).Cells(16).Value = Površina_iii_posl.ToString

                                End If

                            End If
                        End If
                    Else
                        ' Sloped walls: the horizontal offset per unit height is tan(90 -
                        ' kut_beta) with degrees converted to radians. At 90 that tangent is 0, so
                        ' the formula reduces to the rectangle above.
                        Dim oblaganja_beton_dna As Double = 0
                        Dim x_nagib As Double = 0
                        Dim popravka As Double = Math.PI / 180
                        Dim pored_copor As Double = Math.Tan(((90 - kut_beta) * popravka))

                        Dim d_iskopa_od_do_1 As Double = iiiii
                        x_nagib = d_iskopa_od_do_1 * pored_copor
                        ' Cross-section area is the cell 6 width times height plus height squared
                        ' times the slope offset. For example, kut_beta 60 (tan 30° ≈ 0.577),
                        ' width 1.0 and height 1.5 give 1.5 + 1.5 × 0.866 ≈ 2.80, and with cell 4
                        ' = 10 cell 8 becomes 27.99.
                        oblaganja_beton_dna = iiii * iiiii + iiiii * x_nagib
                        Ukupno_B = d_iskopa_od_do * oblaganja_beton_dna
                        Ukupno_B = Math.Round(Ukupno_B, 2)
                        DataGridView1.Rows(iii).Cells(8).Value = Ukupno_B.ToString
                        DataGridView1.Rows(iii).Cells(9).Value = Količina_nasipnog.ToString

                        ' The same neighbour-row box volumes as in the vertical case. They do not
                        ' depend on kut_beta.
                        If ListBox1.Items(iii_m - 1) = "1" Then
                            If pro_okna = True Then
                                'oblaganje stepenica
                                Dim prozor_d As Double = CDbl(ListBox2.Items(iii_m - 1)) / 100  'duzina prozora x širina 
                                Dim prozor_db As Double = CDbl(ListBox3.Items(iii_m - 1)) / 100
                                Dim Površina_ii_m_prv As Double = (prozor_d + pro_okna_sirina) * (prozor_db + pro_okna_sirina) * iiiii
                                Dim Površina_ii_m_sac As Double = iiii * iiii * iiiii
                                Površina_ii_m_prv = Math.Round(Površina_ii_m_prv - Površina_ii_m_sac, 2)
                                If Površina_ii_m_prv < 0 Then Površina_ii_m_prv = 0
                                DataGridView1.Rows(iii - 1).Cells(8).Value = Površina_ii_m_prv.ToString

                                DataGridView1.Rows(iii - 1).Cells(9).Value = Količina_nasipnog.ToString
                                DataGridView1.Rows(iii - 1).Cells(16).Value = Površina_ii_m_prv.ToString

                                If iii_m = ii_m - 2 Then
                                    Dim prozor_d_1 As Double = CDbl(ListBox2.Items(iii_m + 1)) / 100  'duzina prozora x širina 
                                    Dim prozor_db_1 As Double = CDbl(ListBox3.Items(iii_m + 1)) / 100
                                    Dim Površina_iii_posl As Double = (prozor_d_1 + pro_okna_sirina) * (prozor_db_1 + pro_okna_sirina) * iiiii
                                    Dim Površina_iii_posl_sac As Double = iiii * iiii * iiiii
                                    Površina_iii_posl = Math.Round(Površina_iii_posl - Površina_iii_posl_sac, 2)
                                    If Površina_iii_posl < 0 Then Površina_iii_posl = 0
                                    DataGridView1.Rows(iii + 1).Cells(8).Value = Površina_iii_posl.ToString

                                    DataGridView1.Rows(iii + 1).Cells(9).Value = Količina_nasipnog.ToString
                                    DataGridView1.Rows(iii + 1).Cells(16).Value = Površina_iii_posl.ToString

                                End If

                            End If
                        End If
                    End If
                End If


                ' Cell 2 values above 2 are split into the first 2 metres (cell 8) and the
                ' remainder (cell 9).
                If iiiii > 2 Then

                    ' Carries the neighbour's lower-part volume (cell 8) so it can be added to the
                    ' upper-part volume (cell 9) to form that row's cell 16.
                    Dim oblaganja_stepenica_upola_zidovi As Double = 0
                    If kut_beta = 90 Then

                        ' For example, cell 7 = 10 and a height of 3.5 give cell 8 = 20 and cell 9
                        ' = 10 × 1.5 = 15.
                        Ukupno_B = (ii) * 2
                        Ukupno_B = Math.Round(Ukupno_B, 2)
                        DataGridView1.Rows(iii).Cells(8).Value = Ukupno_B.ToString

                        Količina_nasipnog = ii * ((iiiii) - 2)
                        Količina_nasipnog = Math.Round(Količina_nasipnog, 2)
                        DataGridView1.Rows(iii).Cells(9).Value = Količina_nasipnog.ToString

                        If ListBox1.Items(iii_m - 1) = "1" Then
                            If pro_okna = True Then
                                'oblaganje stepenica
                                Dim prozor_d As Double = CDbl(ListBox2.Items(iii_m - 1)) / 100  'duzina prozora x širina 
                                Dim prozor_db As Double = CDbl(ListBox3.Items(iii_m - 1)) / 100
                                ' The first neighbour block uses a fixed height of 2 and writes
                                ' cell 8 of the neighbour row. The second block below uses height
                                ' (cell 2 − 2) and writes cell 9, so the two parts match the split
                                ' of the section itself.
                                Dim Površina_ii_m_prv As Double = (prozor_d + pro_okna_sirina) * (prozor_db + pro_okna_sirina) * 2
                                Dim Površina_ii_m_sac As Double = iiii * iiii * 2
                                Površina_ii_m_prv = Math.Round(Površina_ii_m_prv - Površina_ii_m_sac, 2)
                                If Površina_ii_m_prv < 0 Then Površina_ii_m_prv = 0
                                DataGridView1.Rows(iii - 1).Cells(8).Value = Površina_ii_m_prv.ToString

                                oblaganja_stepenica_upola_zidovi = Površina_ii_m_prv

                                If iii_m = ii_m - 2 Then
                                    Dim prozor_d_1 As Double = CDbl(ListBox2.Items(iii_m + 1)) / 100  'duzina prozora x širina 
                                    Dim prozor_db_1 As Double = CDbl(ListBox3.Items(iii_m + 1)) / 100
                                    Dim Površina_iii_posl As Double = (prozor_d_1 + pro_okna_sirina) * (prozor_db_1 + pro_okna_sirina) * 2
                                    Dim Površina_iii_posl_sac As Double = iiii * iiii * 2
                                    Površina_iii_posl = Math.Round(Površina_iii_posl - Površina_iii_posl_sac, 2)
                                    If Površina_iii_posl < 0 Then Površina_iii_posl = 0
                                    DataGridView1.Rows(iii + 1).Cells(8).Value = Površina_iii_posl.ToString
                                End If

                            End If
                        End If
                        ' The second block repeats the ListBox1 and pro_okna test, so it runs
                        ' exactly when the block above ran. The sum in cell 16 therefore always
                        ' combines both parts of the same neighbour.
                        If ListBox1.Items(iii_m - 1) = "1" Then
                            If pro_okna = True Then
                                'oblaganje zida
                                Dim prozor_d As Double = CDbl(ListBox2.Items(iii_m - 1)) / 100  'duzina prozora x širina 
                                Dim prozor_db As Double = CDbl(ListBox3.Items(iii_m - 1)) / 100
                                Dim Površina_ii_m_prv As Double = (prozor_d + pro_okna_sirina) * (prozor_db + pro_okna_sirina) * (iiiii - 2)
                                Dim Površina_ii_m_sac As Double = iiii * iiii * (iiiii - 2)
                                Površina_ii_m_prv = Math.Round(Površina_ii_m_prv - Površina_ii_m_sac, 2)
                                If Površina_ii_m_prv < 0 Then Površina_ii_m_prv = 0
                                DataGridView1.Rows(iii - 1).Cells(9).Value = Površina_ii_m_prv.ToString
                                oblaganja_stepenica_upola_zidovi += Površina_ii_m_prv
                                ' The upper neighbour's cell 16 is its cell 8 part plus its cell 9
                                ' part; for example 1.8 + 2.16 gives 3.96.
                                DataGridView1.Rows(iii - 1).Cells(16).Value = oblaganja_stepenica_upola_zidovi.ToString

                                If iii_m = ii_m - 2 Then
                                    Dim prozor_d_1 As Double = CDbl(ListBox2.Items(iii_m + 1)) / 100  'duzina prozora x širina 
                                    Dim prozor_db_1 As Double = CDbl(ListBox3.Items(iii_m + 1)) / 100
                                    Dim Površina_iii_posl As Double = (prozor_d_1 + pro_okna_sirina) * (prozor_db_1 + pro_okna_sirina) * (iiiii - 2)
                                    Dim Površina_iii_posl_sac As Double = iiii * iiii * (iiiii - 2)
                                    Površina_iii_posl = Math.Round(Površina_iii_posl - Površina_iii_posl_sac, 2)
                                    If Površina_iii_posl < 0 Then Površina_iii_posl = 0
                                    DataGridView1.Rows(iii + 1).Cells(9).Value = Površina_iii_posl.ToString
                                    ' The lower neighbour's cell 8 part was only written to the
                                    ' grid and never kept in the local sum, so it is read back
                                    ' from cell 8 of row iii + 1 before the cell 9 part is added.
                                    oblaganja_stepenica_upola_zidovi = CDbl(DataGridView1.Rows(iii + 1).Cells(8).Value) + Površina_iii_posl
                                    DataGridView1.Rows(iii + 1).Cells(16).Value = oblaganja_stepenica_upola_zidovi.ToString
                                End If

                            End If
                        End If

                    Else
                        ' Sloped walls above 2: pravac_Karc is the cross-section up to height 2,
                        ' computed as width × 2 + 2 × 2 × tan, and cell 8 is that area times cell
                        ' 4.
                        Dim pravac_Karc As Double = 0
                        Dim pored_A_B As Double = 0
                        Dim popravka As Double = Math.PI / 180
                        Dim pored_copor As Double = Math.Tan(((90 - kut_beta) * popravka))
                        Dim donja_karc As Double = 2
                        pored_A_B = donja_karc * pored_copor
                        pravac_Karc = iiii * 2 + 2 * pored_A_B
                        Ukupno_B = d_iskopa_od_do * pravac_Karc

                        Ukupno_B = Math.Round(Ukupno_B, 2)
                        DataGridView1.Rows(iii).Cells(8).Value = Ukupno_B.ToString
                        Dim pravac_Karc_vertikala As Double = 0
                        Dim Ukupno_B_obloge_zidov_jame As Double = 0
                        Dim pored_A_B_vertikala As Double = 0
                        Dim visina_obloge_zidova As Double = iiiii
                        pored_A_B_vertikala = visina_obloge_zidova * pored_copor
                        ' Full cross-section at the cell 2 height, using the same width × h + h ×
                        ' h × tan formula. Subtracting the height-2 part leaves the band between 2
                        ' and the full height. For example, tan 30°, width 1.0 and height 3 give
                        ' 8.196 − 4.309 = 3.887, so cell 4 = 10 yields cell 8 = 43.09 and cell 9 =
                        ' 38.87, which add up to the full trapezoid.
                        pravac_Karc_vertikala = iiii * iiiii + iiiii * pored_A_B_vertikala

                        Ukupno_B_obloge_zidov_jame = pravac_Karc_vertikala - pravac_Karc

                        Količina_nasipnog = d_iskopa_od_do * Ukupno_B_obloge_zidov_jame
                        Količina_nasipnog = Math.Round(Količina_nasipnog, 2)
                        DataGridView1.Rows(iii).Cells(9).Value = Količina_nasipnog.ToString
                        'oblaganje stepenica
                        If ListBox1.Items(iii_m - 1) = "1" Then
                            If pro_okna = True Then
                                'oblaganje stepenica
                                Dim prozor_d As Double = CDbl(ListBox2.Items(iii_m - 1)) / 100  'duzina prozora x širina 
                                Dim prozor_db As Double = CDbl(ListBox3.Items(iii_m - 1)) / 100
                                Dim Površina_ii_m_prv As Double = (prozor_d + pro_okna_sirina) * (prozor_db + pro_okna_sirina) * 2
                                Dim Površina_ii_m_sac As Double = iiii * iiii * 2
                                Površina_ii_m_prv = Math.Round(Površina_ii_m_prv - Površina_ii_m_sac, 2)
                                If Površina_ii_m_prv < 0 Then Površina_ii_m_prv = 0
                                DataGridView1.Rows(iii - 1).Cells(8).Value = Površina_ii_m_prv.ToString

                                oblaganja_stepenica_upola_zidovi = Površina_ii_m_prv

                                If iii_m = ii_m - 2 Then
                                    Dim prozor_d_1 As Double = CDbl(ListBox2.Items(iii_m + 1)) / 100  'duzina prozora x širina 
                                    Dim prozor_db_1 As Double = CDbl(ListBox3.Items(iii_m + 1)) / 100
                                    Dim Površina_iii_posl As Double = (prozor_d_1 + pro_okna_sirina) * (prozor_db_1 + pro_okna_sirina) * (2)
                                    Dim Površina_iii_posl_sac As Double = iiii * iiii * 2
                                    Površina_iii_posl = Math.Round(Površina_iii_posl - Površina_iii_posl_sac, 2)
                                    If Površina_iii_posl < 0 Then Površina_iii_posl = 0
                                    DataGridView1.Rows(iii + 1).Cells(8).Value = Površina_iii_posl.ToString
                                End If

                            End If
                        End If
                        If ListBox1.Items(iii_m - 1) = "1" Then
                            If pro_okna = True Then
                                'oblaganje zida
                                Dim prozor_d As Double = CDbl(ListBox2.Items(iii_m - 1)) / 100  'duzina prozora x širina 
                                Dim prozor_db As Double = CDbl(ListBox3.Items(iii_m - 1)) / 100
                                Dim Površina_ii_m_prv As Double = (prozor_d + pro_okna_sirina) * (prozor_db + pro_okna_sirina) * (iiiii - 2)
                                Dim Površina_ii_m_sac As Double = iiii * iiii * (iiiii - 2)
                                Površina_ii_m_prv = Math.Round(Površina_ii_m_prv - Površina_ii_m_sac, 2)
                                If Površina_ii_m_prv < 0 Then Površina_ii_m_prv = 0
                                DataGridView1.Rows(iii - 1).Cells(9).Value = Površina_ii_m_prv.ToString
                                oblaganja_stepenica_upola_zidovi += Površina_ii_m_prv
                                DataGridView1.Rows(iii - 1).Cells(16).Value = oblaganja_stepenica_upola_zidovi.ToString

                                If iii_m = ii_m - 2 Then
                                    Dim prozor_d_1 As Double = CDbl(ListBox2.Items(iii_m + 1)) / 100  'duzina prozora x širina 
                                    Dim prozor_db_1 As Double = CDbl(ListBox3.Items(iii_m + 1)) / 100
                                    Dim Površina_iii_posl As Double = (prozor_d_1 + pro_okna_sirina) * (prozor_db_1 + pro_okna_sirina) * (iiiii - 2)
                                    Dim Površina_iii_posl_sac As Double = iiii * iiii * (iiiii - 2)
                                    Površina_iii_posl = Math.Round(Površina_iii_posl - Površina_iii_posl_sac, 2)
                                    If Površina_iii_posl < 0 Then Površina_iii_posl = 0
                                    DataGridView1.Rows(iii + 1).Cells(9).Value = Površina_iii_posl.ToString
                                    ' As in the vertical branch, the lower neighbour's cell 8 part
                                    ' is re-read from the grid because the local sum only holds
                                    ' the upper neighbour's value.
                                    oblaganja_stepenica_upola_zidovi = CDbl(DataGridView1.Rows(iii + 1).Cells(8).Value) + Površina_iii_posl
                                    DataGridView1.Rows(iii + 1).Cells(16).Value = oblaganja_stepenica_upola_zidovi.ToString
                                End If

                            End If
                        End If
                    End If
                End If

                'zapremina podloge

                zapremina_podloge = 0

                ' Cell 10: the layer height is the cell 5 value × 0.001 plus OBLOGA_ISKOP, times
                ' the plan area ii when walls are vertical.
                If kut_beta = 90 Then
                    zapremina_podloge = Math.Round(((precnik_cijevi * 0.001) + OBLOGA_ISKOP) * ii, 2)
                    DataGridView1.Rows(iii).Cells(10).Value = zapremina_podloge.ToString

                Else
                    ' With sloped walls the base width is first narrowed by the slope offset over
                    ' d_iskopa_pocetni on both sides (width − 2 × d_iskopa_pocetni × tan). A
                    ' trapezoid of the layer height is then built on that narrowed width and
                    ' multiplied by cell 4.
                    Dim Hipotenuza_A As Double = 0
                    Dim pored_A_B As Double = 0
                    Dim popravka As Double = Math.PI / 180
                    Dim pored_copor As Double = Math.Tan(((90 - kut_beta) * popravka))
                    Dim donja_karc As Double = d_iskopa_pocetni
                    pored_A_B = donja_karc * pored_copor
                    pored_A_B = pored_A_B * 2
                    ' This narrowed width is rounded to two places before use. The vertical branch
                    ' has no such intermediate rounding.
                    Hipotenuza_A = Math.Round((iiii - pored_A_B), 2)    'sredina

                    Dim Hipotenuza_B As Double = 0
                    Dim pored_A_B_1 As Double = 0
                    Dim if_vertikalno As Double = (precnik_cijevi * 0.001) + OBLOGA_ISKOP

                    pored_A_B_1 = if_vertikalno * pored_copor
                    Hipotenuza_B = (Hipotenuza_A * if_vertikalno) + (if_vertikalno * pored_A_B_1)
                    zapremina_podloge = Hipotenuza_B * d_iskopa_od_do
                    zapremina_podloge = Math.Round(zapremina_podloge, 2)

                    DataGridView1.Rows(iii).Cells(10).Value = zapremina_podloge.ToString

                End If

                ' Cell 11 is a circular cross-section of diameter cell 5 × 0.001 times cell 4; for
                ' example 200 mm over 10 m gives π × 0.1² × 10 ≈ 0.31.
                x = 0

                x = (precnik_cijevi * 0.001) / 2
                x = x * x
                x = x * Math.PI * d_iskopa_od_do
                x = Math.Round(x, 2)
                DataGridView1.Rows(iii).Cells(11).Value = x.ToString

                'materijal za izradu podloge
                materijal_podloge = 0
                ' Cell 12 is cell 10 minus the circular volume in cell 11 and can come out
                ' negative, because nothing clamps it.
                materijal_podloge = Math.Round(zapremina_podloge - x, 2)
                DataGridView1.Rows(iii).Cells(12).Value = materijal_podloge.ToString

                'zapremina zamene (nasip)

                zapremina_zamene = 0

                ' Cell 13 uses d_iskopa_pocetni as its height: height × plan area for vertical
                ' walls, or the width × h + h × h × tan trapezoid times cell 4 for sloped walls.
                If kut_beta = 90 Then
                    zapremina_zamene = Math.Round(d_iskopa_pocetni * ii, 2)
                    DataGridView1.Rows(iii).Cells(13).Value = zapremina_zamene.ToString
                Else
                    Dim popravka As Double = Math.PI / 180
                    Dim pored_copor As Double = Math.Tan(((90 - kut_beta) * popravka))
                    Dim pored_A_B As Double = 0
                    Dim Hipotenuza_B As Double = 0
                    Dim donja_karc As Double = d_iskopa_pocetni

                    pored_A_B = donja_karc * pored_copor
                    Hipotenuza_B = (iiii * donja_karc) + (donja_karc * pored_A_B)
                    zapremina_zamene = Hipotenuza_B * d_iskopa_od_do
                    zapremina_zamene = Math.Round(zapremina_zamene, 2)
                    DataGridView1.Rows(iii).Cells(13).Value = zapremina_zamene.ToString
                End If

                ' Cell 14 takes the cell 3 value as its height, computes the full volume the same
                ' way as cell 13, and subtracts cells 10 and 13 from it. It can therefore go
                ' negative when those layers exceed the cell 3 volume.
                zapremina_zatrpavanja = 0
                x = 0
                If kut_beta = 90 Then
                    ' Cell 3 is multiplied directly from the grid through a late-bound conversion,
                    ' so a non-numeric cell 3 makes this statement fail and be skipped, leaving
                    ' cell 14 unchanged.
                    x = ii * DataGridView1.Rows(iii).Cells(3).Value
                    zapremina_zatrpavanja = Math.Round(x - zapremina_podloge - zapremina_zamene, 2)
                    DataGridView1.Rows(iii).Cells(14).Value = zapremina_zatrpavanja.ToString
                Else
                    Dim Hipotenuza_B As Double = 0
                    Dim pored_A_B As Double = 0
                    Dim popravka As Double = Math.PI / 180
                    Dim pored_copor As Double = Math.Tan(((90 - kut_beta) * popravka))
                    Dim donja_karc As Double = DataGridView1.Rows(iii).Cells(3).Value

                    pored_A_B = donja_karc * pored_copor
                    Hipotenuza_B = (iiii * DataGridView1.Rows(iii).Cells(3).Value) + (DataGridView1.Rows(iii).Cells(3).Value * pored_A_B)
                    x = d_iskopa_od_do * Hipotenuza_B
                    zapremina_zatrpavanja = Math.Round(x - zapremina_podloge - zapremina_zamene, 2)
                    DataGridView1.Rows(iii).Cells(14).Value = zapremina_zatrpavanja.ToString
                End If

                x = 0

                ' Cell 15 is both wall faces (2 × height × cell 4) only when razupiranje is set,
                ' cell 2 exceeds min_razupiranja and walls are vertical. With sloped walls and the
                ' same condition met, cell 15 is left as it was. In every other case it is set to
                ' 0.
                If razupiranje = True And iiiii > min_razupiranja Then
                    If kut_beta = 90 Then
                        x = d_iskopa_od_do * iiiii * 2
                        x = Math.Round(x, 2)
                        DataGridView1.Rows(iii).Cells(15).Value = x.ToString
                    End If
                Else
                    DataGridView1.Rows(iii).Cells(15).Value = x.ToString
                End If

                iiii = 0
                ' Cell 16 of the section row is cell 8 + cell 9 − cell 14. It reads cells 8 and 9
                ' back as text from the grid, so it uses the rounded values written above. It also
                ' reuses iiii, which is no longer the width.
                iiii = CDbl(DataGridView1.Rows(iii).Cells(8).Value) + CDbl(DataGridView1.Rows(iii).Cells(9).Value) - zapremina_zatrpavanja
                iiii = Math.Round(iiii, 2)
                DataGridView1.Rows(iii).Cells(16).Value = iiii.ToString

                ' Column totals are rebuilt from scratch on every section pass over rows 0 to
                ' ii_m. Earlier passes therefore write partial totals, and only the last pass
                ' leaves totals that include every section.
                Dim UK_1 As Double = 0
                Dim UD_1 As Double = 0
                Dim UE_1 As Double = 0
                Dim UF_1 As Double = 0
                Dim UG_1 As Double = 0
                Dim UH_1 As Double = 0
                Dim UI_1 As Double = 0
                Dim UJ_1 As Double = 0
                Dim UQ_1 As Double = 0
                For iii_m_p_2 = 0 To ii_m
                    ' Cells holding an empty string or vbEmpty are skipped. Any other text is
                    ' normalised to the culture separator and then added through an implicit
                    ' string-to-Double conversion, so a non-numeric cell makes the += fail and be
                    ' skipped.
                    If DataGridView1.Rows(iii_m_p_2).Cells(4).Value = "" Or DataGridView1.Rows(iii_m_p_2).Cells(4).Value = vbEmpty Then
                    Else
                        Dim tekst_4_gl As String = DataGridView1.Rows(iii_m_p_2).Cells(4).Value
                        ' The same 0.6 probe as at the top of the pass decides which separator
                        ' this column's text is converted to.
                        Dim decimalni_sep_4_gl As Double = 0.6

                        If Mid(decimalni_sep_4_gl.ToString, 2, 1) = "." Then
                            tekst_4_gl = tekst_4_gl.Replace(",", ".")
                        End If
                        If Mid(decimalni_sep_4_gl.ToString, 2, 1) = "," Then
                            tekst_4_gl = tekst_4_gl.Replace(".", ",")
                        End If
                        ' UK_1 totals cell 4. The blocks that follow total cells 7, 8, 9, 12, 13,
                        ' 14, 15 and 16 in the same way. Cells 10 and 11 are not totalled.
                        UK_1 += tekst_4_gl
                    End If

                    If DataGridView1.Rows(iii_m_p_2).Cells(7).Value = "" Or DataGridView1.Rows(iii_m_p_2).Cells(7).Value = vbEmpty Then
                    Else
                        Dim tekst_7_gl As String = DataGridView1.Rows(iii_m_p_2).Cells(7).Value
                        Dim decimalni_sep_7_gl As Double = 0.6

                        If Mid(decimalni_sep_7_gl.ToString, 2, 1) = "." Then
                            tekst_7_gl = tekst_7_gl.Replace(",", ".")
                        End If
                        If Mid(decimalni_sep_7_gl.ToString, 2, 1) = "," Then
                            tekst_7_gl = tekst_7_gl.Replace(".", ",")
                        End If
                        UD_1 += tekst_7_gl
                    End If


                    If DataGridView1.Rows(iii_m_p_2).Cells(8).Value = "" Or DataGridView1.Rows(iii_m_p_2).Cells(8).Value = vbEmpty Then
                    Else
                        Dim tekst_8_gl As String = DataGridView1.Rows(iii_m_p_2).Cells(8).Value
                        Dim decimalni_sep_8_gl As Double = 0.6

                        If Mid(decimalni_sep_8_gl.ToString, 2, 1) = "." Then
                            tekst_8_gl = tekst_8_gl.Replace(",", ".")
                        End If
                        If Mid(decimalni_sep_8_gl.ToString, 2, 1) = "," Then
                            tekst_8_gl = tekst_8_gl.Replace(".", ",")
                        End If
                        UE_1 += tekst_8_gl
                    End If


                    If DataGridView1.Rows(iii_m_p_2).Cells(9).Value = "" Or DataGridView1.Rows(iii_m_p_2).Cells(9).Value = vbEmpty Then
                    Else
                        Dim tekst_9_gl As String = DataGridView1.Rows(iii_m_p_2).Cells(9).Value
                        Dim decimalni_sep_9_gl As Double = 0.6

                        If Mid(decimalni_sep_9_gl.ToString, 2, 1) = "." Then
                            tekst_9_gl = tekst_9_gl.Replace(",", ".")
                        End If
                        If Mid(decimalni_sep_9_gl.ToString, 2, 1) = "," Then
                            tekst_9_gl = tekst_9_gl.Replace(".", ",")
                        End If
                        UF_1 += tekst_9_gl
                    End If

                    If DataGridView1.Rows(iii_m_p_2).Cells(12).Value = "" Or DataGridView1.Rows(iii_m_p_2).Cells(12).Value = vbEmpty Then
                    Else
                        Dim tekst_12_gl As String = DataGridView1.Rows(iii_m_p_2).Cells(12).Value
                        Dim decimalni_sep_12_gl As Double = 0.6

                        If Mid(decimalni_sep_12_gl.ToString, 2, 1) = "." Then
                            tekst_12_gl = tekst_12_gl.Replace(",", ".")
                        End If
                        If Mid(decimalni_sep_12_gl.ToString, 2, 1) = "," Then
                            tekst_12_gl = tekst_12_gl.Replace(".", ",")
                        End If
                        UG_1 += tekst_12_gl
                    End If


                    If DataGridView1.Rows(iii_m_p_2).Cells(13).Value = "" Or DataGridView1.Rows(iii_m_p_2).Cells(13).Value = vbEmpty Then
                    Else
                        Dim tekst_13_gl As String = DataGridView1.Rows(iii_m_p_2).Cells(13).Value
                        Dim decimalni_sep_13_gl As Double = 0.6

                        If Mid(decimalni_sep_13_gl.ToString, 2, 1) = "." Then
                            tekst_13_gl = tekst_13_gl.Replace(",", ".")
                        End If
                        If Mid(decimalni_sep_13_gl.ToString, 2, 1) = "," Then
                            tekst_13_gl = tekst_13_gl.Replace(".", ",")
                        End If
                        UH_1 += tekst_13_gl
                    End If


                    If DataGridView1.Rows(iii_m_p_2).Cells(14).Value = "" Or DataGridView1.Rows(iii_m_p_2).Cells(14).Value = vbEmpty Then
                    Else
                        Dim tekst_14_gl As String = DataGridView1.Rows(iii_m_p_2).Cells(14).Value
                        Dim decimalni_sep_14_gl As Double = 0.6

                        If Mid(decimalni_sep_14_gl.ToString, 2, 1) = "." Then
                            tekst_14_gl = tekst_14_gl.Replace(",", ".")
                        End If
                        If Mid(decimalni_sep_14_gl.ToString, 2, 1) = "," Then
                            tekst_14_gl = tekst_14_gl.Replace(".", ",")
                        End If
                        UI_1 += tekst_14_gl
                    End If


                    If DataGridView1.Rows(iii_m_p_2).Cells(15).Value = "" Or DataGridView1.Rows(iii_m_p_2).Cells(15).Value = vbEmpty Then
                    Else
                        Dim tekst_15_gl As String = DataGridView1.Rows(iii_m_p_2).Cells(15).Value
                        Dim decimalni_sep_15_gl As Double = 0.6

                        If Mid(decimalni_sep_15_gl.ToString, 2, 1) = "." Then
                            tekst_15_gl = tekst_15_gl.Replace(",", ".")
                        End If
                        If Mid(decimalni_sep_15_gl.ToString, 2, 1) = "," Then
                            tekst_15_gl = tekst_15_gl.Replace(".", ",")
                        End If
                        UJ_1 += tekst_15_gl
                    End If


                    ' Cell 16 includes both the section rows and the neighbour rows written
                    ' earlier, so the neighbour volumes count toward its total.
                    If DataGridView1.Rows(iii_m_p_2).Cells(16).Value = "" Or DataGridView1.Rows(iii_m_p_2).Cells(16).Value = vbEmpty Then
                    Else
                        Dim tekst_16_gl As String = DataGridView1.Rows(iii_m_p_2).Cells(16).Value
                        Dim decimalni_sep_16_gl As Double = 0.6

                        If Mid(decimalni_sep_16_gl.ToString, 2, 1) = "." Then
                            tekst_16_gl = tekst_16_gl.Replace(",", ".")
                        End If
                        If Mid(decimalni_sep_16_gl.ToString, 2, 1) = "," Then
                            tekst_16_gl = tekst_16_gl.Replace(".", ",")
                        End If
                        UQ_1 += tekst_16_gl
                    End If
                Next

                'kraj
                DataGridView1.Rows(ii_m + 2).Cells(0).Value = "SUMA"
                ' The totals row sits two rows past ii_m, marked "SUMA" in cell 0, with each total
                ' in the same column it sums. Its position depends only on list2_count_za_iskop
                ' and not on how many sections ListBox5 holds.
                DataGridView1.Rows(ii_m + 2).Cells(4).Value = UK_1.ToString
                DataGridView1.Rows(ii_m + 2).Cells(7).Value = UD_1.ToString
                DataGridView1.Rows(ii_m + 2).Cells(8).Value = UE_1.ToString
                DataGridView1.Rows(ii_m + 2).Cells(9).Value = UF_1.ToString
                DataGridView1.Rows(ii_m + 2).Cells(12).Value = UG_1.ToString
                DataGridView1.Rows(ii_m + 2).Cells(13).Value = UH_1.ToString
                DataGridView1.Rows(ii_m + 2).Cells(14).Value = UI_1.ToString
                DataGridView1.Rows(ii_m + 2).Cells(15).Value = UJ_1.ToString
                DataGridView1.Rows(ii_m + 2).Cells(16).Value = UQ_1.ToString
            Next
        End If
    End Sub

End Class
