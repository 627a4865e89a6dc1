' Draws an excavation book from the grid as paged tables in model space, at a point the user picks
' in the drawing. Button2_Click first finds the last data row in DataGridView1 and works out the
' page count from it. It then hides the form, runs ISkop_DrawJig, and reads the picked point from
' VRATI_TOCKU_ISKOPA. Each page gets 17 captioned columns of up to 21 value rows, a double frame
' and a footer. All entities go into one transaction that commits only after every page is drawn.
' The shared flags PROMJENA_CELIJE, IDENTIFIKATOR_ISKOP and broj_zaglavlja_PUBLIC are set here and
' read or set by code outside this file.
Imports Bricscad.ApplicationServices
Imports Bricscad.ApplicationServices.Application
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.GraphicsInterface
Imports Teigha.ApplicationServices
Imports ess_v20_1.Helper
Imports ess_v20_1

Partial Public Class Form_iskop2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Source of every value printed. Cell 0 of a row marks the end of the data with "SUMA", and
    ''' cells 0 to 16 of each row fill the 17 table columns. A grid with fewer than 17 columns
    ''' raises an error while drawing, which sends control to greska.
    ''' </summary>
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Builds the whole book in one pass with no return value. The only outputs are entities in
    ''' model space and the page count left in broj_zaglavlja_PUBLIC. Cancelling the jig leaves the
    ''' drawing unchanged.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        ' Cleared at the start of every click, before any drawing or error handling.
        PROMJENA_CELIJE = 0

        ' From here on any runtime error stops drawing, shows its description and closes the
        ' form without committing the book.
        On Error GoTo greska

        ' Runs before the grid is read, and any error it raises is already routed to greska.
        provjera_GL_lejera()

        Dim brojac As Integer
        Dim zadnji_red As Integer

        Dim x As Double
        Dim tblrec As BlockTableRecord
        Dim linija As Line
        Dim doc As Document = DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim zadnji_i, d, y As Integer
        Dim tocka_zatrpavanja As Point3d
        'ovo mi je prva stranica ili druga ?
        'ako je prva onda 

        zadnji_red = DataGridView1.RowCount - 1

        zadnji_i = 0
        ' Scans every row without stopping, so when "SUMA" appears more than once the last such
        ' row becomes zadnji_i. That row is drawn as part of the table.
        For d = 0 To zadnji_red
            If DataGridView1.Rows(d).Cells(0).Value = "SUMA" Then

                zadnji_i = d

            End If


        Next

        ' A zero here also covers a "SUMA" in row 0, so that case falls back to the empty-cell
        ' search. If that search finds nothing as well, zadnji_i stays 0 and only row 0 is drawn.
        If zadnji_i = 0 Then
            For y = 2 To zadnji_red
                ' Each y whose first cell is empty, with the two cells above it also empty, sets
                ' zadnji_i to y-2. The first such y in the grid ends the search.
                If (DataGridView1.Rows(y).Cells(0).Value Is Nothing) And (DataGridView1.Rows(y - 1).Cells(0).Value Is Nothing) And (DataGridView1.Rows(y - 2).Cells(0).Value Is Nothing) Then
                    zadnji_i = y - 2
                    Exit For
                End If


            Next
        End If
        'broj stranica, broj knjiga

        x = 0
        brojac = 0
        ' Up to index 20 the data fits on one page. Above that the page count is the row count
        ' zadnji_i + 1 divided by the 21 rows of a page, rounded up. For example, 39 gives 40 \ 21
        ' + 1 = 2 pages and 41 gives 2 pages.
        If zadnji_i < 21 Then
            x = 1
        Else
            ' The remainder only decides whether a partial last page is needed. With zadnji_i = 20
            ' the remainder is 0, so the count is 21 \ 21 = 1.
            brojac = (zadnji_i + 1) Mod 21

            If brojac = 0 Then
                x = (zadnji_i + 1) \ 21

            Else
                x = (((zadnji_i + 1) \ 21) + 1)
            End If

        End If
        ' The page count is stored in shared state before the jig starts, so anything that reads
        ' it during or after the jig sees the count for this grid.
        broj_zaglavlja_PUBLIC = x

        ' The form is hidden so the drawing can be used during the jig. Every later exit path
        ' (cancel, success or error) closes the form rather than showing it again.
        Me.Hide()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim blkTbl As BlockTable

            blkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            ' Model space is opened for write once, and every line and text of every page is
            ' appended to it inside this transaction.
            tblrec = tr.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


            ' The flag is zeroed before the jig, so only a change made while the jig runs lets
            ' drawing go on. If it is still zero afterwards, the pick counts as cancelled and
            ' nothing is added.
            IDENTIFIKATOR_ISKOP = 0
            Dim JigISkop As New ISkop_DrawJig
            JigISkop.StartJig()

            If IDENTIFIKATOR_ISKOP = 0 Then
                tr.Dispose()
                Me.Close()
                Exit Sub
            End If
            Dim tocka_iskopa As Point3d
            ' The picked point is the top-left corner of the first page frame. Every other
            ' coordinate is an offset from it or from points derived from it.
            tocka_iskopa = VRATI_TOCKU_ISKOPA
            Dim pocetna_tocka As Point3d
            ' The table's top-left corner sits 0.85 right of and 3.35 below the picked point. That
            ' is 0.35 inside the inner frame's left edge (at 0.5) and 0.85 below its top edge (at
            ' 2.5).
            pocetna_tocka = New Point3d(tocka_iskopa.X + 0.85, tocka_iskopa.Y - 3.35, 0.0)
            'za tablicu

            Dim gl_tocka As Point3d
            Dim gl_tocka2 As Point3d
            Dim gl_tocka3 As Point3d
            Dim gl_tocka4 As Point3d

            Dim v_tocka As Point3d
            Dim h_tocka As Point3d
            Dim donja_lijeva_tocka As Point3d
            Dim word1 As String
            Dim word2 As String
            Dim word3 As String
            Dim word4 As String

            Dim j As Integer

            ' Pages run from 1 to x. The counter is a Double because x is, and it also feeds the
            ' row offset and the page-number text.
            For i As Double = 1 To x
                j = 0
                ' One pass per table column, j from 0 to 16, and j is also the grid column whose
                ' values fill it. Each pass draws the column's caption cell and then its rows.
                ' After the last column it ends the page and moves pocetna_tocka to the next page.
                Do Until j > 16

                    word1 = ""
                    word2 = ""
                    word3 = ""
                    word4 = ""

                    ' The four caption lines are spaced 0.35 apart at 0.35, 0.7, 1.05 and 1.4
                    ' below the column top, inside the 1.65-high caption cell. They are centred at
                    ' 0.825, half of the 1.65 column width.
                    gl_tocka = New Point3d(pocetna_tocka.X + 0.825, pocetna_tocka.Y - (0.7 / 2), 0.0)
                    gl_tocka2 = New Point3d(pocetna_tocka.X + 0.825, pocetna_tocka.Y - 0.7, 0.0)
                    gl_tocka3 = New Point3d(pocetna_tocka.X + 0.825, pocetna_tocka.Y - 1.05, 0.0)
                    gl_tocka4 = New Point3d(pocetna_tocka.X + 0.825, pocetna_tocka.Y - 1.4, 0.0)

                    'naziv okna
                    Dim db_text As DBText

                    'prva knjiga
                    If j = 0 Then
                        ' Each j sets its own caption lines, and a line left as "" is skipped
                        ' below. A two-line caption therefore uses only the middle slots 2 and 3
                        ' and sits near the cell's centre.
                        word1 = ""
                        word2 = "Naziv"
                        word3 = "okna"
                        word4 = ""
                    End If
                    If j = 1 Then
                        word1 = ""
                        word2 = "Dubina"
                        word3 = "okna [m]"
                        word4 = ""
                    End If
                    If j = 2 Then
                        word1 = "Prosjećna"
                        word2 = "dubina"
                        word3 = "iskopa za"
                        word4 = "cijevi [m]"
                    End If
                    If j = 3 Then
                        word1 = "Prosjećna"
                        word2 = "dubina"
                        word3 = "zatrpavanja"
                        word4 = "[m]"
                    End If
                    If j = 4 Then
                        word1 = "Razmak"
                        word2 = "između"
                        word3 = "okna"
                        word4 = "[m]"
                    End If
                    If j = 5 Then
                        word1 = "Vanjski"
                        word2 = "profil"
                        word3 = "cijevi"
                        word4 = "[mm]"
                    End If
                    If j = 6 Then
                        word1 = "Širina"
                        word2 = "dna rova"
                        word3 = "[m]"
                        word4 = ""
                    End If
                    If j = 7 Then
                        word1 = "Planiranje"
                        word2 = "dna rova"
                        word3 = "[m2]"
                        word4 = ""
                    End If
                    If j = 8 Then
                        word1 = ""
                        word2 = "Iskop do"
                        word3 = "2m [m3]"
                        word4 = ""
                    End If
                    If j = 9 Then
                        word1 = "Iskop"
                        word2 = "iznad 2m"
                        word3 = "[m3]"
                        word4 = ""
                    End If
                    If j = 10 Then
                        word1 = "Obloga i"
                        word2 = "volumen"
                        word3 = "cijevi"
                        word4 = "[m3]"
                    End If
                    If j = 11 Then
                        word1 = ""
                        word2 = "Volumen"
                        word3 = "cijevi [m3]"
                        word4 = ""
                    End If
                    If j = 12 Then
                        word1 = ""
                        word2 = "Obloga"
                        word3 = "[m3]"
                        word4 = ""
                    End If
                    If j = 13 Then
                        word1 = ""
                        word2 = "Posteljica"
                        word3 = "[m3]"
                        word4 = ""
                    End If
                    If j = 14 Then
                        word1 = "Zatrpavanje"
                        word2 = "materijalom"
                        word3 = "[m3]"
                        word4 = ""
                    End If
                    If j = 15 Then
                        word1 = ""
                        word2 = "Razupiranje"
                        word3 = "rova [m2]"
                        word4 = ""
                    End If
                    If j = 16 Then
                        word1 = "Odvoz"
                        word2 = "viška"
                        word3 = "materijala"
                        word4 = "[m3]"
                    End If


                    ' All four caption blocks share the same style: 0.2 high, width factor 0.7,
                    ' centred on both axes at their alignment point.
                    If word1 <> "" Then
                        db_text = New DBText
                        db_text.SetDatabaseDefaults(db)
                        db_text.HorizontalMode = TextHorizontalMode.TextCenter
                        db_text.VerticalMode = TextVerticalMode.TextVerticalMid
                        db_text.AlignmentPoint = gl_tocka
                        db_text.Rotation = 0
                        db_text.Height = 0.2
                        db_text.WidthFactor = 0.7
                        db_text.TextString = word1
                        tblrec.AppendEntity(db_text)
                        tr.AddNewlyCreatedDBObject(db_text, True)
                    End If
                    If word2 <> "" Then
                        db_text = New DBText
                        db_text.SetDatabaseDefaults(db)
                        db_text.HorizontalMode = TextHorizontalMode.TextCenter
                        db_text.VerticalMode = TextVerticalMode.TextVerticalMid
                        db_text.AlignmentPoint = gl_tocka2
                        db_text.Rotation = 0
                        db_text.Height = 0.2
                        db_text.WidthFactor = 0.7
                        db_text.TextString = word2
                        tblrec.AppendEntity(db_text)
                        tr.AddNewlyCreatedDBObject(db_text, True)
                    End If
                    If word3 <> "" Then
                        db_text = New DBText
                        db_text.SetDatabaseDefaults(db)
                        db_text.HorizontalMode = TextHorizontalMode.TextCenter
                        db_text.VerticalMode = TextVerticalMode.TextVerticalMid
                        db_text.AlignmentPoint = gl_tocka3
                        db_text.Rotation = 0
                        db_text.Height = 0.2
                        db_text.WidthFactor = 0.7
                        db_text.TextString = word3
                        tblrec.AppendEntity(db_text)
                        tr.AddNewlyCreatedDBObject(db_text, True)
                    End If
                    If word4 <> "" Then
                        db_text = New DBText
                        db_text.SetDatabaseDefaults(db)
                        db_text.HorizontalMode = TextHorizontalMode.TextCenter
                        db_text.VerticalMode = TextVerticalMode.TextVerticalMid
                        db_text.AlignmentPoint = gl_tocka4
                        db_text.Rotation = 0
                        db_text.Height = 0.2
                        db_text.WidthFactor = 0.7
                        db_text.TextString = word4
                        tblrec.AppendEntity(db_text)
                        tr.AddNewlyCreatedDBObject(db_text, True)
                    End If


                    'vertikalna prvog prozora
                    v_tocka = PolarPoint(pocetna_tocka, 0, 1.65)
                    ' With the angle 4.712388980 (3π/2) pointing down, these four lines close a
                    ' 1.65 by 1.65 caption cell. v_tocka is the top-right corner,
                    ' donja_lijeva_tocka the bottom-left and h_tocka the bottom-right.
                    linija = New Line(pocetna_tocka, v_tocka)
                    linija.SetDatabaseDefaults(db)
                    linija.Visible = True
                    tblrec.AppendEntity(linija)
                    tr.AddNewlyCreatedDBObject(linija, True)

                    'vertikalna drugog prozora
                    donja_lijeva_tocka = PolarPoint(pocetna_tocka, 4.712388980, 1.65)
                    linija = New Line(pocetna_tocka, donja_lijeva_tocka)
                    linija.SetDatabaseDefaults(db)
                    linija.Visible = True
                    tblrec.AppendEntity(linija)
                    tr.AddNewlyCreatedDBObject(linija, True)

                    'donja lijeva strana prozora
                    h_tocka = PolarPoint(v_tocka, 4.712388980, 1.65)
                    linija = New Line(v_tocka, h_tocka)
                    linija.SetDatabaseDefaults(db)
                    linija.Visible = True
                    tblrec.AppendEntity(linija)
                    tr.AddNewlyCreatedDBObject(linija, True)

                    'donja desna strana drugog prozora
                    linija = New Line(donja_lijeva_tocka, h_tocka)
                    linija.SetDatabaseDefaults(db)
                    linija.Visible = True
                    tblrec.AppendEntity(linija)
                    tr.AddNewlyCreatedDBObject(linija, True)

                    'prva linija za ksnjigu iskopa

                    Dim iskop_lijevo_4 As Point3d
                    ' These two points start at the caption cell's bottom corners and move down
                    ' 0.7 for each drawn row, tracking the bottom of the latest row.
                    iskop_lijevo_4 = New Point3d(h_tocka.X, h_tocka.Y, 0.0)
                    Dim iskop_lijevo_3 As Point3d
                    iskop_lijevo_3 = New Point3d(donja_lijeva_tocka.X, donja_lijeva_tocka.Y, 0.0)

                    'kniga iskopa
                    'treba uneseni iskop

                    Dim tekst_iskopa As DBText
                    Dim indeks As Integer

                    Dim tocka_rowTZ As Point3d
                    Dim tocka_rowTS As Point3d
                    Dim d_brojac As Integer

                    ' Runs for all 21 row slots of the page even when the data ends earlier. The
                    ' check below decides which slots get drawn.
                    For d_brojac = 0 To 20
                        ' Page i takes grid rows from (i-1)*21 up to (i-1)*21+20, 21 rows in all.
                        ' For example, page 1 shows rows 0 to 20 and page 2 shows rows 21 to 41.
                        indeks = d_brojac + (i * 21) - 21
                        ' Slots past the last data row draw nothing, so a partial last page has a
                        ' shorter table. For example, with zadnji_i = 25, page 2 draws rows 21 to
                        ' 25 (five rows) and skips slots 5 to 20.
                        If indeks <= zadnji_i Then

                            'crtanje i upisivanje po knjizi
                            tocka_rowTZ = PolarPoint(iskop_lijevo_4, 4.712388980, 0.7)
                            tocka_rowTS = PolarPoint(iskop_lijevo_3, 4.712388980, 0.7)
                            ' Both side edges are drawn from the caption cell's bottom down to the
                            ' current row's bottom, so each row adds a longer edge over the
                            ' earlier ones. The last edge spans the whole column. The third line
                            ' closes the row along its bottom.
                            linija = New Line(tocka_rowTZ, h_tocka)
                            linija.SetDatabaseDefaults(db)
                            linija.Visible = True
                            tblrec.AppendEntity(linija)
                            tr.AddNewlyCreatedDBObject(linija, True)
                            linija = New Line(tocka_rowTS, donja_lijeva_tocka)
                            linija.SetDatabaseDefaults(db)
                            linija.Visible = True
                            tblrec.AppendEntity(linija)
                            tr.AddNewlyCreatedDBObject(linija, True)
                            linija = New Line(tocka_rowTS, tocka_rowTZ)
                            linija.SetDatabaseDefaults(db)
                            linija.Visible = True
                            tblrec.AppendEntity(linija)
                            tr.AddNewlyCreatedDBObject(linija, True)
                            'insert pointova u liniju

                            tocka_zatrpavanja = New Point3d(pocetna_tocka.X + (0.825 * 1), pocetna_tocka.Y - 1.65 - (0.7 / 2) - (d_brojac * 0.7), 0.0)
                            ' The value is centred in its row at 0.825 across and 1.65 + 0.35 +
                            ' 0.7·d_brojac down from the column top. For example, slot 2 is placed
                            ' 3.4 below pocetna_tocka. A cell with no value gets no text, but its
                            ' row lines are already drawn.
                            Select Case DataGridView1.Rows(indeks).Cells(j).Value
                                Case Is = Nothing
                                Case Else

                                    ' Whatever type the cell holds is printed through its ToString
                                    ' form. Value text uses width factor 0.8, slightly wider than
                                    ' the caption text.
                                    Dim vrijednost As String = DataGridView1.Rows(indeks).Cells(j).Value.ToString

                                    tekst_iskopa = New DBText
                                    tekst_iskopa.SetDatabaseDefaults(db)
                                    tekst_iskopa.HorizontalMode = TextHorizontalMode.TextCenter
                                    tekst_iskopa.VerticalMode = TextVerticalMode.TextVerticalMid
                                    tekst_iskopa.AlignmentPoint = tocka_zatrpavanja
                                    tekst_iskopa.Rotation = 0
                                    tekst_iskopa.Height = 0.2
                                    tekst_iskopa.WidthFactor = 0.8
                                    tekst_iskopa.TextString = vrijednost
                                    tblrec.AppendEntity(tekst_iskopa)
                                    tr.AddNewlyCreatedDBObject(tekst_iskopa, True)

                            End Select

                        End If
                        ' The row pointers move even for skipped slots. They then keep the last
                        ' drawn row's bottom, which does no harm because no further rows of this
                        ' column are drawn.
                        iskop_lijevo_4 = New Point3d(tocka_rowTZ.X, tocka_rowTZ.Y, 0)
                        iskop_lijevo_3 = New Point3d(tocka_rowTS.X, tocka_rowTS.Y, 0)


                    Next

                    'pocetna tocka sljedeceg prozora
                    pocetna_tocka = New Point3d(v_tocka.X, v_tocka.Y, 0)

                    'gleda j dali smo zavrsili sa knjigom
                    If j = 16 Then
                        'a ako smo
                        pocetna_tocka = New Point3d(tocka_iskopa.X + 0.85 + (29.7 * i), tocka_iskopa.Y - 3.35, 0)
                        ' After column 16 the next page's table origin is set 29.7 further right
                        ' for each page done, and this page's frame is drawn. For example, after
                        ' page 1 the page 2 table starts at the picked X + 0.85 + 29.7.
                        Dim tocka_natpisa As Point3d
                        Dim tocka_natpisa1 As Point3d
                        Dim tocka_natpisa2 As Point3d
                        Dim tocka_natpisa3 As Point3d
                        Dim tocka_natpisa4 As Point3d
                        ' Page i's frame starts at the picked point shifted right by 29.7·(i−1),
                        ' so pages sit side by side in one row with no gap.
                        tocka_natpisa = New Point3d((tocka_iskopa.X + (29.7 * i) - 29.7), tocka_iskopa.Y, 0)

                        ' The outer frame is a 29.7 by 21.0 rectangle hanging down and right from
                        ' tocka_natpisa, matching the A4 landscape proportions named in the
                        ' footer.
                        tocka_natpisa1 = PolarPoint(tocka_natpisa, 0, 29.7)
                        linija = New Line(tocka_natpisa, tocka_natpisa1)
                        linija.SetDatabaseDefaults(db)
                        linija.Visible = True
                        tblrec.AppendEntity(linija)
                        tr.AddNewlyCreatedDBObject(linija, True)

                        tocka_natpisa2 = PolarPoint(tocka_natpisa, 4.712388980, 21.0)
                        linija = New Line(tocka_natpisa, tocka_natpisa2)
                        linija.SetDatabaseDefaults(db)
                        linija.Visible = True
                        tblrec.AppendEntity(linija)
                        tr.AddNewlyCreatedDBObject(linija, True)


                        tocka_natpisa3 = PolarPoint(tocka_natpisa2, 0, 29.7)
                        linija = New Line(tocka_natpisa3, tocka_natpisa2)
                        linija.SetDatabaseDefaults(db)
                        linija.Visible = True
                        tblrec.AppendEntity(linija)
                        tr.AddNewlyCreatedDBObject(linija, True)


                        linija = New Line(tocka_natpisa3, tocka_natpisa1)
                        linija.SetDatabaseDefaults(db)
                        linija.Visible = True
                        tblrec.AppendEntity(linija)
                        tr.AddNewlyCreatedDBObject(linija, True)

                        ' The inner frame is inset 0.5 at the left, right and bottom and 2.5 at
                        ' the top (0.5 + 28.7 + 0.5 = 29.7 and 2.5 + 18.0 + 0.5 = 21.0). The table
                        ' fits inside it: 17 × 1.65 = 28.05 wide from 0.85, and 1.65 + 21 × 0.7 =
                        ' 16.35 high from 3.35 down to 19.7, above the inner bottom at 20.5.
                        tocka_natpisa4 = New Point3d(tocka_natpisa.X + 0.5, tocka_natpisa.Y - 2.5, 0)

                        Dim tocka_natpisa5 As Point3d
                        tocka_natpisa5 = PolarPoint(tocka_natpisa4, 0, 28.7)
                        linija = New Line(tocka_natpisa4, tocka_natpisa5)
                        linija.SetDatabaseDefaults(db)
                        linija.Visible = True
                        tblrec.AppendEntity(linija)
                        tr.AddNewlyCreatedDBObject(linija, True)

                        Dim tocka_natpisa6 As Point3d
                        tocka_natpisa6 = PolarPoint(tocka_natpisa4, 4.712388980, 18.0)
                        linija = New Line(tocka_natpisa4, tocka_natpisa6)
                        linija.SetDatabaseDefaults(db)
                        linija.Visible = True
                        tblrec.AppendEntity(linija)
                        tr.AddNewlyCreatedDBObject(linija, True)

                        Dim tocka_natpisa7 As Point3d
                        tocka_natpisa7 = PolarPoint(tocka_natpisa6, 0, 28.7)
                        linija = New Line(tocka_natpisa7, tocka_natpisa6)
                        linija.SetDatabaseDefaults(db)
                        linija.Visible = True
                        tblrec.AppendEntity(linija)
                        tr.AddNewlyCreatedDBObject(linija, True)

                        linija = New Line(tocka_natpisa7, tocka_natpisa5)
                        linija.SetDatabaseDefaults(db)
                        linija.Visible = True
                        tblrec.AppendEntity(linija)
                        tr.AddNewlyCreatedDBObject(linija, True)


                        'Naziv radilista
                        Dim naziv_radilista_obicni As Point3d
                        ' The title is centred 14.25 along the inner frame's bottom edge, just
                        ' short of its 14.35 midpoint. Bottom alignment makes the text rest on
                        ' that edge. It joins a fixed prefix to the form's caption.
                        naziv_radilista_obicni = PolarPoint(tocka_natpisa6, 0, 14.25)

                        Dim naziv_radilista_obicni_tekst As DBText
                        naziv_radilista_obicni_tekst = New DBText
                        naziv_radilista_obicni_tekst.SetDatabaseDefaults(db)
                        naziv_radilista_obicni_tekst.HorizontalMode = TextHorizontalMode.TextCenter
                        naziv_radilista_obicni_tekst.VerticalMode = TextVerticalMode.TextBottom
                        naziv_radilista_obicni_tekst.AlignmentPoint = naziv_radilista_obicni
                        naziv_radilista_obicni_tekst.Height = 0.2
                        naziv_radilista_obicni_tekst.WidthFactor = 0.8
                        naziv_radilista_obicni_tekst.TextString = "ElneVo - " + Me.Text
                        tblrec.AppendEntity(naziv_radilista_obicni_tekst)
                        tr.AddNewlyCreatedDBObject(naziv_radilista_obicni_tekst, True)
                        'Broj stranice

                        Dim broj_stranice_obicni As Point3d
                        ' The page number is right-aligned 28 along the bottom edge, 0.7 short of
                        ' the inner frame's right end.
                        broj_stranice_obicni = PolarPoint(tocka_natpisa6, 0, 28)

                        Dim broj_stranice_obicni_tekst As DBText
                        broj_stranice_obicni_tekst = New DBText
                        broj_stranice_obicni_tekst.SetDatabaseDefaults(db)
                        broj_stranice_obicni_tekst.HorizontalMode = TextHorizontalMode.TextRight
                        broj_stranice_obicni_tekst.VerticalMode = TextVerticalMode.TextBottom
                        broj_stranice_obicni_tekst.AlignmentPoint = broj_stranice_obicni
                        broj_stranice_obicni_tekst.Height = 0.2
                        broj_stranice_obicni_tekst.WidthFactor = 0.8
                        ' The page counter and the page count both come from Doubles, so page 2 of
                        ' 3 reads "Stranica 2 / 3".
                        broj_stranice_obicni_tekst.TextString = "Stranica " & i & " / " & x
                        tblrec.AppendEntity(broj_stranice_obicni_tekst)
                        tr.AddNewlyCreatedDBObject(broj_stranice_obicni_tekst, True)

                        'Format

                        Dim format_obicni As Point3d
                        ' The format label is left-aligned 1.0 in from the inner frame's
                        ' bottom-left corner, at the opposite end from the page number.
                        format_obicni = PolarPoint(tocka_natpisa6, 0, 1.0)

                        Dim format_obicni_tekst As DBText
                        format_obicni_tekst = New DBText
                        format_obicni_tekst.SetDatabaseDefaults(db)
                        format_obicni_tekst.HorizontalMode = TextHorizontalMode.TextLeft
                        format_obicni_tekst.VerticalMode = TextVerticalMode.TextBottom
                        format_obicni_tekst.AlignmentPoint = format_obicni
                        format_obicni_tekst.Height = 0.2
                        format_obicni_tekst.WidthFactor = 0.8
                        format_obicni_tekst.TextString = "Format A4"
                        tblrec.AppendEntity(format_obicni_tekst)
                        tr.AddNewlyCreatedDBObject(format_obicni_tekst, True)

                    End If
                    ' j only advances here, so reaching 17 ends the page's Do loop and the For
                    ' loop moves to the next page.
                    j += 1
                Loop
            Next i

            ' A single commit after the last page means either all pages appear or none do. An
            ' error first jumps to greska, so nothing reaches this commit.
            tr.Commit()
            tr.Dispose()
        End Using
        Me.Close()
        Exit Sub
greska:
        ' Shows the text of whichever error jumped here, whether from the helper call, the grid
        ' reads or the drawing. The form is then closed as on the other exits.
        MsgBox(Err.Description)
        Me.Close()
    End Sub

End Class
