' Recomputes the excavation table in DataGridView1 when Button4 is clicked. For each section row
' it adds NumericUpDown2's value to column 3 and normalises decimal separators. It then fills
' columns 7 to 16: area, dug volume split at depth 2 into columns 8 and 9, side and bottom lining,
' replacement, haulage, bracing and net volume. Section rows are the odd rows 1, 3, 5 and so on,
' one per ListBox4 item. The row just above a section (index i-1) gets an extra volume when
' ListBox1 at that index is "1", sized by ListBox2 and ListBox3 at the same index. Form-level
' values such as kut_beta, pro_okna, pro_okna_sirina, OBLOGA_ISKOP, razupiranje and
' min_razupiranja choose the branches, and after each section the column sums for rows 0 to bkol
' are rebuilt into row bkol+2.
Partial Public Class Form_iskop2
    Inherits Form

    ''' <summary>
    ''' Every click runs one full pass over all sections. Column 3 is incremented rather than set,
    ''' so repeated clicks keep growing column 3 and everything derived from it, such as the haulage
    ''' in column 14.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Any runtime error is skipped and execution carries on with the next statement, for
        ' example a cell that cannot be converted or a list index past the end. The affected cell
        ' keeps its old content and the remaining steps still run.
        On Error Resume Next
        Dim ii As Integer = 1
        ' There is one pass per ListBox4 item. An empty ListBox4 leaves the whole grid untouched,
        ' including the SUMA row.
        For ik = 0 To ListBox4.Items.Count - 1
            ' ii steps through the odd rows only: ik 0 gives row 1, ik 1 gives row 3 and ik 2
            ' gives row 5. ListBox entries are then looked up at the same index as the grid row.
            If ik = 0 Then
                ii = 1
            Else
                ii = ii + 2
            End If
            ' Adds NumericUpDown2.Value to column 3 through late binding. For example, 2.5 plus
            ' 0.5 gives 3 on this click and 3.5 on the next.
            DataGridView1.Rows(ii).Cells(3).Value = DataGridView1.Rows(ii).Cells(3).Value + NumericUpDown2.Value
            Dim ik1 = ii
            Dim tt As Double
            ' 0.6 is formatted with the current culture, so its second character is the decimal
            ' separator in use, a point or a comma. Columns 2, 3 and 6 are rewritten to that
            ' separator so the Double conversions further down read them correctly.
            tt = 0.6
            If Mid(tt.ToString, 2, 1) = "." Then
                DataGridView1.Rows(ik1).Cells(2).Value = DataGridView1.Rows(ik1).Cells(2).Value.Replace(",", ".")
            End If
            If Mid(tt.ToString, 2, 1) = "," Then
                DataGridView1.Rows(ik1).Cells(2).Value = DataGridView1.Rows(ik1).Cells(2).Value.Replace(".", ",")
            End If
            If Mid(tt.ToString, 2, 1) = "." Then
                DataGridView1.Rows(ik1).Cells(3).Value = DataGridView1.Rows(ik1).Cells(3).Value.Replace(",", ".")
                DataGridView1.Rows(ik1).Cells(6).Value = DataGridView1.Rows(ik1).Cells(6).Value.Replace(",", ".")
            End If
            If Mid(tt.ToString, 2, 1) = "," Then
                DataGridView1.Rows(ik1).Cells(3).Value = DataGridView1.Rows(ik1).Cells(3).Value.Replace(".", ",")
                DataGridView1.Rows(ik1).Cells(6).Value = DataGridView1.Rows(ik1).Cells(6).Value.Replace(".", ",")
            End If
            '###############################################################################################################
            Dim iiskopa As Double = d_iskopa_za_iskop
            ' bkol fixes the table's extent: rows 0 to bkol are summed, the SUMA row goes to
            ' bkol+2, and the section at row bkol-2 also fills the row after it.
            Dim bkol = list2_count_za_iskop
            Dim i As Integer = ik1
            ' Column 2 becomes duzina, 4 sirina, 5 dub and 6 sirina_x, each converted to Double
            ' under the current culture. Columns 2 and 6 depend on the separator rewrite above;
            ' columns 4 and 5 are converted as they stand.
            Dim duzina As Double = DataGridView1.Rows(ik1).Cells(2).Value
            Dim sirina As Double = DataGridView1.Rows(ik1).Cells(4).Value
            Dim dub As Double = DataGridView1.Rows(ik1).Cells(5).Value
            Dim sirina_x As Double = DataGridView1.Rows(ik1).Cells(6).Value
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim povrsina_iskopa As Double = 0
            ' Column 7 is sirina_x times sirina rounded to 2 decimals; 0.8 by 1.5 gives 1.2. This
            ' rounded value feeds the vertical-wall formulas below.
            povrsina_iskopa = Math.Round(sirina_x * sirina, 2)
            DataGridView1.Rows(ik1).Cells(7).Value = povrsina_iskopa.ToString
            '--------------------------------------------------------------------------------------------------------------------------------
            Dim volumen_iskopa As Double = 0
            ' volumen_iskopa_bez_pro stays 0 unless the duzina > 2 branch sets it. Short sections
            ' therefore write 0 to column 9 and to column 9 of any adjusted neighbour row.
            Dim volumen_iskopa_bez_pro As Double = 0
            ' Column 8 takes the volume over the first 2 of duzina and column 9 the rest.
            ' Sections up to 2 put everything in column 8 and 0 in column 9.
            If duzina <= 2 Then
                ' kut_beta = 90 means vertical walls, and the volume is the rounded area times
                ' duzina. With area 1.2 and duzina 1.5, column 8 gets 1.8.
                If kut_beta = 90 Then
                    volumen_iskopa = povrsina_iskopa * duzina
                    volumen_iskopa = Math.Round(volumen_iskopa, 2)
                    DataGridView1.Rows(ik1).Cells(8).Value = volumen_iskopa.ToString
                    DataGridView1.Rows(ik1).Cells(9).Value = volumen_iskopa_bez_pro.ToString
                    'provjera za prolaznost okna
                    If ListBox1.Items(i - 1) = "1" Then
                        'ako je ukljucena opcija prolaz kroz okna
                        If pro_okna = True Then
                            ' This runs only when ListBox1 at index i-1 is "1" and pro_okna is
                            ' True. The ListBox2 and ListBox3 entries are divided by 100, widened
                            ' by pro_okna_sirina and multiplied by duzina, then the sirina_x
                            ' squared prism is subtracted. With 100 and 100, pro_okna_sirina 0.2,
                            ' duzina 1.5 and sirina_x 0.8: 1.2*1.2*1.5 = 2.16 minus 0.96 leaves
                            ' 1.2.
                            Dim okno_duz As Double = ListBox2.Items(i - 1) / 100
                            Dim okno_sir As Double = ListBox3.Items(i - 1) / 100
                            Dim volumen_okna As Double
                            Dim volumen_tijela_kroz_okno As Double
                            volumen_okna = (okno_duz + pro_okna_sirina) * (okno_sir + pro_okna_sirina) * duzina
                            volumen_tijela_kroz_okno = sirina_x * sirina_x * duzina
                            volumen_okna = Math.Round(volumen_okna - volumen_tijela_kroz_okno, 2)
                            ' A negative difference is clamped to 0, so a neighbour row never gets
                            ' a negative volume from this step.
                            If volumen_okna < 0 Then
                                volumen_okna = 0
                            End If
                            ' The result goes to the row above the section, i-1, in both column 8
                            ' and column 16, with 0 in column 9.
                            DataGridView1.Rows(ik1 - 1).Cells(8).Value = volumen_okna.ToString
                            DataGridView1.Rows(ik1 - 1).Cells(16).Value = volumen_okna.ToString

                            DataGridView1.Rows(ik1 - 1).Cells(9).Value = volumen_iskopa_bez_pro.ToString
                            'Ako je okno zadnji element
                            If i = bkol - 2 Then
                                ' For the section at bkol-2 the same calculation uses the ListBox2
                                ' and ListBox3 entries at i+1 and writes to the row below, ik1+1.
                                ' ListBox1 at i+1 is not checked; only the flag at i-1 gates this.
                                Dim okno_duz1 As Double = ListBox2.Items(i + 1) / 100
                                Dim okno_sir1 As Double = ListBox3.Items(i + 1) / 100
                                Dim volumen_okna1 As Double
                                Dim volumen_tijela_kroz_okno1 As Double
                                volumen_okna1 = (okno_duz1 + pro_okna_sirina) * (okno_sir1 + pro_okna_sirina) * duzina
                                volumen_tijela_kroz_okno1 = sirina_x * sirina_x * duzina
                                volumen_okna1 = Math.Round(volumen_okna1 - volumen_tijela_kroz_okno1, 2)
                                If volumen_okna1 < 0 Then
                                    volumen_okna1 = 0
                                End If
                                ' Row ik1+1 is also the row above the next section two rows down.
                                ' If a later pass writes to that row too, the later values are the
                                ' ones left in the grid.
                                DataGridView1.Rows(ik1 + 1).Cells(8).Value = volumen_okna1.ToString
                                DataGridView1.Rows(ik1 + 1).Cells(9).Value = volumen_iskopa_bez_pro.ToString
                                DataGridView1.Rows(ik1 + 1).Cells(16).Value = volumen_okna1.ToString
                            End If
                        End If

                    End If
                Else
                    Dim volumen_tijela_iskopa_kutni_pom11 As Double = 0
                    Dim volumen_tijela_iskopa_kutni_pom22 As Double = 0
                    'rad s kutem
                    '++++++++++++++++++++++
                    Dim kut As Double
                    Dim Deg2Rad As Double
                    Deg2Rad = Math.PI / 180
                    Dim y1 As Double 'neravni pokos
                    ' kut = tan(90 - kut_beta), taken in radians through Deg2Rad, is the
                    ' horizontal spread per unit of depth. kut_beta 60 gives tan 30 ≈ 0.5774;
                    ' kut_beta 90 would give 0.
                    kut = Math.Tan(((90 - kut_beta) * Deg2Rad))
                    y1 = duzina
                    volumen_tijela_iskopa_kutni_pom22 = y1 * kut
                    'tijelo iskopa kutni pokos
                    volumen_tijela_iskopa_kutni_pom11 = sirina_x * duzina + duzina * volumen_tijela_iskopa_kutni_pom22
                    ' The volume is sirina times duzina*(sirina_x + duzina*kut). With duzina 1.5,
                    ' sirina_x 0.8, sirina 1.5 and kut 0.5774 this gives 1.5*(1.2 + 1.299) ≈ 3.75
                    ' in column 8.
                    volumen_iskopa = sirina * volumen_tijela_iskopa_kutni_pom11
                    volumen_iskopa = Math.Round(volumen_iskopa, 2)
                    DataGridView1.Rows(ik1).Cells(8).Value = volumen_iskopa.ToString
                    DataGridView1.Rows(ik1).Cells(9).Value = volumen_iskopa_bez_pro.ToString
                    'provjera za prolaznost okna
                    If ListBox1.Items(i - 1) = "1" Then
                        'ako je ukljucena opcija prolaz kroz okna
                        If pro_okna = True Then
                            ' The neighbour adjustment is the same as in the vertical case. It
                            ' uses only sirina_x, the ListBox sizes, pro_okna_sirina and duzina,
                            ' so kut_beta does not change it.
                            Dim okno_duz As Double = ListBox2.Items(i - 1) / 100
                            Dim okno_sir As Double = ListBox3.Items(i - 1) / 100
                            Dim volumen_okna As Double
                            Dim volumen_tijela_kroz_okno As Double
                            volumen_okna = (okno_duz + pro_okna_sirina) * (okno_sir + pro_okna_sirina) * duzina
                            volumen_tijela_kroz_okno = sirina_x * sirina_x * duzina
                            volumen_okna = Math.Round(volumen_okna - volumen_tijela_kroz_okno, 2)
                            If volumen_okna < 0 Then
                                volumen_okna = 0
                            End If
                            ' The write order here differs from the vertical branch, but the same
                            ' three cells of row i-1 get the same values: result in 8 and 16, 0 in
                            ' 9.
                            DataGridView1.Rows(ik1 - 1).Cells(8).Value = volumen_okna.ToString
                            DataGridView1.Rows(ik1 - 1).Cells(9).Value = volumen_iskopa_bez_pro.ToString
                            DataGridView1.Rows(ik1 - 1).Cells(16).Value = volumen_okna.ToString
                            'Ako je okno zadnji element
                            If i = bkol - 2 Then
                                ' Last-section case again: ListBox entries at i+1 size the row
                                ' below, which gets the result in columns 8 and 16 and 0 in column
                                ' 9.
                                Dim okno_duz1 As Double = ListBox2.Items(i + 1) / 100
                                Dim okno_sir1 As Double = ListBox3.Items(i + 1) / 100
                                Dim volumen_okna1 As Double
                                Dim volumen_tijela_kroz_okno1 As Double
                                volumen_okna1 = (okno_duz1 + pro_okna_sirina) * (okno_sir1 + pro_okna_sirina) * duzina
                                volumen_tijela_kroz_okno1 = sirina_x * sirina_x * duzina
                                volumen_okna1 = Math.Round(volumen_okna1 - volumen_tijela_kroz_okno1, 2)
                                If volumen_okna1 < 0 Then
                                    volumen_okna1 = 0
                                End If
                                DataGridView1.Rows(ik1 + 1).Cells(8).Value = volumen_okna1.ToString
                                DataGridView1.Rows(ik1 + 1).Cells(9).Value = volumen_iskopa_bez_pro.ToString
                                DataGridView1.Rows(ik1 + 1).Cells(16).Value = volumen_okna1.ToString
                            End If
                        End If
                    End If
                End If
            End If
            ' Sections deeper than 2 are split: column 8 covers the first 2 and column 9 the
            ' remaining duzina - 2. A duzina of exactly 2 falls in the branch above.
            If duzina > 2 Then
                ' volumen_bez_prolaza carries the row-above value for the first 2 across to the
                ' second block, where the remainder is added to it.
                Dim volumen_bez_prolaza As Double = 0 'pomocna sa vo okna
                If kut_beta = 90 Then
                    ' For vertical walls, area 1.2 and duzina 3.5 give 2.4 in column 8 and 1.2*1.5
                    ' = 1.8 in column 9.
                    volumen_iskopa = povrsina_iskopa * 2
                    volumen_iskopa = Math.Round(volumen_iskopa, 2)
                    DataGridView1.Rows(ik1).Cells(8).Value = volumen_iskopa.ToString
                    volumen_iskopa_bez_pro = povrsina_iskopa * (duzina - 2)
                    volumen_iskopa_bez_pro = Math.Round(volumen_iskopa_bez_pro, 2)
                    DataGridView1.Rows(ik1).Cells(9).Value = volumen_iskopa_bez_pro.ToString
                    ' First check of the flag at i-1 computes only the depth-2 part of the
                    ' neighbour adjustment and puts it in column 8 of the row above.
                    If ListBox1.Items(i - 1) = "1" Then
                        'ako je ukljucena opcija prolaz kroz okna
                        If pro_okna = True Then
                            Dim okno_duz As Double = ListBox2.Items(i - 1) / 100
                            Dim okno_sir As Double = ListBox3.Items(i - 1) / 100
                            Dim volumen_okna As Double
                            Dim volumen_tijela_kroz_okno As Double
                            ' Depth 2 here matches the split used for the section itself. With the
                            ' sizes above: 1.44*2 - 0.64*2 = 1.6.
                            volumen_okna = (okno_duz + pro_okna_sirina) * (okno_sir + pro_okna_sirina) * 2
                            volumen_tijela_kroz_okno = sirina_x * sirina_x * 2
                            volumen_okna = Math.Round(volumen_okna - volumen_tijela_kroz_okno, 2)
                            If volumen_okna < 0 Then
                                volumen_okna = 0
                            End If
                            DataGridView1.Rows(ik1 - 1).Cells(8).Value = volumen_okna.ToString
                            ' This keeps the depth-2 part so the second block can form the
                            ' row-above total in column 16.
                            volumen_bez_prolaza = volumen_okna
                            'Ako je okno zadnji element
                            If i = bkol - 2 Then
                                ' For the last section the row below gets its depth-2 part in
                                ' column 8. Its column 16 is built in the second block from that
                                ' cell.
                                Dim okno_duz1 As Double = ListBox2.Items(i + 1) / 100
                                Dim okno_sir1 As Double = ListBox3.Items(i + 1) / 100
                                Dim volumen_okna1 As Double
                                Dim volumen_tijela_kroz_okno1 As Double
                                volumen_okna1 = (okno_duz1 + pro_okna_sirina) * (okno_sir1 + pro_okna_sirina) * 2
                                volumen_tijela_kroz_okno1 = sirina_x * sirina_x * 2
                                volumen_okna1 = Math.Round(volumen_okna1 - volumen_tijela_kroz_okno1, 2)
                                If volumen_okna1 < 0 Then
                                    volumen_okna1 = 0
                                End If
                                DataGridView1.Rows(ik1 + 1).Cells(8).Value = volumen_okna1.ToString
                            End If
                        End If
                    End If
                    ' The same flag is checked again for the remaining duzina - 2, which goes into
                    ' column 9 of the row above. Column 16 becomes the sum of both parts; with
                    ' duzina 3.5 that is 1.6 + 1.2 = 2.8.
                    If ListBox1.Items(i - 1) = "1" Then
                        'ako je ukljucena opcija prolaz kroz okna
                        If pro_okna = True Then
                            Dim okno_duz As Double = ListBox2.Items(i - 1) / 100
                            Dim okno_sir As Double = ListBox3.Items(i - 1) / 100
                            Dim volumen_okna As Double
                            Dim volumen_tijela_kroz_okno As Double
                            volumen_okna = (okno_duz + pro_okna_sirina) * (okno_sir + pro_okna_sirina) * (duzina - 2)
                            volumen_tijela_kroz_okno = sirina_x * sirina_x * (duzina - 2)
                            volumen_okna = Math.Round(volumen_okna - volumen_tijela_kroz_okno, 2)
                            If volumen_okna < 0 Then
                                volumen_okna = 0
                            End If
                            ' Column 9 of the row above is written here, after the depth-2 block
                            ' has already set its column 8.
                            DataGridView1.Rows(ik1 - 1).Cells(9).Value = volumen_okna.ToString
                            volumen_bez_prolaza += volumen_okna
                            DataGridView1.Rows(ik1 - 1).Cells(16).Value = volumen_bez_prolaza.ToString
                            If i = bkol - 2 Then
                                Dim okno_duz1 As Double = ListBox2.Items(i + 1) / 100
                                Dim okno_sir1 As Double = ListBox3.Items(i + 1) / 100
                                Dim volumen_okna1 As Double
                                Dim volumen_tijela_kroz_okno1 As Double
                                volumen_okna1 = (okno_duz1 + pro_okna_sirina) * (okno_sir1 + pro_okna_sirina) * (duzina - 2)
                                volumen_tijela_kroz_okno1 = sirina_x * sirina_x * (duzina - 2)
                                volumen_okna1 = Math.Round(volumen_okna1 - volumen_tijela_kroz_okno1, 2)
                                If volumen_okna1 < 0 Then
                                    volumen_okna1 = 0
                                End If
                                DataGridView1.Rows(ik1 + 1).Cells(9).Value = volumen_okna1.ToString
                                ' The column 8 value for row ik1+1 is read back from the grid
                                ' rather than from a local. It must already hold the depth-2 part
                                ' written in the first block, which is why the two blocks stay in
                                ' this order.
                                volumen_bez_prolaza = CDbl(DataGridView1.Rows(ik1 + 1).Cells(8).Value) + volumen_okna1
                                DataGridView1.Rows(ik1 + 1).Cells(16).Value = volumen_bez_prolaza.ToString
                            End If
                        End If
                    End If
                Else
                    Dim volumen_tijela_iskopa_kutni1 As Double = 0
                    Dim volumen_tijela_iskopa_kutni_pom2 As Double = 0
                    'rad s kutem
                    '++++++++++++++++++++++
                    Dim kut As Double
                    Dim Deg2Rad As Double
                    Deg2Rad = Math.PI / 180
                    Dim y As Double 'neravni pokos
                    Dim y1 As Double 'neravni pokos
                    y = 2
                    y1 = duzina
                    ' Sloped, deeper than 2: kut is reused both for the first-2 body (y = 2) and
                    ' for the full-depth body (y1 = duzina).
                    kut = Math.Tan(((90 - kut_beta) * Deg2Rad))
                    volumen_tijela_iskopa_kutni_pom2 = y * kut
                    'tijelo iskopa kutni pokos
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    volumen_tijela_iskopa_kutni1 = sirina_x * 2 + 2 * volumen_tijela_iskopa_kutni_pom2
                    ' The first 2 is sirina*2*(sirina_x + 2*kut). With sirina_x 0.8, kut 0.5774
                    ' and sirina 1.5 this gives 1.5*(1.6 + 2.309) ≈ 5.86 in column 8.
                    volumen_iskopa = sirina * volumen_tijela_iskopa_kutni1
                    volumen_iskopa = Math.Round(volumen_iskopa, 2)
                    DataGridView1.Rows(ik1).Cells(8).Value = volumen_iskopa.ToString
                    Dim volumen_tijela_iskopa_kutni_pom1 As Double = 0
                    Dim volumen_tijela_iskopa_kutni_pom11 As Double = 0
                    Dim volumen_tijela_iskopa_kutni_pom22 As Double = 0


                    volumen_tijela_iskopa_kutni_pom22 = y1 * kut

                    ' The full-depth body duzina*(sirina_x + duzina*kut) minus the first-2 body
                    ' gives what lies below depth 2. With duzina 3.5 that is 1.5*(9.873 - 3.909) ≈
                    ' 8.94 in column 9.
                    volumen_tijela_iskopa_kutni_pom11 = sirina_x * y1 + y1 * volumen_tijela_iskopa_kutni_pom22
                    volumen_tijela_iskopa_kutni_pom1 = volumen_tijela_iskopa_kutni_pom11 - volumen_tijela_iskopa_kutni1
                    volumen_iskopa_bez_pro = sirina * volumen_tijela_iskopa_kutni_pom1
                    volumen_iskopa_bez_pro = Math.Round(volumen_iskopa_bez_pro, 2)
                    DataGridView1.Rows(ik1).Cells(9).Value = volumen_iskopa_bez_pro.ToString
                    'bez prolaza
                    If ListBox1.Items(i - 1) = "1" Then
                        'ako je ukljucena opcija prolaz kroz okna
                        If pro_okna = True Then
                            ' The row-above adjustment ignores the slope and repeats the vertical
                            ' split: depth 2 into column 8 here, duzina - 2 into column 9 in the
                            ' next block.
                            Dim okno_duz As Double = ListBox2.Items(i - 1) / 100
                            Dim okno_sir As Double = ListBox3.Items(i - 1) / 100
                            Dim volumen_okna As Double
                            Dim volumen_tijela_kroz_okno As Double
                            volumen_okna = (okno_duz + pro_okna_sirina) * (okno_sir + pro_okna_sirina) * 2
                            volumen_tijela_kroz_okno = sirina_x * sirina_x * 2
                            volumen_okna = Math.Round(volumen_okna - volumen_tijela_kroz_okno, 2)
                            If volumen_okna < 0 Then
                                volumen_okna = 0
                            End If
                            ' volumen_bez_prolaza is set here and added to in the next block. Both
                            ' blocks therefore have to stay in this order for column 16 of the row
                            ' above to hold their sum.
                            DataGridView1.Rows(ik1 - 1).Cells(8).Value = volumen_okna.ToString
                            volumen_bez_prolaza = volumen_okna
                            'Ako je okno zadnji element
                            If i = bkol - 2 Then
                                Dim okno_duz1 As Double = ListBox2.Items(i + 1) / 100
                                Dim okno_sir1 As Double = ListBox3.Items(i + 1) / 100
                                Dim volumen_okna1 As Double
                                Dim volumen_tijela_kroz_okno1 As Double
                                volumen_okna1 = (okno_duz1 + pro_okna_sirina) * (okno_sir1 + pro_okna_sirina) * 2
                                volumen_tijela_kroz_okno1 = sirina_x * sirina_x * 2
                                volumen_okna1 = Math.Round(volumen_okna1 - volumen_tijela_kroz_okno1, 2)
                                If volumen_okna1 < 0 Then
                                    volumen_okna1 = 0
                                End If
                                DataGridView1.Rows(ik1 + 1).Cells(8).Value = volumen_okna1.ToString
                            End If
                        End If
                    End If
                    'bez prolaza za iskop
                    If ListBox1.Items(i - 1) = "1" Then
                        'ako je ukljucena opcija prolaz kroz okna
                        If pro_okna = True Then
                            ' The second check of the same flag covers duzina - 2 with the same
                            ' straight prism formula as the vertical branch.
                            Dim okno_duz As Double = ListBox2.Items(i - 1) / 100
                            Dim okno_sir As Double = ListBox3.Items(i - 1) / 100
                            Dim volumen_okna As Double
                            Dim volumen_tijela_kroz_okno As Double
                            volumen_okna = (okno_duz + pro_okna_sirina) * (okno_sir + pro_okna_sirina) * (duzina - 2)
                            volumen_tijela_kroz_okno = sirina_x * sirina_x * (duzina - 2)
                            volumen_okna = Math.Round(volumen_okna - volumen_tijela_kroz_okno, 2)
                            If volumen_okna < 0 Then
                                volumen_okna = 0
                            End If
                            ' Row i-1 gets the remainder in column 9 and the sum of both parts in
                            ' column 16.
                            DataGridView1.Rows(ik1 - 1).Cells(9).Value = volumen_okna.ToString
                            volumen_bez_prolaza += volumen_okna
                            DataGridView1.Rows(ik1 - 1).Cells(16).Value = volumen_bez_prolaza.ToString
                            If i = bkol - 2 Then
                                Dim okno_duz1 As Double = ListBox2.Items(i + 1) / 100
                                Dim okno_sir1 As Double = ListBox3.Items(i + 1) / 100
                                Dim volumen_okna1 As Double
                                Dim volumen_tijela_kroz_okno1 As Double
                                volumen_okna1 = (okno_duz1 + pro_okna_sirina) * (okno_sir1 + pro_okna_sirina) * (duzina - 2)
                                volumen_tijela_kroz_okno1 = sirina_x * sirina_x * (duzina - 2)
                                volumen_okna1 = Math.Round(volumen_okna1 - volumen_tijela_kroz_okno1, 2)
                                If volumen_okna1 < 0 Then
                                    volumen_okna1 = 0
                                End If
                                DataGridView1.Rows(ik1 + 1).Cells(9).Value = volumen_okna1.ToString
                                ' As in the vertical branch, the row below's column 16 adds its
                                ' column 8 cell, read back from the grid, to the remainder just
                                ' computed.
                                volumen_bez_prolaza = CDbl(DataGridView1.Rows(ik1 + 1).Cells(8).Value) + volumen_okna1
                                DataGridView1.Rows(ik1 + 1).Cells(16).Value = volumen_bez_prolaza.ToString
                            End If
                        End If
                    End If
                End If
            End If
            '#################################################################################################################
            'bocna obloga pri iskopu
            '################################################################################################################
            Dim obloga_bocna_iskop As Double = 0
            ' Side lining goes to column 10. For vertical walls it is (dub*0.001 + OBLOGA_ISKOP)
            ' times the area; dub 300 with OBLOGA_ISKOP 0.1 and area 1.2 gives 0.4*1.2 = 0.48.
            If kut_beta = 90 Then
                obloga_bocna_iskop = Math.Round(((dub * 0.001 + OBLOGA_ISKOP) * povrsina_iskopa), 2)
                DataGridView1.Rows(ik1).Cells(10).Value = obloga_bocna_iskop.ToString
            Else
                Dim volumen_tijela_iskopa_kutni As Double = 0
                Dim volumen_tijela_iskopa_kutni_pom As Double = 0
                Dim volumen_tijela_iskopa_kutni_pom2 As Double
                'rad s kutem
                '++++++++++++++++++++++
                Dim kut As Double
                Dim Deg2Rad As Double
                Deg2Rad = Math.PI / 180
                Dim y As Double  'neravni pokos
                kut = Math.Tan(((90 - kut_beta) * Deg2Rad))
                y = iiskopa
                volumen_tijela_iskopa_kutni_pom = y * kut
                volumen_tijela_iskopa_kutni_pom *= 2
                ' Sloped walls: sirina_x is narrowed by twice the spread over iiskopa and rounded.
                ' For sirina_x 0.8, iiskopa 0.5 and kut 0.5774 that is 0.8 - 0.577 = 0.22.
                volumen_tijela_iskopa_kutni = Math.Round(sirina_x - volumen_tijela_iskopa_kutni_pom, 2)
                'tijelo iskopa kutni pokos
                Dim volumen_tijela_iskopa_kutni_p2 As Double = 0
                Dim volumen_tijela_iskopa_kutni_p3 As Double = 0
                ' dub is scaled by 0.001 before OBLOGA_ISKOP is added, the same thickness as the
                ' vertical case. The lining is then sirina*obloga_iskopa*(narrowed width +
                ' obloga_iskopa*kut).
                Dim obloga_iskopa As Double = dub * 0.001 + OBLOGA_ISKOP
                volumen_tijela_iskopa_kutni_p3 = obloga_iskopa * kut
                volumen_tijela_iskopa_kutni_pom2 = volumen_tijela_iskopa_kutni * obloga_iskopa + obloga_iskopa * volumen_tijela_iskopa_kutni_p3
                obloga_bocna_iskop = volumen_tijela_iskopa_kutni_pom2 * sirina
                obloga_bocna_iskop = Math.Round(obloga_bocna_iskop, 2)
                DataGridView1.Rows(ik1).Cells(10).Value = obloga_bocna_iskop.ToString
            End If
            '##############################################################################################################
            'obloga_dno
            '##############################################################################################################
            Dim obloga_dno As Double = 0
            ' Column 11 is a circle of diameter dub*0.001 times sirina. dub 300 gives 0.15² * π ≈
            ' 0.0707, and times 1.5 that is ≈ 0.11.
            obloga_dno = dub * 0.001 / 2
            obloga_dno *= obloga_dno
            obloga_dno = obloga_dno * Math.PI * sirina
            obloga_dno = Math.Round(obloga_dno, 2)
            DataGridView1.Rows(ik1).Cells(11).Value = obloga_dno.ToString
            '#############################################################################################################################
            Dim oblogas_zidovi_iskop As Double = 0
            ' Column 12 is column 10 minus column 11, for example 0.48 - 0.11 = 0.37. It goes
            ' negative when the circle term is larger.
            oblogas_zidovi_iskop = obloga_bocna_iskop - obloga_dno
            oblogas_zidovi_iskop = Math.Round(oblogas_zidovi_iskop, 2)
            DataGridView1.Rows(ik1).Cells(12).Value = oblogas_zidovi_iskop.ToString

            '##################################################################################################################
            'zamjenska vrijednost
            '################################################################################################################
            Dim zamjenska_vrijednost As Double = 0
            If kut_beta = 90 Then
                ' Column 13 for vertical walls is iiskopa times the rounded area; iiskopa 0.5 and
                ' area 1.2 give 0.6.
                zamjenska_vrijednost = Math.Round(iiskopa * povrsina_iskopa, 2)
                DataGridView1.Rows(ik1).Cells(13).Value = zamjenska_vrijednost.ToString
            Else
                Dim vol_o_i As Double = 0
                Dim vol_o_i_p As Double = 0
                Dim vol_o_i_p1 As Double
                Dim Deg2Rad_o_i As Double
                Deg2Rad_o_i = Math.PI / 180
                Dim kut_p_o_i As Double
                kut_p_o_i = Math.Tan(((90 - kut_beta) * Deg2Rad_o_i))
                vol_o_i_p = iiskopa * kut_p_o_i
                vol_o_i_p1 = sirina_x * iiskopa + iiskopa * vol_o_i_p
                ' Sloped: sirina*iiskopa*(sirina_x + iiskopa*kut), the same body formula as the
                ' dug volume but with iiskopa as the depth.
                zamjenska_vrijednost = vol_o_i_p1 * sirina
                zamjenska_vrijednost = Math.Round(zamjenska_vrijednost, 2)
                DataGridView1.Rows(ik1).Cells(13).Value = zamjenska_vrijednost.ToString
            End If
            '##################################################################################################################
            'Odvoz iskopanog materijala
            '################################################################################################################
            Dim odvoz_iskopanog_mat As Double = 0
            Dim pomocniodv As Double = 0
            If kut_beta = 90 Then
                ' Column 14 uses column 3, incremented at the top of the pass, as the depth. It is
                ' area times column 3 minus this pass's columns 10 and 13; for example 1.2*3 -
                ' 0.48 - 0.6 = 2.52.
                pomocniodv = povrsina_iskopa * DataGridView1.Rows(ik1).Cells(3).Value
                odvoz_iskopanog_mat = Math.Round(pomocniodv - obloga_bocna_iskop - zamjenska_vrijednost, 2)
                DataGridView1.Rows(ik1).Cells(14).Value = odvoz_iskopanog_mat.ToString
            Else
                Dim vol_o_i_p As Double = 0
                Dim vol_o_i_p1 As Double = 0
                Dim Deg2Rad_o_i As Double
                Deg2Rad_o_i = Math.PI / 180
                Dim kut_p_o_i As Double
                kut_p_o_i = Math.Tan(((90 - kut_beta) * Deg2Rad_o_i))
                ' Sloped: sirina*c3*(sirina_x + c3*kut), with c3 read from column 3, minus the
                ' same lining and replacement amounts.
                Dim pomocniodv1 As Double = DataGridView1.Rows(ik1).Cells(3).Value
                vol_o_i_p = pomocniodv1 * kut_p_o_i
                vol_o_i_p1 = sirina_x * DataGridView1.Rows(ik1).Cells(3).Value + DataGridView1.Rows(ik1).Cells(3).Value * vol_o_i_p
                pomocniodv = sirina * vol_o_i_p1

                odvoz_iskopanog_mat = Math.Round(pomocniodv - obloga_bocna_iskop - zamjenska_vrijednost, 2)
                DataGridView1.Rows(ik1).Cells(14).Value = odvoz_iskopanog_mat.ToString

            End If
            '#########################################################################################################
            'RAZUPIRANJE
            '#########################################################################################################
            Dim razupiranje_i As Double = 0
            ' Bracing goes to column 15 only when razupiranje is True and duzina exceeds
            ' min_razupiranja. Vertical walls then give sirina*duzina*2, for example 1.5*3.5*2 =
            ' 10.5; sloped walls leave the cell as it was.
            If razupiranje = True And duzina > min_razupiranja Then
                If kut_beta = 90 Then
                    razupiranje_i = sirina * duzina * 2
                    razupiranje_i = Math.Round(razupiranje_i, 2)

                    DataGridView1.Rows(ik1).Cells(15).Value = razupiranje_i.ToString
                End If
            Else
                ' When bracing is off or the section is not deeper than min_razupiranja, column 15
                ' is set to 0.
                DataGridView1.Rows(ik1).Cells(15).Value = razupiranje_i.ToString
            End If
            '################################################################################################################
            Dim volumen_iskopa_ukupn As Double = 0
            ' Net volume is the dug volume, cells 8 and 9, minus the haulage.
            volumen_iskopa_ukupn = CDbl(DataGridView1.Rows(ik1).Cells(8).Value) + CDbl(DataGridView1.Rows(ik1).Cells(9).Value) - odvoz_iskopanog_mat
            ' Columns 8 and 9 are read back from the grid, so the values written by whichever
            ' branch ran are the ones used. For example 2.4 + 1.8 - 2.52 = 1.68.
            volumen_iskopa_ukupn = Math.Round(volumen_iskopa_ukupn, 2)
            DataGridView1.Rows(ik1).Cells(16).Value = volumen_iskopa_ukupn.ToString
            'zbrajanje stavaka
            Dim ukupno_m3 = 0.0
            ' The accumulators are reset for every section. Only the totals from the last pass
            ' stay in the SUMA row.
            Dim ukupno_m21 = 0.0, ukupno_m22 = 0.0
            Dim ukupno_m31 = 0.0, ukupno_m32 = 0.0
            Dim volumen_tijela_iskopa_kutni_p22 = 0.0
            Dim volumen_odvoz_iskopanog_mat1 = 0.0, razupiranje_m1 = 0.0
            Dim volumen_iskopa_ukupno = 0.0
            Dim tt5 As String
            Dim probni_broj As Double
            ' Rows 0 to bkol inclusive are summed, which covers the section rows and the neighbour
            ' rows between them. The SUMA row at bkol+2 is outside this range, so old totals are
            ' never added back in.
            For ir As Integer = 0 To bkol
                ' A cell equal to "" or vbEmpty adds nothing. Otherwise its text is normalised to
                ' the current separator and added through implicit string-to-Double conversion.
                ' The same pattern repeats for columns 7, 8, 9, 12, 13, 14, 15 and 16.
                If DataGridView1.Rows(ir).Cells(4).Value = "" Or DataGridView1.Rows(ir).Cells(4).Value = vbEmpty Then
                Else
                    tt5 = DataGridView1.Rows(ir).Cells(4).Value
                    probni_broj = 0.6
                    If Mid(probni_broj.ToString, 2, 1) = "." Then
                        tt5 = tt5.Replace(",", ".")
                    End If
                    If Mid(probni_broj.ToString, 2, 1) = "," Then
                        tt5 = tt5.Replace(".", ",")
                    End If
                    ukupno_m3 += tt5
                End If
                If DataGridView1.Rows(ir).Cells(7).Value = "" Or DataGridView1.Rows(ir).Cells(7).Value = vbEmpty Then
                Else
                    tt5 = DataGridView1.Rows(ir).Cells(7).Value
                    probni_broj = 0.6
                    If Mid(probni_broj.ToString, 2, 1) = "." Then
                        tt5 = tt5.Replace(",", ".")
                    End If
                    If Mid(probni_broj.ToString, 2, 1) = "," Then
                        tt5 = tt5.Replace(".", ",")
                    End If
                    ukupno_m21 += tt5
                End If
                If DataGridView1.Rows(ir).Cells(8).Value = "" Or DataGridView1.Rows(ir).Cells(8).Value = vbEmpty Then
                Else
                    tt5 = DataGridView1.Rows(ir).Cells(8).Value
                    probni_broj = 0.6
                    If Mid(probni_broj.ToString, 2, 1) = "." Then
                        tt5 = tt5.Replace(",", ".")
                    End If
                    If Mid(probni_broj.ToString, 2, 1) = "," Then
                        tt5 = tt5.Replace(".", ",")
                    End If
                    ukupno_m22 += tt5
                End If

                If DataGridView1.Rows(ir).Cells(9).Value = "" Or DataGridView1.Rows(ir).Cells(9).Value = vbEmpty Then
                Else
                    tt5 = DataGridView1.Rows(ir).Cells(9).Value
                    probni_broj = 0.6
                    If Mid(probni_broj.ToString, 2, 1) = "." Then
                        tt5 = tt5.Replace(",", ".")
                    End If
                    If Mid(probni_broj.ToString, 2, 1) = "," Then
                        tt5 = tt5.Replace(".", ",")
                    End If
                    ukupno_m31 += tt5
                End If
                If DataGridView1.Rows(ir).Cells(12).Value = "" Or DataGridView1.Rows(ir).Cells(12).Value = vbEmpty Then
                Else
                    tt5 = DataGridView1.Rows(ir).Cells(12).Value
                    probni_broj = 0.6
                    If Mid(probni_broj.ToString, 2, 1) = "." Then
                        tt5 = tt5.Replace(",", ".")
                    End If
                    If Mid(probni_broj.ToString, 2, 1) = "," Then
                        tt5 = tt5.Replace(".", ",")
                    End If
                    ukupno_m32 += tt5
                End If
                If DataGridView1.Rows(ir).Cells(13).Value = "" Or DataGridView1.Rows(ir).Cells(13).Value = vbEmpty Then
                Else
                    tt5 = DataGridView1.Rows(ir).Cells(13).Value
                    probni_broj = 0.6
                    If Mid(probni_broj.ToString, 2, 1) = "." Then
                        tt5 = tt5.Replace(",", ".")
                    End If
                    If Mid(probni_broj.ToString, 2, 1) = "," Then
                        tt5 = tt5.Replace(".", ",")
                    End If
                    volumen_tijela_iskopa_kutni_p22 += tt5
                End If

                If DataGridView1.Rows(ir).Cells(14).Value = "" Or DataGridView1.Rows(ir).Cells(14).Value = vbEmpty Then
                Else
                    tt5 = DataGridView1.Rows(ir).Cells(14).Value
                    probni_broj = 0.6
                    If Mid(probni_broj.ToString, 2, 1) = "." Then
                        tt5 = tt5.Replace(",", ".")
                    End If
                    If Mid(probni_broj.ToString, 2, 1) = "," Then
                        tt5 = tt5.Replace(".", ",")
                    End If
                    volumen_odvoz_iskopanog_mat1 += tt5
                End If
                If DataGridView1.Rows(ir).Cells(15).Value = "" Or DataGridView1.Rows(ir).Cells(15).Value = vbEmpty Then
                Else
                    tt5 = DataGridView1.Rows(ir).Cells(15).Value
                    probni_broj = 0.6
                    If Mid(probni_broj.ToString, 2, 1) = "." Then
                        tt5 = tt5.Replace(",", ".")
                    End If
                    If Mid(probni_broj.ToString, 2, 1) = "," Then
                        tt5 = tt5.Replace(".", ",")
                    End If
                    razupiranje_m1 += tt5
                End If
                If DataGridView1.Rows(ir).Cells(16).Value = "" Or DataGridView1.Rows(ir).Cells(16).Value = vbEmpty Then
                Else
                    tt5 = DataGridView1.Rows(ir).Cells(16).Value
                    probni_broj = 0.6
                    If Mid(probni_broj.ToString, 2, 1) = "." Then
                        tt5 = tt5.Replace(",", ".")
                    End If
                    If Mid(probni_broj.ToString, 2, 1) = "," Then
                        tt5 = tt5.Replace(".", ",")
                    End If
                    volumen_iskopa_ukupno += tt5
                End If
                '###########################################################################################################
            Next
            ' The totals go to row bkol+2, labelled SUMA in column 0. Columns 10 and 11 get no
            ' total.
            DataGridView1.Rows(bkol + 2).Cells(0).Value = "SUMA"
            DataGridView1.Rows(bkol + 2).Cells(4).Value = ukupno_m3.ToString
            DataGridView1.Rows(bkol + 2).Cells(7).Value = ukupno_m21.ToString
            DataGridView1.Rows(bkol + 2).Cells(8).Value = ukupno_m22.ToString
            DataGridView1.Rows(bkol + 2).Cells(9).Value = ukupno_m31.ToString
            DataGridView1.Rows(bkol + 2).Cells(12).Value = ukupno_m32.ToString
            DataGridView1.Rows(bkol + 2).Cells(13).Value = volumen_tijela_iskopa_kutni_p22.ToString
            DataGridView1.Rows(bkol + 2).Cells(14).Value = volumen_odvoz_iskopanog_mat1.ToString
            DataGridView1.Rows(bkol + 2).Cells(15).Value = razupiranje_m1.ToString
            ' Column 16's total includes both the sections' net volumes and the neighbour-row
            ' values written into column 16 above.
            DataGridView1.Rows(bkol + 2).Cells(16).Value = volumen_iskopa_ukupno.ToString
        Next
    End Sub

End Class
