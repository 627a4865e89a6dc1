' Fills DataGridView1 with computed quantities when RadioButton1 becomes checked, treating every
' other grid row as a segment row and the rows beside it as opening rows. For each ListBox4 entry
' the handler writes that entry into a segment row and reads the row's cells 2 to 6. It derives
' cells 7 to 16 from those cells and from form-level values such as kut_beta, pro_okna_sirina,
' OBLOGA_ISKOP and d_iskopa_za_iskop, and fills the neighbouring rows from ListBox2 and ListBox3
' when ListBox1 flags them. After each segment it re-sums the whole grid into a SUMA row, so the
' totals left are those of the final pass. The grid is the only shared state: later steps read
' back cells that earlier steps stored as text, so the order of steps within a pass matters.
Partial Class Form_iskop2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does its work only on the transition to checked; unchecking the button raises the same event
    ''' but changes nothing, and the grid keeps whatever the last checked pass wrote.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton1.CheckedChanged
        ' Any statement that throws is skipped and execution continues with the next one. Examples
        ' are a row index beyond the grid, a ListBox index of -1, or a cell that cannot convert to
        ' Double. In those cases the affected cells silently keep their earlier values instead of
        ' the handler stopping.
        On Error Resume Next
        If RadioButton1.Checked = True Then
            ' The segment row starts at 1 and steps by 2, so ListBox4 entries 0, 1, 2 land in rows
            ' 1, 3, 5. The even rows between them are the ones the opening branches write as p - 1
            ' and p + 1.
            Dim r As Integer = 1
            For j As Integer = 0 To ListBox4.Items.Count - 1
                If j = 0 Then
                    r = 1
                Else
                    r += 2
                End If
                ' This value becomes duz a few lines later, so each pass overwrites the segment's
                ' cell 2 with its ListBox4 entry before any computation reads it.
                DataGridView1.Rows(r).Cells(2).Value = ListBox4.Items(j)
                ' k and p both hold the segment row. k addresses that row itself, while p is the
                ' anchor for the neighbouring rows p - 1 and p + 1.
                Dim k As Integer = r
                Dim A As Double
                Dim b As Double
                Dim C As Double
                Dim D As Double
                Dim decimal0
                ' Formatting 0.6 with the current culture gives "0.6" or "0,6", so the second
                ' character is the culture's decimal separator.
                D = 0.6
                decimal0 = Mid(D.ToString, 2, 1)
                ' Cells 2 and 6 are rewritten to use the current separator so that their later
                ' implicit conversion to Double parses the fraction correctly. If a cell holds
                ' Nothing or a non-string value, the late-bound Replace call fails and the cell is
                ' left as it was. Cells 4 and 5 get no such rewrite before they are converted.
                If decimal0 = "." Then
                    DataGridView1.Rows(k).Cells(2).Value = DataGridView1.Rows(k).Cells(2).Value.Replace(",", ".")
                    DataGridView1.Rows(k).Cells(6).Value = DataGridView1.Rows(k).Cells(6).Value.Replace(",", ".")
                End If
                If decimal0 = "," Then
                    DataGridView1.Rows(k).Cells(2).Value = DataGridView1.Rows(k).Cells(2).Value.Replace(".", ",")
                    DataGridView1.Rows(k).Cells(6).Value = DataGridView1.Rows(k).Cells(6).Value.Replace(".", ",")
                End If
                ' b and s are copied from form-level values once per pass. b feeds the slope and
                ' cell 13 formulas. s decides when row p + 1 is also filled and where the SUMA row
                ' goes.
                b = d_iskopa_za_iskop
                Dim s As Integer = list2_count_za_iskop
                Dim p As Integer = k

                Dim duz As Double
                Dim sir As Double
                Dim vis As Double
                ' These assignments convert cell contents to Double under the current culture.
                ' That is why the separator rewrite above has to run first for cells 2 and 6.
                duz = DataGridView1.Rows(k).Cells(2).Value
                vis = DataGridView1.Rows(k).Cells(4).Value
                sir = DataGridView1.Rows(k).Cells(5).Value
                C = DataGridView1.Rows(k).Cells(6).Value 'klizne ravnine

                Dim povrsina_bocne_ilice As Double = 0
                ' For example, C = 1.2 and vis = 3 give 3.6, stored as text in cell 7 and reused
                ' as povrsina_bocne_ilice by the vertical formulas below.
                povrsina_bocne_ilice = Math.Round((C * vis), 2)
                DataGridView1.Rows(k).Cells(7).Value = povrsina_bocne_ilice.ToString ' povrsina bocne ilice

                Dim volumen_rovna As Double = 0
                Dim volumen_dosko As Double = 0
                ' The two length branches are separate If blocks but exclude each other, and duz
                ' exactly 2 takes this first one. Here the whole length goes into cell 8 and cell
                ' 9 gets 0, because volumen_dosko is still 0.
                If duz <= 2 Then
                    ' The comparison with 90 is exact. Only kut_beta equal to 90 uses the plain
                    ' product; any other value takes the tangent-based branch.
                    If kut_beta = 90 Then
                        ' With povrsina_bocne_ilice 3.6 and duz 1.5 this stores 5.4 in cell 8.
                        volumen_rovna = povrsina_bocne_ilice * duz
                        volumen_rovna = Math.Round(volumen_rovna, 2)
                        DataGridView1.Rows(k).Cells(8).Value = volumen_rovna.ToString
                        DataGridView1.Rows(k).Cells(9).Value = volumen_dosko.ToString
                        ' ListBox1, ListBox2 and ListBox3 are indexed by the same number as the
                        ' grid row. The item at p - 1 therefore both flags the row before the
                        ' segment and supplies its sizes. The flag is compared as the text "1".
                        If ListBox1.Items(p - 1) = "1" Then
                            If pro_okna = True Then
                                Dim w_iskop As Double
                                Dim h_iskop As Double
                                ' ListBox2 and ListBox3 items are divided by 100 before use; an
                                ' item of 80 becomes 0.8.
                                w_iskop = (ListBox2.Items(p - 1) / 100)
                                h_iskop = (ListBox3.Items(p - 1) / 100)
                                Dim volumen_pravokutnika As Double
                                Dim volumen_ploce As Double
                                ' The opening volume is (w + pro_okna_sirina) * (h +
                                ' pro_okna_sirina) * duz minus C * C * duz, rounded and clamped at
                                ' zero. With w 0.8, h 0.6, pro_okna_sirina 0.2, C 0.6 and duz 1.5:
                                ' 1.0 * 0.8 * 1.5 = 1.2, minus 0.54, gives 0.66. With C 1.2 the
                                ' subtraction goes negative and 0 is stored.
                                volumen_pravokutnika = ((w_iskop + pro_okna_sirina) * (h_iskop + pro_okna_sirina) * duz)
                                volumen_ploce = (C * C * duz)
                                volumen_pravokutnika = Math.Round(((volumen_pravokutnika) - volumen_ploce), 2)
                                If volumen_pravokutnika < 0 Then
                                    volumen_pravokutnika = 0
                                End If
                                ' In this short-length case the opening row gets the same value in
                                ' cells 8 and 16, and 0 in cell 9.
                                DataGridView1.Rows(p - 1).Cells(8).Value = volumen_pravokutnika.ToString
                                DataGridView1.Rows(p - 1).Cells(16).Value = volumen_pravokutnika.ToString
                                DataGridView1.Rows(p - 1).Cells(9).Value = volumen_dosko.ToString
                                ' Row p + 1 is filled only when the segment row equals s - 2,
                                ' using the ListBox2 and ListBox3 items at p + 1. It stays under
                                ' the p - 1 flag and pro_okna checks; ListBox1 at p + 1 is not
                                ' consulted.
                                If p = s - 2 Then
                                    Dim w_iskop1 As Double
                                    Dim h_iskop1 As Double
                                    w_iskop1 = (ListBox2.Items(p + 1) / 100)
                                    h_iskop1 = (ListBox3.Items(p + 1) / 100)
                                    Dim volumen_pravokutnika1 As Double
                                    Dim volumen_ploce1 As Double
                                    volumen_pravokutnika1 = ((w_iskop1 + pro_okna_sirina) * (h_iskop1 + pro_okna_sirina) * duz)
                                    volumen_ploce1 = (C * C * duz)
                                    volumen_pravokutnika1 = Math.Round(((volumen_pravokutnika1) - volumen_ploce1), 2)
                                    If volumen_pravokutnika1 < 0 Then
                                        volumen_pravokutnika1 = 0
                                    End If
                                    DataGridView1.Rows(p + 1).Cells(8).Value = volumen_pravokutnika1.ToString
                                    DataGridView1.Rows(p + 1).Cells(9).Value = volumen_dosko.ToString
                                    DataGridView1.Rows(p + 1).Cells(16).Value = volumen_pravokutnika1.ToString
                                End If
                            End If
                        End If
                    Else
                        ' The sloped case converts 90 - kut_beta from degrees to radians, since
                        ' the constant is pi / 180, and takes its tangent. duz serves both as the
                        ' length and as the height in g = duz * tan.
                        Dim x As Double = 0
                        Dim g As Double = 0
                        Dim kut_pi As Double
                        Dim kut_beta_blank2 As Double
                        kut_beta_blank2 = 90 - kut_beta
                        kut_pi = 0.01745329251994329576923690768489 * kut_beta_blank2
                        Dim kut_omjer2 = Math.Tan(kut_pi)
                        Dim h_iskop2 As Double
                        h_iskop2 = duz
                        g = h_iskop2 * kut_omjer2
                        ' x = duz * (C + duz * tan), so the slope term grows with the square of
                        ' duz. With kut_beta 60 (tan 30° ≈ 0.57735), duz 1.5, C 1.2 and vis 3: g ≈
                        ' 0.866, x ≈ 1.8 + 1.299 = 3.099, and cell 8 gets 9.3.
                        x = C * duz + (duz * g)
                        volumen_rovna = vis * x
                        volumen_rovna = Math.Round(volumen_rovna, 2)
                        DataGridView1.Rows(k).Cells(8).Value = volumen_rovna.ToString
                        DataGridView1.Rows(k).Cells(9).Value = volumen_dosko.ToString
                        ' The opening rows are computed exactly as in the vertical case; kut_beta
                        ' does not enter the opening formula.
                        If ListBox1.Items(p - 1) = "1" Then
                            If pro_okna = True Then
                                Dim w_iskop As Double
                                Dim h_iskop As Double
                                w_iskop = (ListBox2.Items(p - 1) / 100)
                                h_iskop = (ListBox3.Items(p - 1) / 100)
                                Dim volumen_pravokutnika As Double
                                Dim volumen_ploce As Double
                                volumen_pravokutnika = ((w_iskop + pro_okna_sirina) * (h_iskop + pro_okna_sirina) * duz)
                                volumen_ploce = (C * C * duz)
                                volumen_pravokutnika = Math.Round(((volumen_pravokutnika) - volumen_ploce), 2)
                                If volumen_pravokutnika < 0 Then
                                    volumen_pravokutnika = 0
                                End If
                                DataGridView1.Rows(p - 1).Cells(8).Value = volumen_pravokutnika.ToString
                                DataGridView1.Rows(p - 1).Cells(9).Value = volumen_dosko.ToString
                                DataGridView1.Rows(p - 1).Cells(16).Value = volumen_pravokutnika.ToString
                                If p = s - 2 Then
                                    Dim w_iskop1 As Double
                                    Dim h_iskop1 As Double
                                    w_iskop1 = (ListBox2.Items(p + 1) / 100)
                                    h_iskop1 = (ListBox3.Items(p + 1) / 100)
                                    Dim volumen_pravokutnika1 As Double
                                    Dim volumen_ploce1 As Double
                                    volumen_pravokutnika1 = ((w_iskop1 + pro_okna_sirina) * (h_iskop1 + pro_okna_sirina) * duz)
                                    volumen_ploce1 = (C * C * duz)
                                    volumen_pravokutnika1 = Math.Round(((volumen_pravokutnika1) - volumen_ploce1), 2)
                                    If volumen_pravokutnika1 < 0 Then
                                        volumen_pravokutnika1 = 0
                                    End If
                                    DataGridView1.Rows(p + 1).Cells(8).Value = volumen_pravokutnika1.ToString
                                    DataGridView1.Rows(p + 1).Cells(9).Value = volumen_dosko.ToString
                                    DataGridView1.Rows(p + 1).Cells(16).Value = volumen_pravokutnika1.ToString
                                End If
                            End If
                        End If
                    End If
                End If
                ' Longer lengths are split into the first 2 units, which go to cell 8, and the
                ' remaining duz - 2, which go to cell 9. volumen_dosko2_bok adds up both opening
                ' parts for cell 16 of row p - 1.
                If duz > 2 Then
                    Dim volumen_dosko2_bok As Double = 0
                    If kut_beta = 90 Then
                        ' With povrsina_bocne_ilice 3.6 and duz 5, cell 8 gets 7.2 and cell 9 gets
                        ' 3.6 * 3 = 10.8.
                        volumen_rovna = povrsina_bocne_ilice * 2
                        volumen_rovna = Math.Round(volumen_rovna, 2)
                        DataGridView1.Rows(k).Cells(8).Value = volumen_rovna.ToString
                        volumen_dosko = povrsina_bocne_ilice * (duz - 2)
                        volumen_dosko = Math.Round(volumen_dosko, 2)
                        DataGridView1.Rows(k).Cells(9).Value = volumen_dosko.ToString
                        ' This first opening block covers only the 2-unit part and writes cell 8
                        ' of the neighbour rows. It keeps that part in volumen_dosko2_bok so the
                        ' second block can add to it.
                        If ListBox1.Items(p - 1) = "1" Then
                            If pro_okna = True Then
                                Dim w_iskop As Double
                                Dim h_iskop As Double
                                w_iskop = (ListBox2.Items(p - 1) / 100)
                                h_iskop = (ListBox3.Items(p - 1) / 100)
                                Dim volumen_pravokutnika As Double
                                Dim volumen_ploce As Double
                                ' With w 0.8, h 0.6, pro_okna_sirina 0.2 and C 0.6, this part is
                                ' 1.0 * 0.8 * 2 - 0.72 = 0.88.
                                volumen_pravokutnika = ((w_iskop + pro_okna_sirina) * (h_iskop + pro_okna_sirina) * 2)
                                volumen_ploce = (C * C * 2)
                                volumen_pravokutnika = Math.Round(((volumen_pravokutnika) - volumen_ploce), 2)
                                If volumen_pravokutnika < 0 Then
                                    volumen_pravokutnika = 0
                                End If
                                DataGridView1.Rows(p - 1).Cells(8).Value = volumen_pravokutnika.ToString
                                volumen_dosko2_bok = volumen_pravokutnika
                                If p = s - 2 Then
                                    Dim w_iskop1 As Double
                                    Dim h_iskop1 As Double
                                    w_iskop1 = (ListBox2.Items(p + 1) / 100)
                                    h_iskop1 = (ListBox3.Items(p + 1) / 100)
                                    Dim volumen_pravokutnika1 As Double
                                    Dim volumen_ploce1 As Double
                                    volumen_pravokutnika1 = ((w_iskop1 + pro_okna_sirina) * (h_iskop1 + pro_okna_sirina) * 2)
                                    volumen_ploce1 = (C * C * 2)
                                    volumen_pravokutnika1 = Math.Round(((volumen_pravokutnika1) - volumen_ploce1), 2)
                                    If volumen_pravokutnika1 < 0 Then
                                        volumen_pravokutnika1 = 0
                                    End If
                                    DataGridView1.Rows(p + 1).Cells(8).Value = volumen_pravokutnika1.ToString
                                End If
                            End If
                        End If
                        ' This second block covers the duz - 2 part and writes cell 9. It then
                        ' sets cell 16 to the sum of both parts. With the same sizes and duz 5 it
                        ' gives 2.4 - 1.08 = 1.32, so cell 16 becomes 0.88 + 1.32 = 2.2.
                        If ListBox1.Items(p - 1) = "1" Then
                            If pro_okna = True Then
                                Dim w_iskop As Double
                                Dim h_iskop As Double
                                w_iskop = (ListBox2.Items(p - 1) / 100)
                                h_iskop = (ListBox3.Items(p - 1) / 100)
                                Dim volumen_pravokutnika As Double
                                Dim volumen_ploce As Double
                                volumen_pravokutnika = ((w_iskop + pro_okna_sirina) * (h_iskop + pro_okna_sirina) * (duz - 2))
                                volumen_ploce = (C * C * (duz - 2))
                                volumen_pravokutnika = Math.Round(((volumen_pravokutnika) - volumen_ploce), 2)
                                If volumen_pravokutnika < 0 Then
                                    volumen_pravokutnika = 0
                                End If
                                DataGridView1.Rows(p - 1).Cells(9).Value = volumen_pravokutnika.ToString
                                volumen_dosko2_bok += volumen_pravokutnika
                                DataGridView1.Rows(p - 1).Cells(16).Value = volumen_dosko2_bok.ToString
                                If p = s - 2 Then
                                    Dim w_iskop1 As Double
                                    Dim h_iskop1 As Double
                                    w_iskop1 = (ListBox2.Items(p + 1) / 100)
                                    h_iskop1 = (ListBox3.Items(p + 1) / 100)
                                    Dim volumen_pravokutnika1 As Double
                                    Dim volumen_ploce1 As Double
                                    volumen_pravokutnika1 = ((w_iskop1 + pro_okna_sirina) * (h_iskop1 + pro_okna_sirina) * (duz - 2))
                                    volumen_ploce1 = (C * C * (duz - 2))
                                    volumen_pravokutnika1 = Math.Round(((volumen_pravokutnika1) - volumen_ploce1), 2)
                                    If volumen_pravokutnika1 < 0 Then
                                        volumen_pravokutnika1 = 0
                                    End If
                                    DataGridView1.Rows(p + 1).Cells(9).Value = volumen_pravokutnika1.ToString
                                    ' The first part for row p + 1 is out of scope here, so it is
                                    ' read back from that row's cell 8. This works because it was
                                    ' stored a few lines earlier with ToString under the same
                                    ' culture.
                                    volumen_dosko2_bok = CDbl(DataGridView1.Rows(p + 1).Cells(8).Value) + volumen_pravokutnika1
                                    DataGridView1.Rows(p + 1).Cells(16).Value = volumen_dosko2_bok.ToString
                                End If
                            End If
                        End If
                    Else
                        ' The sloped split computes the first 2 units as if the length were 2.
                        ' With kut_beta 60, C 1.2 and vis 3: g ≈ 1.1547, x ≈ 2.4 + 2.3094 =
                        ' 4.7094, and cell 8 gets 14.13.
                        Dim x As Double = 0
                        Dim g As Double = 0
                        Dim kut_pi As Double
                        Dim kut_beta_blank2 As Double
                        kut_beta_blank2 = 90 - kut_beta
                        kut_pi = 0.01745329251994329576923690768489 * kut_beta_blank2
                        Dim kut_omjer2 = Math.Tan(kut_pi)
                        Dim h_iskop2 As Double
                        h_iskop2 = 2
                        g = h_iskop2 * kut_omjer2
                        x = C * 2 + (2 * g)
                        volumen_rovna = vis * x
                        volumen_rovna = Math.Round(volumen_rovna, 2)
                        DataGridView1.Rows(k).Cells(8).Value = volumen_rovna.ToString
                        ' Cell 9 is the full-length sloped figure minus the 2-unit one, so cells 8
                        ' and 9 add up to vis * x1 apart from rounding. With duz 5: x1 ≈ 6 +
                        ' 14.4338 = 20.4338 and y_dosko ≈ 15.7244, so cell 9 gets 47.17. Because
                        ' of the squared slope term, this is not proportional to duz - 2.
                        Dim x1 As Double = 0
                        Dim g1 As Double = 0
                        Dim y_dosko As Double = 0
                        Dim kut_pi1 As Double
                        Dim kut_beta_blank21 As Double
                        kut_beta_blank21 = 90 - kut_beta
                        kut_pi1 = 0.01745329251994329576923690768489 * kut_beta_blank21
                        Dim kut_omjer21 = Math.Tan(kut_pi1)
                        Dim h_iskop21 As Double
                        h_iskop21 = duz
                        g1 = h_iskop21 * kut_omjer21
                        x1 = C * duz + (duz * g1)
                        y_dosko = x1 - x
                        volumen_dosko = vis * y_dosko
                        volumen_dosko = Math.Round(volumen_dosko, 2)
                        DataGridView1.Rows(k).Cells(9).Value = volumen_dosko.ToString
                        ' Both opening blocks below repeat the vertical long-length ones: 2 units
                        ' into cell 8, duz - 2 into cell 9, and their sum into cell 16.
                        If ListBox1.Items(p - 1) = "1" Then
                            If pro_okna = True Then
                                Dim w_iskop As Double
                                Dim h_iskop As Double
                                w_iskop = (ListBox2.Items(p - 1) / 100)
                                h_iskop = (ListBox3.Items(p - 1) / 100)
                                Dim volumen_pravokutnika As Double
                                Dim volumen_ploce As Double
                                volumen_pravokutnika = ((w_iskop + pro_okna_sirina) * (h_iskop + pro_okna_sirina) * 2)
                                volumen_ploce = (C * C * 2)
                                volumen_pravokutnika = Math.Round(((volumen_pravokutnika) - volumen_ploce), 2)
                                If volumen_pravokutnika < 0 Then
                                    volumen_pravokutnika = 0
                                End If
                                DataGridView1.Rows(p - 1).Cells(8).Value = volumen_pravokutnika.ToString
                                volumen_dosko2_bok = volumen_pravokutnika
                                If p = s - 2 Then
                                    Dim w_iskop1 As Double
                                    Dim h_iskop1 As Double
                                    w_iskop1 = (ListBox2.Items(p + 1) / 100)
                                    h_iskop1 = (ListBox3.Items(p + 1) / 100)
                                    Dim volumen_pravokutnika1 As Double
                                    Dim volumen_ploce1 As Double
                                    volumen_pravokutnika1 = ((w_iskop1 + pro_okna_sirina) * (h_iskop1 + pro_okna_sirina) * 2)
                                    volumen_ploce1 = (C * C * 2)
                                    volumen_pravokutnika1 = Math.Round(((volumen_pravokutnika1) - volumen_ploce1), 2)
                                    If volumen_pravokutnika1 < 0 Then
                                        volumen_pravokutnika1 = 0
                                    End If
                                    DataGridView1.Rows(p + 1).Cells(8).Value = volumen_pravokutnika1.ToString
                                End If
                            End If
                        End If
                        If ListBox1.Items(p - 1) = "1" Then
                            If pro_okna = True Then
                                Dim w_iskop As Double
                                Dim h_iskop As Double
                                w_iskop = (ListBox2.Items(p - 1) / 100)
                                h_iskop = (ListBox3.Items(p - 1) / 100)
                                Dim volumen_pravokutnika As Double
                                Dim volumen_ploce As Double
                                volumen_pravokutnika = ((w_iskop + pro_okna_sirina) * (h_iskop + pro_okna_sirina) * (duz - 2))
                                volumen_ploce = (C * C * (duz - 2))
                                volumen_pravokutnika = Math.Round(((volumen_pravokutnika) - volumen_ploce), 2)
                                If volumen_pravokutnika < 0 Then
                                    volumen_pravokutnika = 0
                                End If
                                DataGridView1.Rows(p - 1).Cells(9).Value = volumen_pravokutnika.ToString
                                volumen_dosko2_bok += volumen_pravokutnika
                                DataGridView1.Rows(p - 1).Cells(16).Value = volumen_dosko2_bok.ToString
                                If p = s - 2 Then
                                    Dim w_iskop1 As Double
                                    Dim h_iskop1 As Double
                                    w_iskop1 = (ListBox2.Items(p + 1) / 100)
                                    h_iskop1 = (ListBox3.Items(p + 1) / 100)
                                    Dim volumen_pravokutnika1 As Double
                                    Dim volumen_ploce1 As Double
                                    volumen_pravokutnika1 = ((w_iskop1 + pro_okna_sirina) * (h_iskop1 + pro_okna_sirina) * (duz - 2))
                                    volumen_ploce1 = (C * C * (duz - 2))
                                    volumen_pravokutnika1 = Math.Round(((volumen_pravokutnika1) - volumen_ploce1), 2)
                                    If volumen_pravokutnika1 < 0 Then
                                        volumen_pravokutnika1 = 0
                                    End If
                                    DataGridView1.Rows(p + 1).Cells(9).Value = volumen_pravokutnika1.ToString
                                    volumen_dosko2_bok = CDbl(DataGridView1.Rows(p + 1).Cells(8).Value) + volumen_pravokutnika1
                                    DataGridView1.Rows(p + 1).Cells(16).Value = volumen_dosko2_bok.ToString
                                End If
                            End If
                        End If
                    End If

                End If

                Dim volumen_zemlje As Double = 0

                ' For kut_beta 90 this multiplies povrsina_bocne_ilice by OBLOGA_ISKOP plus sir
                ' scaled by 0.001. With OBLOGA_ISKOP 0.2, sir 400 and povrsina_bocne_ilice 3.6,
                ' cell 10 gets 0.6 * 3.6 = 2.16.
                If kut_beta = 90 Then
                    volumen_zemlje = Math.Round((OBLOGA_ISKOP + (sir * 0.001)) * povrsina_bocne_ilice, 2)
                    DataGridView1.Rows(k).Cells(10).Value = volumen_zemlje.ToString
                Else
                    Dim x3 As Double = 0
                    Dim g3 As Double = 0
                    Dim kut_pi3 As Double
                    Dim kut_beta_blank3 As Double
                    kut_beta_blank3 = 90 - kut_beta
                    kut_pi3 = 0.01745329251994329576923690768489 * kut_beta_blank3
                    Dim kut_omjer3 = Math.Tan(kut_pi3)
                    Dim e3 As Double
                    e3 = b
                    g3 = e3 * kut_omjer3
                    g3 = 2 * g3
                    ' In the sloped case C is first reduced by 2 * b * tan and rounded. With b 0.3
                    ' and tan 30°, 1.2 - 0.3464 rounds to 0.85.
                    x3 = Math.Round((C - g3), 2)

                    Dim x4 As Double = 0
                    Dim g4 As Double = 0
                    Dim y_dosko4 As Double = 0
                    Dim e4 As Double

                    e4 = OBLOGA_ISKOP + (sir * 0.001)
                    g4 = e4 * kut_omjer3
                    ' The reduced width then goes through the same width-plus-slope form, with e4
                    ' as the depth. With e4 0.6: 0.85 * 0.6 + 0.6 * 0.3464 ≈ 0.7178, and times vis
                    ' 3 this gives 2.15 in cell 10.
                    y_dosko4 = x3 * e4 + (e4 * g4)
                    volumen_zemlje = y_dosko4 * vis
                    volumen_zemlje = Math.Round(volumen_zemlje, 2)
                    DataGridView1.Rows(k).Cells(10).Value = volumen_zemlje.ToString
                End If

                Dim povrsina_oblage As Double = 0
                ' Cell 11 uses the pi * r² * vis form, with r equal to half of sir * 0.001. With
                ' sir 400 and vis 3: 0.2² * pi * 3 ≈ 0.377, stored as 0.38.
                povrsina_oblage = (sir * 0.001) / 2
                povrsina_oblage = povrsina_oblage * povrsina_oblage
                povrsina_oblage = povrsina_oblage * Math.PI * vis
                povrsina_oblage = Math.Round(povrsina_oblage, 2)
                DataGridView1.Rows(k).Cells(11).Value = povrsina_oblage.ToString

                Dim volumen_zemlje_bez_obloge As Double = 0
                ' Cell 12 is cell 10 minus cell 11, for example 2.16 - 0.38 = 1.78. It is not
                ' clamped, so it goes negative when cell 11 is the larger.
                volumen_zemlje_bez_obloge = Math.Round((volumen_zemlje - povrsina_oblage), 2)
                DataGridView1.Rows(k).Cells(12).Value = volumen_zemlje_bez_obloge.ToString

                Dim volumen_oblage As Double = 0
                If kut_beta = 90 Then
                    ' For kut_beta 90, cell 13 is b * povrsina_bocne_ilice, for example 0.3 * 3.6
                    ' = 1.08.
                    volumen_oblage = Math.Round(b * povrsina_bocne_ilice, 2)
                    DataGridView1.Rows(k).Cells(13).Value = volumen_oblage.ToString
                Else
                    Dim kut_pi6 As Double
                    Dim kut_beta_blank6 As Double
                    kut_beta_blank6 = 90 - kut_beta
                    kut_pi6 = 0.01745329251994329576923690768489 * kut_beta_blank6
                    Dim kut_omjer6 = Math.Tan(kut_pi6)
                    Dim x6 As Double = 0
                    Dim g6 As Double = 0
                    Dim e6 As Double
                    e6 = b
                    g6 = e6 * kut_omjer6
                    ' The sloped case uses the width-plus-slope form with b as the depth. With C
                    ' 1.2, b 0.3, tan 30° and vis 3: (0.36 + 0.3 * 0.1732) * 3 ≈ 1.24.
                    x6 = C * e6 + (e6 * g6)
                    volumen_oblage = x6 * vis
                    volumen_oblage = Math.Round(volumen_oblage, 2)
                    DataGridView1.Rows(k).Cells(13).Value = volumen_oblage.ToString
                End If

                Dim volumen_vc As Double = 0

                If kut_beta = 90 Then
                    Dim volumen_zemlje_bez_obloge2 As Double
                    ' Cell 3 is converted with CDbl directly, without the separator rewrite used
                    ' for cells 2 and 6. Cell 14 is cell 3 times povrsina_bocne_ilice minus cells
                    ' 10 and 13. With cell 3 = 2: 7.2 - 2.16 - 1.08 = 3.96. The result is not
                    ' clamped, so a small cell 3 gives a negative value.
                    volumen_zemlje_bez_obloge2 = povrsina_bocne_ilice * CDbl(DataGridView1.Rows((k)).Cells(3).Value)
                    volumen_vc = Math.Round(volumen_zemlje_bez_obloge2 - volumen_zemlje - volumen_oblage, 2)
                    DataGridView1.Rows(k).Cells(14).Value = volumen_vc.ToString
                Else
                    Dim x5 As Double = 0
                    Dim g5 As Double = 0
                    Dim kut_pi5 As Double
                    Dim kut_beta_blank5 As Double
                    kut_beta_blank5 = 90 - kut_beta
                    kut_pi5 = 0.01745329251994329576923690768489 * kut_beta_blank5
                    Dim kut_omjer5 = Math.Tan(kut_pi5)
                    Dim visina_temeljnice5 As Double
                    Dim y_sirina_vc As Double
                    visina_temeljnice5 = CDbl(DataGridView1.Rows((k)).Cells(3).Value)
                    g5 = visina_temeljnice5 * kut_omjer5
                    ' In the sloped case, cell 3 takes the place of the depth in C * t + t * t *
                    ' tan. The result is scaled by vis before cells 10 and 13 are subtracted.
                    y_sirina_vc = C * CDbl(DataGridView1.Rows((k)).Cells(3).Value) + (CDbl(DataGridView1.Rows((k)).Cells(3).Value) * g5)
                    volumen_vc = vis * y_sirina_vc
                    volumen_vc = Math.Round(volumen_vc - volumen_zemlje - volumen_oblage, 2)
                    DataGridView1.Rows(k).Cells(14).Value = volumen_vc.ToString
                End If


                Dim volumen_zidica As Double = 0

                ' A nonzero cell 15 needs razupiranje set, duz above min_razupiranja and kut_beta
                ' exactly 90; the value is vis * duz * 2, for example 3 * 5 * 2 = 30. When the
                ' first two conditions hold but the angle is not 90, neither branch writes cell 15
                ' and it keeps its earlier content. Every other case writes 0.
                If razupiranje = True And duz > min_razupiranja Then
                    If kut_beta = 90 Then
                        volumen_zidica = vis * duz * 2
                        volumen_zidica = Math.Round(volumen_zidica, 2)
                        DataGridView1.Rows(k).Cells(15).Value = volumen_zidica.ToString
                    End If
                Else
                    DataGridView1.Rows(k).Cells(15).Value = volumen_zidica.ToString
                End If


                Dim sub_rovna_dosko As Double = 0
                ' This is the dug volume, cells 8 and 9, less cell 14. Only the segment
                ' row's cell 16 is set here, so the opening rows keep the cell 16 written above.
                sub_rovna_dosko = Math.Round((CDbl(DataGridView1.Rows(k).Cells(8).Value) + CDbl(DataGridView1.Rows(k).Cells(9).Value) - volumen_vc), 2)
                ' With cells 8 and 9 at 7.2 and 10.8 and volumen_vc 3.96, the segment's cell 16
                ' becomes 14.04.
                DataGridView1.Rows(k).Cells(16).Value = sub_rovna_dosko.ToString

                ' The totals are declared inside the outer loop, so each pass rebuilds them from
                ' zero rather than adding to the previous pass.
                Dim ukupna As Double = 0
                Dim volumen_dosko1 As Double = 0
                Dim volumen_rovna1 As Double = 0
                Dim povrsina_bocne_ilice1 As Double = 0
                Dim volumen_zemlje1 As Double = 0
                Dim povrsina_oblage1 As Double = 0
                Dim volumen_zemlje_bez_obloge1 As Double = 0
                Dim volumen_oblage1 As Double = 0
                Dim volumen_vc1 As Double = 0
                Dim volumen_zidica1 As Double = 0
                Dim ukupna_sub_rovna1 As Double = 0

                ' Rows 0 through list2_count_za_iskop are scanned inclusively, so segment rows,
                ' opening rows and any other filled rows in that range all count. The SUMA row at
                ' s + 2 lies above that range, so its own values are never added back in.
                For i As Integer = 0 To list2_count_za_iskop
                    ' A blank or Nothing cell is skipped. Nothing compared with "" counts as equal
                    ' under late-bound comparison, so such cells add nothing.
                    If DataGridView1.Rows(i).Cells(4).Value = "" Or DataGridView1.Rows(i).Cells(4).Value = vbEmpty Then
                    Else
                        Dim decimal1
                        Dim myText As String
                        myText = DataGridView1.Rows(i).Cells(4).Value
                        ' Each column repeats the separator test on 0.6 and rewrites the text
                        ' before CDbl. This lets values typed with either separator sum correctly
                        ' under the current culture.
                        A = 0.6
                        decimal1 = Mid(A.ToString, 2, 1)
                        If decimal1 = "." Then
                            myText = myText.Replace(",", ".")
                        End If
                        If decimal1 = "," Then
                            myText = myText.Replace(".", ",")
                        End If
                        ' The cell 4 values, read earlier as vis, are added up into the SUMA row's
                        ' cell 4.
                        ukupna = ukupna + CDbl(myText)
                    End If

                    If DataGridView1.Rows(i).Cells(7).Value = "" Or DataGridView1.Rows(i).Cells(7).Value = vbEmpty Then
                    Else
                        Dim decimal2
                        Dim myText2 As String
                        myText2 = DataGridView1.Rows(i).Cells(7).Value
                        A = 0.6
                        decimal2 = Mid(A.ToString, 2, 1)
                        If decimal2 = "." Then
                            myText2 = myText2.Replace(",", ".")
                        End If
                        If decimal2 = "," Then
                            myText2 = myText2.Replace(".", ",")
                        End If
                        povrsina_bocne_ilice1 = povrsina_bocne_ilice1 + CDbl(myText2)
                    End If

                    If DataGridView1.Rows(i).Cells(8).Value = "" Or DataGridView1.Rows(i).Cells(8).Value = vbEmpty Then
                    Else
                        Dim decimal3
                        Dim myText3 As String
                        myText3 = DataGridView1.Rows(i).Cells(8).Value
                        A = 0.6
                        decimal3 = Mid(A.ToString, 2, 1)
                        If decimal3 = "." Then
                            myText3 = myText3.Replace(",", ".")
                        End If
                        If decimal3 = "," Then
                            myText3 = myText3.Replace(".", ",")
                        End If
                        volumen_rovna1 = volumen_rovna1 + CDbl(myText3)
                    End If

                    If DataGridView1.Rows(i).Cells(9).Value = "" Or DataGridView1.Rows(i).Cells(9).Value = vbEmpty Then
                    Else
                        Dim decimal4
                        Dim myText4 As String
                        myText4 = DataGridView1.Rows(i).Cells(9).Value
                        A = 0.6
                        decimal4 = Mid(A.ToString, 2, 1)
                        If decimal4 = "." Then
                            myText4 = myText4.Replace(",", ".")
                        End If
                        If decimal4 = "," Then
                            myText4 = myText4.Replace(".", ",")
                        End If
                        volumen_dosko1 = volumen_dosko1 + CDbl(myText4)
                    End If

                    If DataGridView1.Rows(i).Cells(12).Value = "" Or DataGridView1.Rows(i).Cells(12).Value = vbEmpty Then
                    Else
                        Dim decimal5
                        Dim myText5 As String
                        myText5 = DataGridView1.Rows(i).Cells(12).Value
                        A = 0.6
                        decimal5 = Mid(A.ToString, 2, 1)
                        If decimal5 = "." Then
                            myText5 = myText5.Replace(",", ".")
                        End If
                        If decimal5 = "," Then
                            myText5 = myText5.Replace(".", ",")
                        End If
                        volumen_zemlje_bez_obloge1 = volumen_zemlje_bez_obloge1 + CDbl(myText5)
                    End If

                    If DataGridView1.Rows(i).Cells(13).Value = "" Or DataGridView1.Rows(i).Cells(13).Value = vbEmpty Then
                    Else
                        Dim decimal6
                        Dim myText6 As String
                        myText6 = DataGridView1.Rows(i).Cells(13).Value
                        A = 0.6
                        decimal6 = Mid(A.ToString, 2, 1)
                        If decimal6 = "." Then
                            myText6 = myText6.Replace(",", ".")
                        End If
                        If decimal6 = "," Then
                            myText6 = myText6.Replace(".", ",")
                        End If
                        volumen_oblage1 = volumen_oblage1 + CDbl(myText6)
                    End If

                    If DataGridView1.Rows(i).Cells(14).Value = "" Or DataGridView1.Rows(i).Cells(14).Value = vbEmpty Then
                    Else
                        Dim decimal7
                        Dim myText7 As String
                        myText7 = DataGridView1.Rows(i).Cells(14).Value
                        A = 0.6
                        decimal7 = Mid(A.ToString, 2, 1)
                        If decimal7 = "." Then
                            myText7 = myText7.Replace(",", ".")
                        End If
                        If decimal7 = "," Then
                            myText7 = myText7.Replace(".", ",")
                        End If
                        volumen_vc1 = volumen_vc1 + CDbl(myText7)
                    End If

                    If DataGridView1.Rows(i).Cells(15).Value = "" Or DataGridView1.Rows(i).Cells(15).Value = vbEmpty Then
                    Else
                        Dim decimal8
                        Dim myText8 As String
                        myText8 = DataGridView1.Rows(i).Cells(15).Value
                        A = 0.6
                        decimal8 = Mid(A.ToString, 2, 1)
                        If decimal8 = "." Then
                            myText8 = myText8.Replace(",", ".")
                        End If
                        If decimal8 = "," Then
                            myText8 = myText8.Replace(".", ",")
                        End If
                        volumen_zidica1 = volumen_zidica1 + CDbl(myText8)
                    End If

                    ' Cell 16 is the last column checked in each row, so Continue For here has the
                    ' same effect as simply skipping the addition.
                    If DataGridView1.Rows(i).Cells(16).Value = "" Or DataGridView1.Rows(i).Cells(16).Value = vbEmpty Then
                        Continue For
                    Else
                        Dim decimal9
                        Dim myText9 As String
                        myText9 = DataGridView1.Rows(i).Cells(16).Value
                        A = 0.6
                        decimal9 = Mid(A.ToString, 2, 1)
                        If decimal9 = "." Then
                            myText9 = myText9.Replace(",", ".")
                        End If
                        If decimal9 = "," Then
                            myText9 = myText9.Replace(".", ",")
                        End If
                        ukupna_sub_rovna1 = ukupna_sub_rovna1 + CDbl(myText9)
                    End If
                Next
                ' The SUMA row sits two rows below s and is overwritten on every pass, so after
                ' the loop it shows the sums from the final pass. Cells 10 and 11 get no total
                ' here.
                DataGridView1.Rows(s + 2).Cells(0).Value = "SUMA"
                DataGridView1.Rows(s + 2).Cells(4).Value = ukupna.ToString
                DataGridView1.Rows(s + 2).Cells(7).Value = povrsina_bocne_ilice1.ToString
                DataGridView1.Rows(s + 2).Cells(8).Value = volumen_rovna1.ToString
                DataGridView1.Rows(s + 2).Cells(9).Value = volumen_dosko1.ToString
                DataGridView1.Rows(s + 2).Cells(12).Value = volumen_zemlje_bez_obloge1.ToString
                DataGridView1.Rows(s + 2).Cells(13).Value = volumen_oblage1.ToString
                DataGridView1.Rows(s + 2).Cells(14).Value = volumen_vc1.ToString
                DataGridView1.Rows(s + 2).Cells(15).Value = volumen_zidica1.ToString
                DataGridView1.Rows(s + 2).Cells(16).Value = ukupna_sub_rovna1.ToString
            Next
        End If
    End Sub

End Class
