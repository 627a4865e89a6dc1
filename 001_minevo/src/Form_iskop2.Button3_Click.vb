' Recomputes, on a button click, the quantity columns of DataGridView1 for each section row and
' then column totals in a summary row. Section rows sit at odd indexes 1, 3, 5 and so on, one per
' item of ListBox5. When ListBox1 flags it and pro_okna is set, the even row above a section, and
' the row after the last section, take opening amounts built from ListBox2 and ListBox3. Each
' section's columns 2 to 6, with kut_beta, obrub, OBLOGA_ISKOP, razupiranje and min_razupiranja,
' feed columns 7 to 16, and every result is rounded to two decimals and stored as text. Later
' steps read back cells written by earlier ones, so the order of the blocks matters, and the
' totals pass reruns after every section.
Partial Class Form_iskop2
    Inherits System.Windows.Forms.Form

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        ' A statement that throws is skipped and the next one runs, so a missing row, an empty or
        ' non-numeric cell or a ListBox index out of range leaves that one target unwritten
        ' instead of stopping the whole recalculation.
        On Error Resume Next
        ' Grid row of the current section; stepping by 2 leaves the even row between sections free
        ' for the opening amounts written to row r - 1.
        Dim redak_dionice As Integer = 1

        ' One pass per ListBox5 item: with 3 items the section rows are 1, 3 and 5.
        For i = 0 To ListBox5.Items.Count - 1
            If i = 0 Then
                redak_dionice = 1
            Else
                redak_dionice = redak_dionice + 2
            End If

            ' Adds the NumericUpDown1 value to the stored depth on every click, so clicking twice
            ' with 0.5 takes a depth of 2 to 3; every amount below is derived from this new depth.
            DataGridView1.Rows(redak_dionice).Cells(2).Value = DataGridView1.Rows(redak_dionice).Cells(2).Value + NumericUpDown1.Value

            Dim redak As Integer = redak_dionice

            Dim broj7 As Double = 0.6

            ' The second character of 0.6 as text is the current culture's decimal separator, "."
            ' or ","; the replaces rewrite cells 2, 3 and 6 to that separator so the Double
            ' conversions further down parse them under the same culture.
            If Mid(broj7.ToString, 2, 1) = "." Then
                DataGridView1.Rows(redak).Cells(2).Value = DataGridView1.Rows(redak).Cells(2).Value.Replace(",", ".")
            End If
            If Mid(broj7.ToString, 2, 1) = "," Then
                DataGridView1.Rows(redak).Cells(2).Value = DataGridView1.Rows(redak).Cells(2).Value.Replace(".", ",")
            End If

            If Mid(broj7.ToString, 2, 1) = "." Then
                DataGridView1.Rows(redak).Cells(3).Value = DataGridView1.Rows(redak).Cells(3).Value.Replace(",", ".")
                DataGridView1.Rows(redak).Cells(6).Value = DataGridView1.Rows(redak).Cells(6).Value.Replace(",", ".")
            End If
            If Mid(broj7.ToString, 2, 1) = "," Then
                DataGridView1.Rows(redak).Cells(3).Value = DataGridView1.Rows(redak).Cells(3).Value.Replace(".", ",")
                DataGridView1.Rows(redak).Cells(6).Value = DataGridView1.Rows(redak).Cells(6).Value.Replace(".", ",")
            End If

            ' obrub enters the sloped layer width and the base plate volume; count_list2 fixes the
            ' last section row, count_list2 - 2, the row range summed into the totals and the row
            ' that holds them.
            Dim obrub As Double = d_iskopa_za_iskop
            Dim count_list2 As Integer = list2_count_za_iskop

            Dim r As Integer = redak

            ' broj3 is the section depth, used for the split at 2 and the min_razupiranja test;
            ' broj4 multiplies every cross-section; broj1 is scaled by 0.001 for cells 10 and 11;
            ' broj8 is a width that is also squared in the opening amounts.
            Dim broj3 As Double = DataGridView1.Rows(r).Cells(2).Value
            Dim broj4 As Double = DataGridView1.Rows(r).Cells(4).Value

            Dim broj1 As Double = DataGridView1.Rows(r).Cells(5).Value
            Dim broj8 As Double = DataGridView1.Rows(r).Cells(6).Value

            Dim broj9 As Double = 0
            ' Column 7 is broj8 × broj4; with 2 and 6 it is 12, the area reused as a factor by the
            ' vertical-wall formulas below.
            broj9 = Math.Round((broj8 * broj4), 2)
            ' Results are stored through ToString under the current culture, so their separator
            ' matches what the later Double reads and the totals pass expect.
            DataGridView1.Rows(r).Cells(7).Value = broj9.ToString

            Dim broj5 As Double = 0
            Dim broj6 As Double = 0

            'pravokutna obloga
            If broj3 <= 2 Then
                ' Vertical walls put the whole depth into cell 8 and 0 into cell 9: area 12 at
                ' depth 1.5 gives 18.
                If kut_beta = 90 Then
                    broj5 = broj9 * broj3
                    broj5 = Math.Round(broj5, 2)
                    DataGridView1.Rows(r).Cells(8).Value = broj5.ToString
                    DataGridView1.Rows(r).Cells(9).Value = broj6.ToString

                    ' ListBox1, ListBox2 and ListBox3 are indexed like grid rows, so item r - 1
                    ' describes the row above the section; only the text "1" there, with pro_okna
                    ' set, writes that row's amounts.
                    If ListBox1.Items(r - 1) = "1" Then

                        If pro_okna Then
                            Dim sirina_pro_okna As Double = ListBox2.Items(r - 1) / 100
                            Dim visina_pro_okna As Double = ListBox3.Items(r - 1) / 100

                            Dim i1 As Double
                            Dim i2 As Double
                            ' The opening volume is the widened rectangle, ListBox2 and ListBox3
                            ' values over 100 each plus pro_okna_sirina, times depth, less the
                            ' square broj8 × broj8 times depth. With 120, 150, 0.5, broj8 1 and
                            ' depth 2: 1.7 × 2.0 × 2 = 6.8, less 2, gives 4.8.
                            i1 = (sirina_pro_okna + pro_okna_sirina) * (visina_pro_okna + pro_okna_sirina) * broj3
                            i2 = broj8 * broj8 * broj3
                            i1 = Math.Round(i1 - i2, 2)
                            ' A negative result, where the square is larger than the widened
                            ' opening, is stored as 0.
                            If i1 < 0 Then
                                i1 = 0
                            End If
                            DataGridView1.Rows(r - 1).Cells(8).Value = i1.ToString
                            DataGridView1.Rows(r - 1).Cells(9).Value = broj6.ToString
                            ' Cell 16 of the row above equals cell 8 because a shallow section
                            ' puts nothing into its cell 9.
                            DataGridView1.Rows(r - 1).Cells(16).Value = i1.ToString

                            ' Only the last section also fills the row after it, from ListBox
                            ' items r + 1; with count_list2 7 that is section row 5 writing row 6.
                            If r = count_list2 - 2 Then
                                Dim sirina_pro_okna1 As Double = ListBox2.Items(r + 1) / 100
                                Dim visina_pro_okna1 As Double = ListBox3.Items(r + 1) / 100

                                Dim i3 As Double
                                Dim i4 As Double
                                i3 = (sirina_pro_okna1 + pro_okna_sirina) * (visina_pro_okna1 + pro_okna_sirina) * broj3
                                i4 = broj8 * broj8 * broj3
                                i3 = Math.Round(i3 - i4, 2)
                                If i3 < 0 Then
                                    i3 = 0
                                End If
                                DataGridView1.Rows(r + 1).Cells(8).Value = i3.ToString
                                DataGridView1.Rows(r + 1).Cells(9).Value = broj6.ToString

                                DataGridView1.Rows(r + 1).Cells(16).Value = i3.ToString
                            End If
                        End If
                    End If
                Else
                    'kut
                    Dim d As Double = 0
                    Dim tanKut As Double = 0
                    Dim f As Double = 0
                    ' kut_beta is taken from horizontal, so 90 - kut_beta is the lean from
                    ' vertical in radians; each side widens by depth × tan of that lean.
                    f = (90 - kut_beta) * (Math.PI / 180)
                    tanKut = Math.Tan(f)
                    Dim obrub_otkop As Double = broj3
                    tanKut = obrub_otkop * tanKut
                    'jedna strana
                    d = broj8 * broj3 + broj3 * tanKut
                    ' The cross-section is depth × (broj8 + depth × tan), times broj4. With
                    ' kut_beta 60, depth 2, broj8 1 and broj4 6: tan 30° ≈ 0.5774, 2 × (1 +
                    ' 1.1547) = 4.309, × 6 = 25.86.
                    broj5 = broj4 * d
                    broj5 = Math.Round(broj5, 2)
                    DataGridView1.Rows(r).Cells(8).Value = broj5.ToString
                    DataGridView1.Rows(r).Cells(9).Value = broj6.ToString

                    If ListBox1.Items(r - 1) = "1" Then

                        ' Opening amounts for a sloped shallow section use the same rectangular
                        ' formula as the vertical case, with no slope term.
                        If pro_okna Then
                            Dim sirina_pro_okna As Double = ListBox2.Items(r - 1) / 100
                            Dim visina_pro_okna As Double = ListBox3.Items(r - 1) / 100

                            Dim i1 As Double
                            Dim i2 As Double
                            i1 = (sirina_pro_okna + pro_okna_sirina) * (visina_pro_okna + pro_okna_sirina) * broj3
                            i2 = broj8 * broj8 * broj3
                            i1 = Math.Round(i1 - i2, 2)
                            If i1 < 0 Then
                                i1 = 0
                            End If
                            DataGridView1.Rows(r - 1).Cells(8).Value = i1.ToString
                            DataGridView1.Rows(r - 1).Cells(9).Value = broj6.ToString
                            DataGridView1.Rows(r - 1).Cells(16).Value = i1.ToString

                            If r = count_list2 - 2 Then
                                Dim sirina_pro_okna1 As Double = ListBox2.Items(r + 1) / 100
                                Dim visina_pro_okna1 As Double = ListBox3.Items(r + 1) / 100

                                Dim i3 As Double
                                Dim i4 As Double
                                i3 = (sirina_pro_okna1 + pro_okna_sirina) * (visina_pro_okna1 + pro_okna_sirina) * broj3
                                i4 = broj8 * broj8 * broj3
                                i3 = Math.Round(i3 - i4, 2)
                                If i3 < 0 Then
                                    i3 = 0
                                End If
                                DataGridView1.Rows(r + 1).Cells(8).Value = i3.ToString
                                DataGridView1.Rows(r + 1).Cells(9).Value = broj6.ToString
                                DataGridView1.Rows(r + 1).Cells(16).Value = i3.ToString
                            End If
                        End If
                    End If

                End If


            End If

            'povratna obloga
            If broj3 > 2 Then
                ' A depth above 2 is split: cell 8 takes the first 2 of depth and cell 9 the rest.
                ' Example: area 12 and depth 3.5 give 24 and 18.
                Dim broj10 As Double = 0
                If kut_beta = 90 Then

                    broj5 = broj9 * 2
                    broj5 = Math.Round(broj5, 2)
                    DataGridView1.Rows(r).Cells(8).Value = broj5.ToString
                    broj6 = broj9 * (broj3 - 2)
                    broj6 = Math.Round(broj6, 2)
                    DataGridView1.Rows(r).Cells(9).Value = broj6.ToString

                    ' The row above is split like the section: this first block writes the part
                    ' for the top 2 of depth into cell 8 and keeps it in broj10 for the sum.
                    If ListBox1.Items(r - 1) = "1" Then

                        If pro_okna Then
                            Dim sirina_pro_okna As Double = ListBox2.Items(r - 1) / 100
                            Dim visina_pro_okna As Double = ListBox3.Items(r - 1) / 100

                            Dim i1 As Double
                            Dim i2 As Double
                            ' The top part uses a fixed depth of 2 in place of the section depth,
                            ' matching cell 8 of the section row.
                            i1 = (sirina_pro_okna + pro_okna_sirina) * (visina_pro_okna + pro_okna_sirina) * 2
                            i2 = broj8 * broj8 * 2
                            i1 = Math.Round(i1 - i2, 2)
                            If i1 < 0 Then
                                i1 = 0
                            End If
                            DataGridView1.Rows(r - 1).Cells(8).Value = i1.ToString
                            broj10 = i1

                            ' For the last section the row after it gets its top part in cell 8
                            ' here; the second block reads that cell back, so this block has to
                            ' run first.
                            If r = count_list2 - 2 Then
                                Dim sirina_pro_okna1 As Double = ListBox2.Items(r + 1) / 100
                                Dim visina_pro_okna1 As Double = ListBox3.Items(r + 1) / 100

                                Dim i3 As Double
                                Dim i4 As Double
                                i3 = (sirina_pro_okna1 + pro_okna_sirina) * (visina_pro_okna1 + pro_okna_sirina) * 2
                                i4 = broj8 * broj8 * 2
                                i3 = Math.Round(i3 - i4, 2)
                                If i3 < 0 Then
                                    i3 = 0
                                End If
                                DataGridView1.Rows(r + 1).Cells(8).Value = i3.ToString
                            End If
                        End If
                    End If

                    ' The second block, under the same condition, fills cell 9 with the part below
                    ' depth 2 and puts the sum of both parts into cell 16. With a widened area of
                    ' 3.4, a square of 1 and depth 3.5: top (3.4 - 1) × 2 = 4.8, rest (3.4 - 1) ×
                    ' 1.5 = 3.6, so cell 16 is 8.4.
                    If ListBox1.Items(r - 1) = "1" Then

                        If pro_okna Then
                            Dim sirina_pro_okna2 As Double = ListBox2.Items(r - 1) / 100
                            Dim visina_pro_okna2 As Double = ListBox3.Items(r - 1) / 100

                            Dim i3 As Double
                            Dim i4 As Double
                            i3 = (sirina_pro_okna2 + pro_okna_sirina) * (visina_pro_okna2 + pro_okna_sirina) * (broj3 - 2)
                            i4 = broj8 * broj8 * (broj3 - 2)
                            i3 = Math.Round(i3 - i4, 2)
                            If i3 < 0 Then
                                i3 = 0
                            End If
                            DataGridView1.Rows(r - 1).Cells(9).Value = i3.ToString
                            broj10 = (broj10 + i3)
                            DataGridView1.Rows(r - 1).Cells(16).Value = broj10.ToString
                            If r = count_list2 - 2 Then
                                Dim sirina_pro_okna3 As Double = ListBox2.Items(r + 1) / 100
                                Dim visina_pro_okna3 As Double = ListBox3.Items(r + 1) / 100

                                Dim i5 As Double
                                Dim i6 As Double
                                i5 = (sirina_pro_okna3 + pro_okna_sirina) * (visina_pro_okna3 + pro_okna_sirina) * (broj3 - 2)
                                i6 = broj8 * broj8 * (broj3 - 2)
                                i5 = Math.Round(i5 - i6, 2)
                                If i5 < 0 Then
                                    i5 = 0
                                End If
                                DataGridView1.Rows(r + 1).Cells(9).Value = i5.ToString
                                ' Cell 16 of the next row adds the cell 8 value written by the
                                ' first block, read back from the grid as a Double.
                                broj10 = CDbl(DataGridView1.Rows(r + 1).Cells(8).Value) + i5
                                DataGridView1.Rows(r + 1).Cells(16).Value = broj10.ToString
                            End If
                        End If
                    End If

                Else
                    'kut

                    Dim broj1b As Double = 0
                    Dim broj2b As Double = 0
                    Dim gradBB As Double = 0
                    ' The top 2 of depth is taken as its own sloped section: 2 × broj8 + 2 × (2 ×
                    ' tan), times broj4, into cell 8.
                    gradBB = (90 - kut_beta) * (Math.PI / 180)
                    broj2b = Math.Tan(gradBB)
                    Dim broj3b As Double = 2
                    broj2b = broj3b * broj2b
                    broj1b = broj8 * 2 + 2 * broj2b
                    broj5 = broj4 * broj1b
                    broj5 = Math.Round(broj5, 2)
                    DataGridView1.Rows(r).Cells(8).Value = broj5.ToString

                    Dim broj1c As Double = 0
                    Dim broj2c As Double = 0
                    Dim broj3c As Double = 0
                    Dim broj4c As Double = broj3
                    broj3c = broj4c * Math.Tan(gradBB)
                    ' The whole depth's sloped section less the top-2 part gives cell 9. With tan
                    ' 30°, broj8 1, depth 3 and broj4 6: whole 3 + 3 × 1.732 = 8.196, top 2 + 2 ×
                    ' 1.155 = 4.309, so cell 8 is 25.86 and cell 9 is 23.32.
                    broj1c = broj8 * (broj3) + (broj3) * broj3c
                    broj2c = broj1c - broj1b
                    broj6 = broj4 * broj2c
                    broj6 = Math.Round(broj6, 2)
                    DataGridView1.Rows(r).Cells(9).Value = broj6.ToString

                    ' These opening blocks repeat the vertical deep-section ones unchanged,
                    ' including the split at depth 2 and the read-back of cell 8 for the row after
                    ' the last section.
                    If ListBox1.Items(r - 1) = "1" Then

                        If pro_okna Then
                            Dim sirina_pro_okna As Double = ListBox2.Items(r - 1) / 100
                            Dim visina_pro_okna As Double = ListBox3.Items(r - 1) / 100

                            Dim i1 As Double
                            Dim i2 As Double
                            i1 = (sirina_pro_okna + pro_okna_sirina) * (visina_pro_okna + pro_okna_sirina) * 2
                            i2 = broj8 * broj8 * 2
                            i1 = Math.Round(i1 - i2, 2)
                            If i1 < 0 Then
                                i1 = 0
                            End If
                            DataGridView1.Rows(r - 1).Cells(8).Value = i1.ToString
                            broj10 = i1
                            If r = count_list2 - 2 Then
                                Dim sirina_pro_okna1 As Double = ListBox2.Items(r + 1) / 100
                                Dim visina_pro_okna1 As Double = ListBox3.Items(r + 1) / 100

                                Dim i3 As Double
                                Dim i4 As Double
                                i3 = (sirina_pro_okna1 + pro_okna_sirina) * (visina_pro_okna1 + pro_okna_sirina) * 2
                                i4 = broj8 * broj8 * 2
                                i3 = Math.Round(i3 - i4, 2)
                                If i3 < 0 Then
                                    i3 = 0
                                End If
                                DataGridView1.Rows(r + 1).Cells(8).Value = i3.ToString
                            End If
                        End If
                    End If

                    If ListBox1.Items(r - 1) = "1" Then

                        If pro_okna Then
                            Dim sirina_pro_okna2 As Double = ListBox2.Items(r - 1) / 100
                            Dim visina_pro_okna2 As Double = ListBox3.Items(r - 1) / 100

                            Dim i3 As Double
                            Dim i4 As Double
                            i3 = (sirina_pro_okna2 + pro_okna_sirina) * (visina_pro_okna2 + pro_okna_sirina) * (broj3 - 2)
                            i4 = broj8 * broj8 * (broj3 - 2)
                            i3 = Math.Round(i3 - i4, 2)
                            If i3 < 0 Then
                                i3 = 0
                            End If
                            DataGridView1.Rows(r - 1).Cells(9).Value = i3.ToString
                            broj10 = (broj10 + i3)
                            DataGridView1.Rows(r - 1).Cells(16).Value = broj10.ToString

                            If r = count_list2 - 2 Then
                                Dim sirina_pro_okna3 As Double = ListBox2.Items(r + 1) / 100
                                Dim visina_pro_okna3 As Double = ListBox3.Items(r + 1) / 100

                                Dim i5 As Double
                                Dim i6 As Double
                                i5 = (sirina_pro_okna3 + pro_okna_sirina) * (visina_pro_okna3 + pro_okna_sirina) * (broj3 - 2)
                                i6 = broj8 * broj8 * (broj3 - 2)
                                i5 = Math.Round(i5 - i6, 2)
                                If i5 < 0 Then
                                    i5 = 0
                                End If
                                DataGridView1.Rows(r + 1).Cells(9).Value = i5.ToString
                                broj10 = CDbl(DataGridView1.Rows(r + 1).Cells(8).Value) + i5
                                DataGridView1.Rows(r + 1).Cells(16).Value = broj10.ToString
                            End If
                        End If
                    End If

                End If


            End If

            Dim broj2 As Double = 0
            ' Cell 10 is a layer whose thickness is broj1 × 0.001 plus OBLOGA_ISKOP; for vertical
            ' walls it is that thickness times the area, so broj1 200, OBLOGA_ISKOP 0.1 and area
            ' 12 give 3.6.
            If kut_beta = 90 Then

                broj2 = Math.Round(((broj1 * 0.001 + OBLOGA_ISKOP)) * broj9, 2)
                DataGridView1.Rows(r).Cells(10).Value = broj2.ToString
            Else

                Dim broj1b As Double = 0
                Dim broj2b As Double = 0
                Dim gradBB As Double = 0
                ' For a slope the layer's base width is broj8 less obrub × tan on each side, and
                ' its cross-section is width × thickness plus thickness² × tan, times broj4.
                gradBB = (90 - kut_beta) * (Math.PI / 180)
                broj2b = Math.Tan(gradBB)
                Dim broj3b As Double = obrub

                broj2b = broj3b * broj2b 'vrijednost x2 za bazu
                'duljina obloge broj1c
                broj2b = 2 * broj2b
                Dim broj1c As Double = 0
                ' broj1c is rounded before use, so the width can differ from broj8 - 2 × obrub ×
                ' tan by up to 0.005.
                broj1c = Math.Round(broj8 - broj2b, 2) 'jedna strana

                Dim broj4c As Double = 0
                Dim broj5c As Double = 0
                Dim broj6c As Double = (broj1 * 0.001 + OBLOGA_ISKOP)
                broj5c = broj6c * Math.Tan(gradBB)
                'obrubi su iskopani, njih ne obuhvaća istom složenošću
                broj4c = broj1c * broj6c + broj6c * broj5c
                broj2 = broj4c * broj4
                broj2 = Math.Round(broj2, 2)
                DataGridView1.Rows(r).Cells(10).Value = broj2.ToString
            End If

            Dim broj11 As Double = 0
            ' Cell 11 is a cylinder of diameter broj1 × 0.001 and length broj4: broj1 200 gives
            ' radius 0.1, and with broj4 6 the volume is π × 0.01 × 6 ≈ 0.19.
            broj11 = (broj1 * 0.001 / 2)
            broj11 = broj11 * broj11
            broj11 = broj11 * Math.PI * broj4
            broj11 = Math.Round(broj11, 2)
            DataGridView1.Rows(r).Cells(11).Value = broj11.ToString

            Dim broj10b As Double = 0
            ' Cell 12 is cell 10 less the cylinder, 3.6 - 0.19 = 3.41 in the example.
            broj10b = Math.Round(broj2 - broj11, 2)
            DataGridView1.Rows(r).Cells(12).Value = broj10b.ToString

            'bazna ploca
            Dim broj13 As Double = 0
            ' Base plate, cell 13: for vertical walls obrub times area, so obrub 0.1 and area 12
            ' give 1.2; for a slope obrub × (broj8 + obrub × tan) × broj4.
            Dim broj3d As Double = obrub
            If kut_beta = 90 Then
                broj13 = Math.Round(broj3d * broj9, 2)
                DataGridView1.Rows(r).Cells(13).Value = broj13.ToString
            Else
                Dim broj1b As Double = 0
                Dim broj2b As Double = 0
                Dim gradBB As Double = 0
                gradBB = (90 - kut_beta) * (Math.PI / 180)
                broj2b = Math.Tan(gradBB)
                Dim broj1c As Double = 0
                Dim broj2c As Double = 0

                broj2c = broj3d * broj2b ''vrijednost x koja se odbija iz duljine obloge
                'duljina x bazne obloge broj1c

                Dim broj3c As Double = 0
                broj3c = broj3d
                broj3c = broj3d * broj2b
                broj1c = broj8 * broj3d + broj3d * broj3c

                broj13 = broj1c * broj4
                broj13 = Math.Round(broj13, 2)
                DataGridView1.Rows(r).Cells(13).Value = broj13.ToString

            End If

            Dim broj20 As Double = 0
            Dim broj30 As Double = 0
            If kut_beta = 90 Then
                ' Cell 14 takes the volume over the column 3 value as height and subtracts cells
                ' 10 and 13: area 12, column 3 value 1.5, 3.6 and 1.2 give 18 - 3.6 - 1.2 = 13.2.
                broj30 = broj9 * DataGridView1.Rows(r).Cells(3).Value 'obujam obloge za 1 m2 * duljina
                broj20 = Math.Round(broj30 - broj2 - broj13, 2)
                DataGridView1.Rows(r).Cells(14).Value = broj20.ToString
            Else

                Dim broj1b As Double = 0
                Dim broj2b As Double = 0
                Dim gradBB As Double = 0
                gradBB = (90 - kut_beta) * (Math.PI / 180)
                broj2b = Math.Tan(gradBB)
                Dim broj3b As Double = DataGridView1.Rows(r).Cells(3).Value

                broj2b = broj3b * broj2b ''vrijednost x koja se odbija iz duljine obloge
                'duljina x bazne obloge broj1c

                Dim broj3c As Double = 0
                broj3c = broj3b

                broj3c = broj2b
                ' For a slope the column 3 value stands in for the section depth in the same
                ' sloped formula used for cell 8.
                broj1b = broj8 * DataGridView1.Rows(r).Cells(3).Value + DataGridView1.Rows(r).Cells(3).Value * broj3c

                broj30 = broj4 * broj1b
                broj20 = Math.Round(broj30 - broj2 - broj13, 2)
                DataGridView1.Rows(r).Cells(14).Value = broj20.ToString

            End If


            Dim broj21 As Double = 0
            ' Cell 15 is 2 × depth × broj4 only when razupiranje is set, the depth exceeds
            ' min_razupiranja and walls are vertical; depth 3 and broj4 6 give 36. Below the limit
            ' or with razupiranje off it is 0; a slope above the limit leaves the cell as it was.
            If razupiranje = True Then

                If broj3 > min_razupiranja Then

                    If kut_beta = 90 Then
                        broj21 = broj4 * broj3 * 2
                        broj21 = Math.Round(broj21, 2)
                        DataGridView1.Rows(r).Cells(15).Value = broj21.ToString
                    End If
                Else
                    DataGridView1.Rows(r).Cells(15).Value = broj21.ToString
                End If
            Else
                DataGridView1.Rows(r).Cells(15).Value = broj21.ToString
            End If

            Dim broj15 As Double = 0
            ' Cell 16 of the section row is the dug volume, cells 8 and 9, less cell 14.
            broj15 = CDbl(DataGridView1.Rows(r).Cells(8).Value) + CDbl(DataGridView1.Rows(r).Cells(9).Value) - broj20
            broj15 = Math.Round(broj15, 2)
            DataGridView1.Rows(r).Cells(16).Value = broj15.ToString

            'ukupni zbrojevi
            Dim zbr1 As Double = 0

            Dim zbr2 As Double = 0
            Dim zbr3 As Double = 0
            Dim zbr4 As Double = 0
            Dim zbr5 As Double = 0
            Dim zbr6 As Double = 0
            Dim zbr7 As Double = 0
            Dim zbr8 As Double = 0
            Dim zbr9 As Double = 0

            ' Totals run over rows 0 to count_list2 inclusive, so section rows and the rows
            ' between them both count; the pass repeats after every section, and only the pass
            ' after the last section sees all new values.
            For z1 As Integer = 0 To count_list2
                ' Empty cells, an empty string or vbEmpty, are skipped; any other value has its
                ' separator rewritten with the same 0.6 test before CDbl adds it.
                If DataGridView1.Rows(z1).Cells(4).Value = "" Or DataGridView1.Rows(z1).Cells(4).Value = vbEmpty Then
                Else
                    Dim broj12 As String = DataGridView1.Rows(z1).Cells(4).Value

                    Dim broj22 As Double = 0.6

                    If Mid(broj22.ToString, 2, 1) = "." Then
                        broj12 = broj12.Replace(",", ".")
                    End If
                    If Mid(broj22.ToString, 2, 1) = "," Then
                        broj12 = broj12.Replace(".", ",")
                    End If
                    zbr1 = zbr1 + CDbl(broj12)
                End If

                If DataGridView1.Rows(z1).Cells(7).Value = "" Or DataGridView1.Rows(z1).Cells(7).Value = vbEmpty Then
                Else
                    Dim broj12b As String = DataGridView1.Rows(z1).Cells(7).Value

                    Dim broj22b As Double = 0.6

                    If Mid(broj22b.ToString, 2, 1) = "." Then
                        broj12b = broj12b.Replace(",", ".")
                    End If
                    If Mid(broj22b.ToString, 2, 1) = "," Then
                        broj12b = broj12b.Replace(".", ",")
                    End If
                    zbr2 = zbr2 + CDbl(broj12b)
                End If

                If DataGridView1.Rows(z1).Cells(8).Value = "" Or DataGridView1.Rows(z1).Cells(8).Value = vbEmpty Then
                Else
                    Dim broj12c As String = DataGridView1.Rows(z1).Cells(8).Value

                    Dim broj22c As Double = 0.6

                    If Mid(broj22c.ToString, 2, 1) = "." Then
                        broj12c = broj12c.Replace(",", ".")
                    End If
                    If Mid(broj22c.ToString, 2, 1) = "," Then
                        broj12c = broj12c.Replace(".", ",")
                    End If
                    zbr3 = zbr3 + CDbl(broj12c)
                End If

                If DataGridView1.Rows(z1).Cells(9).Value = "" Or DataGridView1.Rows(z1).Cells(9).Value = vbEmpty Then
                Else
                    Dim broj12d As String = DataGridView1.Rows(z1).Cells(9).Value

                    Dim broj22d As Double = 0.6

                    If Mid(broj22d.ToString, 2, 1) = "." Then
                        broj12d = broj12d.Replace(",", ".")
                    End If
                    If Mid(broj22d.ToString, 2, 1) = "," Then
                        broj12d = broj12d.Replace(".", ",")
                    End If
                    zbr4 = zbr4 + CDbl(broj12d)
                End If

                If DataGridView1.Rows(z1).Cells(12).Value = "" Or DataGridView1.Rows(z1).Cells(12).Value = vbEmpty Then
                Else
                    Dim broj12e As String = DataGridView1.Rows(z1).Cells(12).Value

                    Dim broj22e As Double = 0.6

                    If Mid(broj22e.ToString, 2, 1) = "." Then
                        broj12e = broj12e.Replace(",", ".")
                    End If
                    If Mid(broj22e.ToString, 2, 1) = "," Then
                        broj12e = broj12e.Replace(".", ",")
                    End If
                    zbr5 = zbr5 + CDbl(broj12e)
                End If

                If DataGridView1.Rows(z1).Cells(13).Value = "" Or DataGridView1.Rows(z1).Cells(13).Value = vbEmpty Then
                Else
                    Dim broj12f As String = DataGridView1.Rows(z1).Cells(13).Value

                    Dim broj22f As Double = 0.6

                    If Mid(broj22f.ToString, 2, 1) = "." Then
                        broj12f = broj12f.Replace(",", ".")
                    End If
                    If Mid(broj22f.ToString, 2, 1) = "," Then
                        broj12f = broj12f.Replace(".", ",")
                    End If
                    zbr6 = zbr6 + CDbl(broj12f)
                End If

                If DataGridView1.Rows(z1).Cells(14).Value = "" Or DataGridView1.Rows(z1).Cells(14).Value = vbEmpty Then
                Else
                    Dim broj12g As String = DataGridView1.Rows(z1).Cells(14).Value

                    Dim broj22g As Double = 0.6

                    If Mid(broj22g.ToString, 2, 1) = "." Then
                        broj12g = broj12g.Replace(",", ".")
                    End If
                    If Mid(broj22g.ToString, 2, 1) = "," Then
                        broj12g = broj12g.Replace(".", ",")
                    End If
                    zbr7 = zbr7 + CDbl(broj12g)
                End If

                If DataGridView1.Rows(z1).Cells(15).Value = "" Or DataGridView1.Rows(z1).Cells(15).Value = vbEmpty Then
                Else
                    Dim broj12h As String = DataGridView1.Rows(z1).Cells(15).Value

                    Dim broj22h As Double = 0.6

                    If Mid(broj22h.ToString, 2, 1) = "." Then
                        broj12h = broj12h.Replace(",", ".")
                    End If
                    If Mid(broj22h.ToString, 2, 1) = "," Then
                        broj12h = broj12h.Replace(".", ",")
                    End If
                    zbr8 = zbr8 + CDbl(broj12h)
                End If

                ' Cell 16 is last in the pass, so Continue For only ends this row early, the same
                ' as the empty branches above.
                If DataGridView1.Rows(z1).Cells(16).Value = "" Or DataGridView1.Rows(z1).Cells(16).Value = vbEmpty Then Continue For

                Dim broj12i As String = DataGridView1.Rows(z1).Cells(16).Value

                Dim broj22i As Double = 0.6

                If Mid(broj22i.ToString, 2, 1) = "." Then
                    broj12i = broj12i.Replace(",", ".")
                End If
                If Mid(broj22i.ToString, 2, 1) = "," Then
                    broj12i = broj12i.Replace(".", ",")
                End If
                zbr9 = zbr9 + CDbl(broj12i)

            Next
            ' Totals go two rows below count_list2, labelled SUMA in column 0; columns 10 and 11
            ' get no total.
            DataGridView1.Rows(count_list2 + 2).Cells(0).Value = "SUMA"
            DataGridView1.Rows(count_list2 + 2).Cells(4).Value = zbr1.ToString
            DataGridView1.Rows(count_list2 + 2).Cells(7).Value = zbr2.ToString
            DataGridView1.Rows(count_list2 + 2).Cells(8).Value = zbr3.ToString
            DataGridView1.Rows(count_list2 + 2).Cells(9).Value = zbr4.ToString
            DataGridView1.Rows(count_list2 + 2).Cells(12).Value = zbr5.ToString
            DataGridView1.Rows(count_list2 + 2).Cells(13).Value = zbr6.ToString
            DataGridView1.Rows(count_list2 + 2).Cells(14).Value = zbr7.ToString
            DataGridView1.Rows(count_list2 + 2).Cells(15).Value = zbr8.ToString
            DataGridView1.Rows(count_list2 + 2).Cells(16).Value = zbr9.ToString

        Next

    End Sub

End Class
