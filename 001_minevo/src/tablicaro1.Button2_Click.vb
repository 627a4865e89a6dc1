Imports System.Windows.Forms

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports System.Runtime.InteropServices

Imports System.Data.SqlClient

Imports Newtonsoft.Json
Imports System.Management


Partial Public Class tablicaro1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Draws the manhole table into model space. After a point is picked, it draws one page for
    ''' every eight rows of ListView1: header, rows, flow scheme with pipe arrows, frame and footer,
    ''' with pages side by side 42 units apart.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click

        ' A statement that raises an error stops the drawing. This includes a field CDbl cannot
        ' read, a block or layer name not found, or a list shorter than ListView1. The transaction
        ' is then disposed without Commit, so nothing from this run is kept, and the message is
        ' shown before the form closes.
        Try
        ' Called first and inside the Try, before ListView1 is read, the form is hidden or a point
        ' is picked. Anything it raises goes to the Catch at the end, which shows the message and
        ' closes the form with nothing drawn.
        Call provjera_GL_lejera()

        ' brojac and brojac2 both end up holding the last index of ListView1. Only brojac is read
        ' in the page and row decisions below; brojac2 just hands it the value once.
        Dim brojac As Integer
        Dim brojac2 As Integer
        ' openloop is the page count and openloop2 the running page number. Both are Doubles but
        ' only ever hold whole values, so the For loop steps by 1.0 and the products 42 *
        ' openloop2 and openloop2 * 8 stay exact for any realistic number of pages.
        Dim openloop As Double
        Dim openloop2 As Double

        ' Held for the whole run. Besides giving the model-space id, it is indexed by name for
        ' every row's scheme block, so it must stay open until the last row of the last page is
        ' drawn.
        Dim blockTbl As BlockTable

        Dim acCurDb As Database
        ' Captured once, before the pick. Its database is where the transaction starts and where
        ' every line, text and block reference of the table is appended.
        Dim acDoc As Document = _
        Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        acCurDb = acDoc.Database

        ' atr and lin are reassigned for every text and line. Each New creates a separate entity
        ' that is appended and handed to the transaction before the variable is reused, so the
        ' earlier entity stays in model space.
        Dim atr As DBText
        Dim lin As Line

        ' pocetakx is set on each page to the last row index drawn there. broj_zaglavlja_4 holds
        ' the row count Mod 8 and is read only with nine or more rows. varijabla_mjerilo is the
        ' scale factor chosen just below.
        Dim pocetakx As Integer
        Dim broj_zaglavlja_4 As Integer
        Dim varijabla_mjerilo As Integer

        ' Scale factor for the table. Every offset and text height inside the table is multiplied
        ' by it, so the layout is 100 times larger unless ESS_SIT is "m". The page frame, the
        ' footer, the 2 and 1 table offset and the 42-unit page step use fixed values and are not
        ' multiplied.
        If ESS_SIT = "m" Then
            varijabla_mjerilo = 1
        Else
            varijabla_mjerilo = 100
        End If


        ' Last index of ListView1. The page arithmetic below works in indexes and adds 1 where it
        ' needs the row count.
        brojac2 = ListView1.Items.Count - 1

        ' Every later test compares brojac with 8. Because brojac is the last index and not the
        ' count, brojac < 8 holds for up to eight rows: exactly eight rows give brojac = 7 and a
        ' single page with no remainder arithmetic.
        brojac = brojac2
        ' These start values matter only on the single-page path, where broj_zaglavlja_4 stays 0
        ' and is never read. openloop is overwritten in every branch below.
        pocetakx = 0
        openloop = 0
        broj_zaglavlja_4 = 0


        ' Page count at eight rows per page. brojac is the last index, so brojac + 1 is the row
        ' count. Example: 20 rows gives 20 Mod 8 = 4 and 20 \ 8 = 2, so 3 pages. 16 rows gives
        ' remainder 0, so 2 pages. An empty list leaves brojac at -1, so one page is still drawn
        ' with only its header, frame and footer.
        If brojac < 8 Then
            ' Reached for 0 to 8 rows. The single page's last row index is taken later from
            ' ListView1.Items.Count, not from broj_zaglavlja_4.
            openloop = 1
        Else
            ' Reached only with nine or more rows. Example: 9 rows give brojac = 8 and 9 Mod 8 =
            ' 1, so the last page will hold one row.
            broj_zaglavlja_4 = (brojac + 1) Mod 8

            If broj_zaglavlja_4 = 0 Then

                ' A whole number of full pages, found by integer division: 24 rows give 24 \ 8 = 3
                ' pages and no partial page.
                openloop = (brojac + 1) \ 8

            Else

                ' One extra page for the remainder: 9 rows give 9 \ 8 + 1 = 2 pages, the second
                ' holding a single row at global index 8.
                openloop = (((brojac + 1) \ 8) + 1)

            End If
        End If

        ' The page count is published before the form hides and before the pick, so it is set even
        ' when the pick is then cancelled and nothing is drawn.
        broj_zaglavlja_PUBLIC = openloop


        ' The form is hidden so the point can be picked in the drawing. It is closed rather than
        ' shown again, both after a cancelled pick and after drawing.
        Me.Hide()
        ' One transaction holds every entity of every page.
        Using lock As Transaction = _
        acCurDb.TransactionManager.StartTransaction


            ' The block table is only read: it gives model space and the scheme block definitions
            ' by name.
            blockTbl = _
            lock.GetObject(acCurDb.BlockTableId, _
                OpenMode.ForRead)

            ' Model space is the only record written. Every line, text and block reference of all
            ' pages is appended here, so one Commit at the end keeps them all.
            Dim blockTblRec As BlockTableRecord
            blockTblRec = _
                lock.GetObject(blockTbl(BlockTableRecord.ModelSpace), _
                    OpenMode.ForWrite)


            Dim opts As PromptPointOptions = _
               New PromptPointOptions("")

            ' Reset before the jig, so a value left from an earlier run cannot count as a pick. If
            ' it is still 0 after StartJig, the routine leaves. Otherwise VRATI_TOCKU_ISKOPA is
            ' taken as the picked point.
            IDENTIFIKATOR_ISKOP = 0

            ' The jig is built after the transaction has started, so the pick happens while the
            ' transaction is open. A cancelled pick throws that transaction away unused.
            Dim pointJig = New Tablica_ro_DrawJig()

            ' The result StartJig returns is not kept. Whether drawing goes on is decided only by
            ' IDENTIFIKATOR_ISKOP on the next line.
            pointJig.StartJig()

            ' This path leaves through the Using block, so End Using also disposes lock. No
            ' exception is raised, the Catch is not entered and no message is shown.
            If IDENTIFIKATOR_ISKOP = 0 Then
                ' Disposing the transaction without Commit discards it, so nothing from this run
                ' is added.
                lock.Dispose()
                ' Closing here, inside the Using and before Exit Sub, ends a cancelled pick the
                ' same way a finished table ends: the form is closed, not shown again.
                Me.Close()

                Exit Sub
            End If

            ' pt_x_1 keeps the picked point for the whole run. ct1 is rebuilt from it on each
            ' page, and so is the frame corner ct63 after each page's rows.
            Dim pt_x_1 As Point3d
            Dim pt_x_2 As Point3d
            Dim ct1 As Point3d

            ' Only X and Y of the picked point are used below. Every derived point gets Z = 0, so
            ' the table lies at elevation 0 whatever Z the point carries.
            pt_x_1 = VRATI_TOCKU_ISKOPA
            ct1 = New Point3d(pt_x_1.X + 2, pt_x_1.Y - 1, 0)
            pt_x_2 = New Point3d(pt_x_1.X + 2, pt_x_1.Y - 1, 0)

            ' The ct points are named by number, not by role. ct2, ct9, ct14 and ct22 to ct29 lie
            ' on the header's top line at 2.5, 5.5, 8, 10, 15.4, 20.8, 28, 30, 32, 35 and 39.5.
            ' ct11 marks the header's mid line, and ct12, ct13 and ct15 to ct20 mark the title
            ' centres on it.
            Dim ct2 As Point3d
            Dim ct9 As Point3d
            Dim ct11 As Point3d
            Dim ct12 As Point3d
            Dim ct13 As Point3d
            Dim ct14 As Point3d
            Dim ct15 As Point3d
            Dim ct16 As Point3d
            Dim ct17 As Point3d
            Dim ct18 As Point3d
            Dim ct19 As Point3d
            Dim ct20 As Point3d

            ' ct21, ct32, ct33 and ct34, with ct03 to ct07 and ct46 to ct49, are the subheader
            ' points of the three split columns. Each group recomputes all of them from its own
            ' column corners.
            Dim ct21 As Point3d
            Dim ct22 As Point3d
            Dim ct23 As Point3d
            Dim ct24 As Point3d
            Dim ct25 As Point3d
            Dim ct26 As Point3d
            Dim ct27 As Point3d
            Dim ct28 As Point3d
            Dim ct29 As Point3d
            Dim ct31 As Point3d
            Dim ct32 As Point3d
            Dim ct33 As Point3d
            Dim ct34 As Point3d

            ' ct35 to ct45, with ct31, form the header's bottom line at the same x values as the
            ' top line. They seed red_gore1 to red_gore12 for the first row.
            Dim ct35 As Point3d
            Dim ct36 As Point3d
            Dim ct37 As Point3d
            Dim ct38 As Point3d
            Dim ct39 As Point3d

            Dim ct40 As Point3d
            Dim ct41 As Point3d
            Dim ct42 As Point3d
            Dim ct43 As Point3d
            Dim ct44 As Point3d
            Dim ct45 As Point3d
            Dim ct46 As Point3d
            Dim ct47 As Point3d
            Dim ct48 As Point3d
            Dim ct49 As Point3d

            Dim ct03 As Point3d
            Dim ct04 As Point3d
            Dim ct05 As Point3d
            Dim ct06 As Point3d
            Dim ct07 As Point3d

            ' ct50 to ct63 belong to the page frame and footer. These are drawn after each page's
            ' rows and use fixed distances that varijabla_mjerilo does not multiply.
            Dim ct50 As Point3d
            Dim ct51 As Point3d
            Dim ct52 As Point3d
            Dim ct53 As Point3d
            Dim ct54 As Point3d
            Dim ct55 As Point3d
            Dim ct56 As Point3d
            Dim ct57 As Point3d
            Dim ct58 As Point3d
            Dim ct59 As Point3d
            Dim ct60 As Point3d
            Dim ct61 As Point3d
            Dim ct62 As Point3d
            Dim ct63 As Point3d

            ' Twelve x positions per row, one for each vertical line of the table: the left edge,
            ' ten inner boundaries and the right edge. red_gore holds a row's top points and
            ' red_dolje the same points 3 lower.
            Dim red_gore1, red_gore2, red_gore3, red_gore4, red_gore5, red_gore6 As Point3d
            Dim red_gore7, red_gore8, red_gore9, red_gore10, red_gore11, red_gore12 As Point3d
            Dim red_dolje1, red_dolje2, red_dolje3, red_dolje4, red_dolje5, red_dolje6 As Point3d
            Dim red_dolje7, red_dolje8, red_dolje9, red_dolje10, red_dolje11, red_dolje12 As Point3d

            ' dt1 and dt2 are the top and bottom of one cell divider inside the split columns.
            ' They are recomputed for each of the fifteen dividers of a row, five per split
            ' column.
            Dim dt1 As Point3d
            Dim dt2 As Point3d

            ' Anchor points for one row's texts and scheme. All are measured from pt_red, the
            ' row's mid line at its left edge. pt_0 to pt_270 are the arm ends of the direction
            ' cross around pt_shema.
            Dim pt_red As Point3d
            Dim pt_oznaka As Point3d
            Dim pt_tip As Point3d
            Dim pt_velicina As Point3d
            Dim pt_dimenzije As Point3d
            Dim pt_nosivost As Point3d
            Dim pt_materijal As Point3d
            Dim pt_koordinate As Point3d
            Dim pt_kp As Point3d
            Dim pt_shema As Point3d
            Dim pt_0 As Point3d
            Dim pt_90 As Point3d
            Dim pt_180 As Point3d
            Dim pt_270 As Point3d

            ' ime_bloka and blockId name and identify the scheme block of the current row. blkRef
            ' is the new reference placed for it.
            Dim ime_bloka As String
            Dim blkRef As BlockReference
            Dim decimalni As Double
            Dim blockId As ObjectId
            ' brojac12 is the index shared by ListView1 and ListBox1 to ListBox8 for the current
            ' row. resultsArray16 is that row's ListBox2 record split on ";".
            Dim brojac12 As Integer
            Dim resultsArray16 As String()
            ' koord_x, koord_y and kp are rounded or formatted before printing. visina_tekst is
            ' the depth line under the mark.
            Dim koord_x As Double
            Dim koord_y As Double
            Dim visina_tekst As String
            Dim kp As Double
            ' brojac3 counts rows on the current page. brojac4 to brojac6 count the five dividers
            ' in each of the three split columns.
            Dim brojac3 As Integer
            Dim brojac4 As Integer
            Dim brojac5 As Integer
            Dim brojac6 As Integer
            Dim visina As Double

            ' rr1_1 to rr1_3 are the footer's title, page number and format note. They are drawn
            ' once per page with fixed 0.2 heights.
            Dim rr1_1 As DBText
            Dim rr1_2 As DBText
            Dim rr1_3 As DBText

            ' One pass per page. Each page gets its own header, rows, frame and footer.
            For openloop2 = 1 To openloop


                ' pocetakx is the last row index on the current page and the upper bound of the
                ' row loop. Full pages use 7, which is eight rows. The last page uses remainder -
                ' 1: 20 rows gives 3 on page 3, drawing rows 16 to 19. When everything fits on one
                ' page it is count - 1. For an empty list that is -1, and the row loop then runs
                ' zero times.
                If brojac < 8 Then
                    pocetakx = ListView1.Items.Count - 1
                Else
                    ' Only the last page can be partial. Every earlier page draws the full eight
                    ' rows, local indexes 0 to 7.
                    If openloop2 = openloop Then
                        If broj_zaglavlja_4 = 0 Then
                            ' A last page with remainder 0 is full. With 16 rows the second page
                            ' draws local indexes 0 to 7, which are global rows 8 to 15.
                            pocetakx = 7
                        Else

                            pocetakx = broj_zaglavlja_4 - 1
                        End If


                    Else

                        pocetakx = 7

                    End If

                End If


                ' Table origin: 2 right and 1 down from the picked corner, moved 42 to the right
                ' for each page. Page 3 therefore starts at X + 86.
                ct1 = New Point3d(pt_x_1.X + 2 + (42 * openloop2) - 42, pt_x_1.Y - 1, 0)


                ' Header top line, drawn one column at a time. The widths 2.5, 3, 2.5, 2, 5.4,
                ' 5.4, 7.2, 2, 2, 3 and 4.5 put the column boundaries at 0, 2.5, 5.5, 8, 10, 15.4,
                ' 20.8, 28, 30, 32, 35 and 39.5. The data rows reuse these points through ct35 to
                ' ct45 and ct31, so a width change here moves the rows too. At scale 1 the 39.5
                ' total equals the inner frame width.
                ct2 = PolarPoint(ct1, 0, 2.5 * varijabla_mjerilo)

                ' Every line follows the same steps. SetDatabaseDefaults gives it the drawing's
                ' current layer, colour and linetype. AppendEntity puts it in model space.
                ' AddNewlyCreatedDBObject hands it to the transaction, which commits or discards
                ' it together with the rest.
                lin = New Line(ct1, ct2)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' ct9 at 5.5 ends the 3-wide scheme column, 2.5 to 5.5, which holds the flow
                ' symbol of each row.
                ct9 = PolarPoint(ct2, 0, 3 * varijabla_mjerilo)

                lin = New Line(ct2, ct9)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)


                ' ct14 at 8 ends the 2.5-wide TIP column, 5.5 to 8.
                ct14 = PolarPoint(ct9, 0, 2.5 * varijabla_mjerilo)

                lin = New Line(ct9, ct14)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)


                ' ct22 at 10 ends the 2-wide VELICINA column and starts the first split column.
                ct22 = PolarPoint(ct14, 0, 2 * varijabla_mjerilo)

                lin = New Line(ct14, ct22)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' ct23 at 15.4 is 10 + 5.4, six 0.9-wide cells. This is the width the row dividers
                ' and the mark cell centres assume.
                ct23 = PolarPoint(ct22, 0, 5.4 * varijabla_mjerilo)

                lin = New Line(ct22, ct23)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' ct24 at 20.8 is another 5.4, the second group of six 0.9-wide cells.
                ct24 = PolarPoint(ct23, 0, 5.4 * varijabla_mjerilo)

                lin = New Line(ct23, ct24)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' ct25 at 28 is 20.8 + 7.2, six 1.2-wide angle cells.
                ct25 = PolarPoint(ct24, 0, 7.2 * varijabla_mjerilo)

                lin = New Line(ct24, ct25)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)


                ' ct26 at 30 ends the 2-wide DIMENZIJE column, 28 to 30.
                ct26 = PolarPoint(ct25, 0, 2 * varijabla_mjerilo)

                lin = New Line(ct25, ct26)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' ct27 at 32 ends the 2-wide NOSIVOST column, 30 to 32.
                ct27 = PolarPoint(ct26, 0, 2 * varijabla_mjerilo)

                lin = New Line(ct26, ct27)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' ct28 at 35 ends the 3-wide MATERIJAL column, 32 to 35.
                ct28 = PolarPoint(ct27, 0, 3 * varijabla_mjerilo)

                lin = New Line(ct27, ct28)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' ct29 at 39.5 ends the 4.5-wide coordinates column and is the table's right edge.
                ct29 = PolarPoint(ct28, 0, 4.5 * varijabla_mjerilo)

                lin = New Line(ct28, ct29)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' 4.71238898 rad is 3π/2, which points straight down. This is the header's right
                ' edge, 1.2 deep, and ct31 is the bottom-right corner where the last row boundary
                ' starts.
                ct31 = PolarPoint(ct29, 4.71238898, 1.2 * varijabla_mjerilo)

                ' The right edge from ct29 down to ct31. Each row's last vertical continues it
                ' downward from red_gore12.
                lin = New Line(ct29, ct31)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' The header is 1.2 deep. ct35 to ct45 and ct31 form its bottom line, which
                ' becomes the top of the first row.
                ct35 = PolarPoint(ct1, 4.71238898, 1.2 * varijabla_mjerilo)

                ' The header's left edge from ct1 down to ct35. Each row's first vertical
                ' continues it downward from red_gore1.
                lin = New Line(ct1, ct35)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' The bottom line repeats the top line's widths in the same order, so each bottom
                ' point lies exactly 1.2 under its top partner: ct36 under ct2, ct37 under ct9,
                ' and so on to ct45 under ct28.
                ct36 = PolarPoint(ct35, 0, 2.5 * varijabla_mjerilo)

                lin = New Line(ct35, ct36)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ct37 = PolarPoint(ct36, 0, 3 * varijabla_mjerilo)

                lin = New Line(ct36, ct37)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ct38 = PolarPoint(ct37, 0, 2.5 * varijabla_mjerilo)

                lin = New Line(ct37, ct38)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)


                ct39 = PolarPoint(ct38, 0, 2 * varijabla_mjerilo)

                lin = New Line(ct38, ct39)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ct40 = PolarPoint(ct39, 0, 5.4 * varijabla_mjerilo)

                lin = New Line(ct39, ct40)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)


                ct41 = PolarPoint(ct40, 0, 5.4 * varijabla_mjerilo)

                lin = New Line(ct40, ct41)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ct42 = PolarPoint(ct41, 0, 7.2 * varijabla_mjerilo)

                lin = New Line(ct41, ct42)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)


                ct43 = PolarPoint(ct42, 0, 2 * varijabla_mjerilo)

                lin = New Line(ct42, ct43)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ct44 = PolarPoint(ct43, 0, 2 * varijabla_mjerilo)

                lin = New Line(ct43, ct44)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)


                ct45 = PolarPoint(ct44, 0, 3 * varijabla_mjerilo)

                lin = New Line(ct44, ct45)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' The last bottom segment runs from 35 to the right edge. ct31 was already fixed
                ' by the right edge at 39.5, so the 4.5 width is not applied again here.
                lin = New Line(ct45, ct31)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' The header's inner verticals join each top point to the bottom point under it.
                ' The one at 35 comes first and the rest follow from 2.5 to 32; the left and right
                ' edges were drawn above.
                lin = New Line(ct28, ct45)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                lin = New Line(ct2, ct36)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                lin = New Line(ct9, ct37)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                lin = New Line(ct14, ct38)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                lin = New Line(ct22, ct39)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                lin = New Line(ct23, ct40)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                lin = New Line(ct24, ct41)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                lin = New Line(ct25, ct42)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                lin = New Line(ct26, ct43)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                lin = New Line(ct27, ct44)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' Column titles sit on the header's mid line, 0.6 down. The first word is
                ' bottom-aligned above it and the second top-aligned below it. X offsets are
                ' column centres: 1.25 for 0 to 2.5, 4 for 2.5 to 5.5, and 37.25 for 35 to 39.5.
                ct11 = PolarPoint(ct1, 4.71238898, 0.6 * varijabla_mjerilo)
                ct12 = PolarPoint(ct11, 0, 1.25 * varijabla_mjerilo)

                ' HorizontalMode 1 centres the text. VerticalMode 1 is bottom, 2 is middle and 3
                ' is top. With these modes the text is placed by AlignmentPoint, not Position.
                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct12
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "OZNAKA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                ' The second word of a two-line title uses the same anchor as the first. Only
                ' VerticalMode 3 instead of 1 puts it under the mid line, so both lines stay
                ' centred on one vertical axis.
                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct12
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "OKNA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                ' 4 is the centre of the 2.5 to 5.5 scheme column. Each row's block reference and
                ' direction cross use the same x later.
                ct13 = PolarPoint(ct11, 0, 4 * varijabla_mjerilo)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct13
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "SHEMA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct13
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "TOKA VODE"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                ' 6.75 is the centre of the 5.5 to 8 column, and the row's TIP value uses the same
                ' x.
                ct15 = PolarPoint(ct11, 0, 6.75 * varijabla_mjerilo)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct15
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "TIP"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct15
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "OKNA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                ' 9 centres the 8 to 10 column, and the row's VELICINA value uses the same x.
                ct16 = PolarPoint(ct11, 0, 9 * varijabla_mjerilo)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct16
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "VELICINA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct16
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "OKNA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                ' 29 centres the 28 to 30 column. The three columns between 10 and 28 have no
                ' title here; their titles sit in their own subheaders below.
                ct17 = PolarPoint(ct11, 0, 29 * varijabla_mjerilo)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct17
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "DIMENZIJE"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct17
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "POKLOPCA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                ' 31 centres the 30 to 32 column.
                ct18 = PolarPoint(ct11, 0, 31 * varijabla_mjerilo)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct18
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "NOSIVOST"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct18
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "POKLOPCA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                ' 33.5 centres the 32 to 35 column.
                ct19 = PolarPoint(ct11, 0, 33.5 * varijabla_mjerilo)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct19
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "MATERIJAL"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct19
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "POKLOPCA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                ct20 = PolarPoint(ct11, 0, 37.25 * varijabla_mjerilo)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct20
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "KOORDINATE"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct20
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "OKNA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                ' Subheader of the 10 to 15.4 column. A divider 0.7 down splits the 1.2 header
                ' into a 0.7 title strip and a 0.5 strip of cell labels. The short vertical at
                ' +0.9 separates c1 from c2 to c6. Labels c1 to c6 sit at 0.45, 1.35 ... 4.95, the
                ' centres of six 0.9-wide cells.
                ct21 = PolarPoint(ct22, 4.71238898, 0.7 * varijabla_mjerilo)
                ' ct34 is 0.7 under the group's right end at 15.4, so the divider spans exactly
                ' the 5.4 group width.
                ct34 = PolarPoint(ct23, 4.71238898, 0.7 * varijabla_mjerilo)
                ' ct32 lies on the 0.7 divider and ct07 on the header's bottom line, both 0.9 from
                ' the group's left edge. The short vertical therefore spans only the lower strip,
                ' from 0.7 to 1.2 below the header top.
                ct32 = PolarPoint(ct21, 0, 0.9 * varijabla_mjerilo)
                ct07 = PolarPoint(ct39, 0, 0.9 * varijabla_mjerilo)


                ct46 = PolarPoint(ct22, 4.71238898, 0.35 * varijabla_mjerilo)
                ct33 = PolarPoint(ct46, 0, 2.7 * varijabla_mjerilo)

                ' ct03 is 0.25 under the divider, 0.95 below the header top. ODVODNA and DOVODNE
                ' sit bottom-aligned on it in the 0.25 gap above. c1 to c6 hang top-aligned below
                ' it in the 0.25 left before the header bottom at 1.2. At scale 1 a 0.14 text fits
                ' both gaps.
                ct03 = PolarPoint(ct21, 4.71238898, 0.25 * varijabla_mjerilo)
                ct04 = PolarPoint(ct03, 0, 0.45 * varijabla_mjerilo)
                ' 3.15 is the centre of c2 to c6, which together span 0.9 to 5.4. It is also the
                ' centre of the c4 cell, 2.7 to 3.6, so DOVODNE above and the c4 label below share
                ' ct05.
                ct05 = PolarPoint(ct03, 0, 3.15 * varijabla_mjerilo)

                ' 1.35 is the centre of the c2 cell, 0.9 to 1.8.
                ct06 = PolarPoint(ct03, 0, 1.35 * varijabla_mjerilo)

                ' 2.25 is the centre of the c3 cell, 1.8 to 2.7.
                ct48 = PolarPoint(ct03, 0, 2.25 * varijabla_mjerilo)

                ' 4.05 and 4.95 are the centres of the c5 and c6 cells, 3.6 to 4.5 and 4.5 to 5.4.
                ct47 = PolarPoint(ct03, 0, 4.05 * varijabla_mjerilo)
                ct49 = PolarPoint(ct03, 0, 4.95 * varijabla_mjerilo)


                ' The divider reaches from column edge to column edge. The header's verticals at
                ' 10 and 15.4 already close the subheader's sides.
                lin = New Line(ct21, ct34)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                lin = New Line(ct32, ct07)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' The group title is middle-aligned 0.35 down, the centre of the 0.7 strip, at
                ' 2.7, half of the 5.4 width.
                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 2
                atr.AlignmentPoint = ct33
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "VISINE CIJEVI"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)


                ' ODVODNA is bottom-aligned over c1 at 0.45, the centre of the first 0.9 cell.
                ' Being 0.14 high, it stays below the divider at 0.7 at scale 1.
                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct04
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "ODVODNA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct04
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c1"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)


                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct05
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "DOVODNE"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct05
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c4"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct06
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c2"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct48
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c3"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct47
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c5"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct49
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c6"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)


                ' Same subheader for the 15.4 to 20.8 column. ct21, ct34, ct32, ct07 and the label
                ' points are recomputed from ct23, ct24 and ct40, so the previous group's values
                ' must not be reused.
                ct21 = PolarPoint(ct23, 4.71238898, 0.7 * varijabla_mjerilo)
                ' Here the group spans 15.4 to 20.8. ct21 is 0.7 under ct23 and ct34 0.7 under
                ' ct24, with the same 0.9 offsets as before because this column is also 5.4 wide.
                ct34 = PolarPoint(ct24, 4.71238898, 0.7 * varijabla_mjerilo)
                ct32 = PolarPoint(ct21, 0, 0.9 * varijabla_mjerilo)
                ' ct07 is taken from ct40, the bottom point at 15.4, just as the first group took
                ' it from ct39 at 10.
                ct07 = PolarPoint(ct40, 0, 0.9 * varijabla_mjerilo)


                ct46 = PolarPoint(ct23, 4.71238898, 0.35 * varijabla_mjerilo)
                ct33 = PolarPoint(ct46, 0, 2.7 * varijabla_mjerilo)

                ct03 = PolarPoint(ct21, 4.71238898, 0.25 * varijabla_mjerilo)
                ct04 = PolarPoint(ct03, 0, 0.45 * varijabla_mjerilo)
                ct05 = PolarPoint(ct03, 0, 3.15 * varijabla_mjerilo)

                ct06 = PolarPoint(ct03, 0, 1.35 * varijabla_mjerilo)

                ct48 = PolarPoint(ct03, 0, 2.25 * varijabla_mjerilo)

                ct47 = PolarPoint(ct03, 0, 4.05 * varijabla_mjerilo)
                ct49 = PolarPoint(ct03, 0, 4.95 * varijabla_mjerilo)


                lin = New Line(ct21, ct34)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                lin = New Line(ct32, ct07)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)


                ' The title is centred at 15.4 + 2.7 = 18.1, middle-aligned 0.35 down like VISINE
                ' CIJEVI.
                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 2
                atr.AlignmentPoint = ct33
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "DIMENZIJE CIJEVI"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)


                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct04
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "ODVODNA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct04
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c1"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)


                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct05
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "DOVODNE"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct05
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c4"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct06
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c2"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct48
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c3"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct47
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c5"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct49
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c6"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                ' The 20.8 to 28 column is 7.2 wide, so its six cells are 1.2 wide. The c1 divider
                ' is at 1.2, the labels at 0.6 to 6.6, the title at 3.6 and DOVODNE at 4.2.
                ct21 = PolarPoint(ct24, 4.71238898, 0.7 * varijabla_mjerilo)
                ct34 = PolarPoint(ct25, 4.71238898, 0.7 * varijabla_mjerilo)
                ' 1.2 replaces 0.9 because this 7.2-wide group's c1 cell is 1.2 wide. The vertical
                ' runs at x = 22 from the divider down to the header bottom, ct41 + 1.2.
                ct32 = PolarPoint(ct21, 0, 1.2 * varijabla_mjerilo)
                ct07 = PolarPoint(ct41, 0, 1.2 * varijabla_mjerilo)


                ct46 = PolarPoint(ct24, 4.71238898, 0.35 * varijabla_mjerilo)
                ' 3.6 is half of 7.2, which puts KUTEVI at 20.8 + 3.6 = 24.4.
                ct33 = PolarPoint(ct46, 0, 3.6 * varijabla_mjerilo)

                ct03 = PolarPoint(ct21, 4.71238898, 0.25 * varijabla_mjerilo)
                ct04 = PolarPoint(ct03, 0, 0.6 * varijabla_mjerilo)
                ct05 = PolarPoint(ct03, 0, 4.2 * varijabla_mjerilo)

                ' Labels sit at the centres of the 1.2-wide cells: c2 at 1.8 (1.2 to 2.4), c3 at 3
                ' (2.4 to 3.6), c5 at 5.4 (4.8 to 6) and c6 at 6.6 (6 to 7.2). c4 shares the 4.2
                ' point with DOVODNE.
                ct06 = PolarPoint(ct03, 0, 1.8 * varijabla_mjerilo)

                ct48 = PolarPoint(ct03, 0, 3 * varijabla_mjerilo)

                ct47 = PolarPoint(ct03, 0, 5.4 * varijabla_mjerilo)
                ct49 = PolarPoint(ct03, 0, 6.6 * varijabla_mjerilo)


                lin = New Line(ct21, ct34)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                lin = New Line(ct32, ct07)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)


                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 2
                atr.AlignmentPoint = ct33
                atr.Rotation = 0
                atr.Height = 0.25 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "KUTEVI"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)


                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct04
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "ODVODNA"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct04
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c1"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)


                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 1
                atr.AlignmentPoint = ct05
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "DOVODNE"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct05
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c4"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct06
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c2"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct48
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c3"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct47
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c5"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)

                atr = New DBText()
                atr.SetDatabaseDefaults(acCurDb)
                atr.HorizontalMode = 1
                atr.VerticalMode = 3
                atr.AlignmentPoint = ct49
                atr.Rotation = 0
                atr.Height = 0.14 * varijabla_mjerilo
                atr.WidthFactor = 0.8
                atr.TextString = "c6"
                blockTblRec.AppendEntity(atr)
                lock.AddNewlyCreatedDBObject(atr, True)


                ' The header's bottom boundary points seed the first row. Each row draws from
                ' these points and then hands its bottom points on.
                red_gore1 = ct35
                red_gore2 = ct36
                red_gore3 = ct37
                red_gore4 = ct38
                red_gore5 = ct39
                red_gore6 = ct40
                red_gore7 = ct41
                red_gore8 = ct42
                red_gore9 = ct43
                red_gore10 = ct44
                red_gore11 = ct45
                red_gore12 = ct31


                ' Draws local rows 0 to pocetakx of this page. red_gore1 to red_gore12 were just
                ' reset to this page's header bottom, so each page's rows start directly under its
                ' own header.
                For brojac3 = 0 To pocetakx


                    ' Global row index into ListView1 and ListBox1 to ListBox8. Example: page 3,
                    ' row 2 gives 2 + 24 - 8 = 18. All nine lists are read at this same index, so
                    ' their items must stay in the same order. Only ListView1's count decides how
                    ' many rows are drawn.
                    brojac12 = brojac3 + openloop2 * 8 - 8


                    ' Each row is 3 deep. Eight rows plus the 1.2 header and the 1 offset end 26.2
                    ' below the page corner. At scale 1 that lies inside the inner frame, whose
                    ' bottom is at 29.2.
                    red_dolje1 = PolarPoint(red_gore1, 4.71238898, 3 * varijabla_mjerilo)
                    red_dolje2 = PolarPoint(red_gore2, 4.71238898, 3 * varijabla_mjerilo)
                    red_dolje3 = PolarPoint(red_gore3, 4.71238898, 3 * varijabla_mjerilo)
                    red_dolje4 = PolarPoint(red_gore4, 4.71238898, 3 * varijabla_mjerilo)
                    red_dolje5 = PolarPoint(red_gore5, 4.71238898, 3 * varijabla_mjerilo)
                    red_dolje6 = PolarPoint(red_gore6, 4.71238898, 3 * varijabla_mjerilo)
                    red_dolje7 = PolarPoint(red_gore7, 4.71238898, 3 * varijabla_mjerilo)
                    red_dolje8 = PolarPoint(red_gore8, 4.71238898, 3 * varijabla_mjerilo)
                    red_dolje9 = PolarPoint(red_gore9, 4.71238898, 3 * varijabla_mjerilo)
                    red_dolje10 = PolarPoint(red_gore10, 4.71238898, 3 * varijabla_mjerilo)
                    red_dolje11 = PolarPoint(red_gore11, 4.71238898, 3 * varijabla_mjerilo)
                    red_dolje12 = PolarPoint(red_gore12, 4.71238898, 3 * varijabla_mjerilo)

                    ' Each row draws only its verticals at the twelve boundaries and its bottom
                    ' segments. Its top edge is the previous row's bottom or the header's bottom
                    ' line.
                    lin = New Line(red_gore1, red_dolje1)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    ' Bottom segments are drawn between neighbouring red_dolje points as the
                    ' verticals go. After the twelfth vertical the row is closed below across all
                    ' eleven columns.
                    lin = New Line(red_dolje1, red_dolje2)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_gore2, red_dolje2)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_dolje2, red_dolje3)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_gore3, red_dolje3)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_dolje3, red_dolje4)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_gore4, red_dolje4)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_dolje4, red_dolje5)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_gore5, red_dolje5)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_dolje5, red_dolje6)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_gore6, red_dolje6)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_dolje6, red_dolje7)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_gore7, red_dolje7)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_dolje7, red_dolje8)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_gore8, red_dolje8)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_dolje8, red_dolje9)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_gore9, red_dolje9)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_dolje9, red_dolje10)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_gore10, red_dolje10)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_dolje10, red_dolje11)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_gore11, red_dolje11)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    lin = New Line(red_dolje11, red_dolje12)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    ' The right edge at 39.5 has no segment after it. The bottom segment
                    ' red_dolje11 to red_dolje12, drawn just before, is the row's last.
                    lin = New Line(red_gore12, red_dolje12)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    ' Five dividers at 0.9 steps split each 5.4-wide column, starting at 10 and at
                    ' 15.4, into six cells, one per pipe c1 to c6. These steps must match the cell
                    ' centres used for the pipe values.
                    For brojac4 = 1 To 5
                        ' Dividers fall at 10.9, 11.8, 12.7, 13.6 and 14.5. They bound the mark
                        ' cells centred at 10.45, 11.35, 12.25, 13.15, 14.05 and 14.95.
                        dt1 = PolarPoint(red_gore5, 0, 0.9 * brojac4 * varijabla_mjerilo)
                        ' Each divider is 3 long, the full row depth, so it meets the row's top
                        ' and bottom lines.
                        dt2 = PolarPoint(dt1, 4.71238898, 3 * varijabla_mjerilo)

                        lin = New Line(dt1, dt2)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)
                    Next

                    For brojac5 = 1 To 5
                        ' Here the dividers fall at 16.3, 17.2, 18.1, 19 and 19.9, bounding the DN
                        ' cells centred at 15.85 to 20.35.
                        dt1 = PolarPoint(red_gore6, 0, 0.9 * brojac5 * varijabla_mjerilo)
                        dt2 = PolarPoint(dt1, 4.71238898, 3 * varijabla_mjerilo)

                        lin = New Line(dt1, dt2)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)
                    Next

                    ' The 7.2-wide angle column is split in 1.2 steps, matching its 1.2-wide
                    ' header cells.
                    For brojac6 = 1 To 5
                        ' The dividers fall at 22, 23.2, 24.4, 25.6 and 26.8, bounding the angle
                        ' cells centred at 21.4, 22.6, 23.8, 25, 26.2 and 27.4.
                        dt1 = PolarPoint(red_gore7, 0, 1.2 * brojac6 * varijabla_mjerilo)
                        dt2 = PolarPoint(dt1, 4.71238898, 3 * varijabla_mjerilo)

                        lin = New Line(dt1, dt2)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)
                    Next

                    ' ListBox2 holds one semicolon-separated record per shaft, and fields 0 to 10
                    ' are read by position. Fields 0 to 4 fill the TIP, VELICINA, DIMENZIJE,
                    ' NOSIVOST and MATERIJAL columns. Field 5 is the scheme block name and field 6
                    ' its rotation. Fields 7 and 8 are the x and y values. Fields 9 and 10 give
                    ' the depth. Reordering the record breaks every cell below.
                    resultsArray16 = ListBox2.Items(brojac12).Split(New Char() {";"c})

                    ' pt_red is the row's mid line, 1.5 below its top. Single values are
                    ' middle-aligned on it. Paired values put one above it and one below.
                    pt_red = PolarPoint(red_gore1, 4.71238898, 1.5 * varijabla_mjerilo)
                    ' 1.25 centres the mark and the depth in the 0 to 2.5 column, under the OZNAKA
                    ' OKNA title at the same x.
                    pt_oznaka = PolarPoint(pt_red, 0, 1.25 * varijabla_mjerilo)

                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 1
                    atr.VerticalMode = 1
                    atr.AlignmentPoint = pt_oznaka
                    atr.Rotation = 0
                    ' The mark is bottom-aligned on the mid line and the depth is top-aligned
                    ' below it. Both are centred at 1.25, so the two read as a pair inside the
                    ' 3-deep row.
                    atr.Height = 0.18 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    ' ListView1 supplies only the shaft mark. Every other value comes from the
                    ' ListBox items at the same index.
                    atr.TextString = ListView1.Items(brojac12).SubItems(0).Text
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    ' The default is set before the test and both branches assign it again, so the
                    ' depth line never keeps a value from the previous row.
                    visina_tekst = "Nepoznata visina"
                    ' A field 10 of exactly 0 prints "Nepoznata visina" instead of a depth.
                    ' Otherwise the depth is field 9 minus field 10, rounded to two places: 152.40
                    ' - 149.85 prints "H= 2.55m". The number is joined with & and so follows the
                    ' current culture's separator.
                    If CDbl(resultsArray16(10)) = 0 Then
                        visina_tekst = "Nepoznata visina"
                    Else
                        ' Rounded to two places, then joined as a plain Double, so trailing zeros
                        ' are dropped. A depth of 2.50 prints as "H= 2.5m", while KP below always
                        ' shows two decimals.
                        visina = CDbl(resultsArray16(9)) - CDbl(resultsArray16(10))
                        visina = Math.Round(visina, 2)
                        visina_tekst = "H= " & visina & "m"
                    End If

                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 1
                    atr.VerticalMode = 3
                    atr.AlignmentPoint = pt_oznaka
                    atr.Rotation = 0
                    ' Text heights step down by role: 0.18 for row values, 0.15 for the depth,
                    ' 0.14 for pipe labels and 0.12 for the cross labels.
                    atr.Height = 0.15 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    atr.TextString = visina_tekst
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    ' TIP, VELICINA, DIMENZIJE, NOSIVOST and MATERIJAL are single lines,
                    ' middle-aligned on the row's mid line, each at its title's x: 6.75, 9, 29, 31
                    ' and 33.5.
                    pt_tip = PolarPoint(pt_red, 0, 6.75 * varijabla_mjerilo)

                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 1
                    atr.VerticalMode = 2
                    atr.AlignmentPoint = pt_tip
                    atr.Rotation = 0
                    atr.Height = 0.18 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    atr.TextString = resultsArray16(0)
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    pt_velicina = PolarPoint(pt_red, 0, 9 * varijabla_mjerilo)

                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 1
                    atr.VerticalMode = 2
                    atr.AlignmentPoint = pt_velicina
                    atr.Rotation = 0
                    atr.Height = 0.18 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    atr.TextString = resultsArray16(1)
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    ' Fields 2, 3 and 4 fill the three cover columns in that order, at 29, 31 and
                    ' 33.5.
                    pt_dimenzije = PolarPoint(pt_red, 0, 29 * varijabla_mjerilo)

                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 1
                    atr.VerticalMode = 2
                    atr.AlignmentPoint = pt_dimenzije
                    atr.Rotation = 0
                    atr.Height = 0.18 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    atr.TextString = resultsArray16(2)
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    pt_nosivost = PolarPoint(pt_red, 0, 31 * varijabla_mjerilo)

                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 1
                    atr.VerticalMode = 2
                    atr.AlignmentPoint = pt_nosivost
                    atr.Rotation = 0
                    atr.Height = 0.18 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    atr.TextString = resultsArray16(3)
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    pt_materijal = PolarPoint(pt_red, 0, 33.5 * varijabla_mjerilo)

                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 1
                    atr.VerticalMode = 2
                    atr.AlignmentPoint = pt_materijal
                    atr.Rotation = 0
                    atr.Height = 0.18 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    atr.TextString = resultsArray16(4)
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    ' x is bottom-aligned above the mid line and y top-aligned below it, both
                    ' rounded to two places. Math.Round defaults to rounding halves to even.
                    pt_koordinate = PolarPoint(pt_red, 0, 37.25 * varijabla_mjerilo)

                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 1
                    atr.VerticalMode = 1
                    atr.AlignmentPoint = pt_koordinate
                    atr.Rotation = 0
                    atr.Height = 0.18 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    ' Example: 5012345.678 rounds to 5012345.68 and prints as "x= 5012345.68". A
                    ' value such as 5012345.5 prints as "x= 5012345.5", since ToString() adds no
                    ' trailing zeros.
                    koord_x = CDbl(resultsArray16(7))
                    koord_x = Math.Round(koord_x, 2)
                    atr.TextString = "x= " & koord_x.ToString()
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 1
                    atr.VerticalMode = 3
                    atr.AlignmentPoint = pt_koordinate
                    atr.Rotation = 0
                    atr.Height = 0.18 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    ' Same treatment for field 8. y is top-aligned under the mid line, and KP
                    ' follows 0.8 lower in the same column.
                    koord_y = CDbl(resultsArray16(8))
                    koord_y = Math.Round(koord_y, 2)
                    atr.TextString = "y= " & koord_y.ToString()
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    ' KP goes 0.8 below the coordinate mid line, under the y value in the same
                    ' column.
                    pt_kp = PolarPoint(pt_koordinate, 4.71238898, 0.8 * varijabla_mjerilo)

                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 1
                    atr.VerticalMode = 3
                    atr.AlignmentPoint = pt_kp
                    atr.Rotation = 0
                    atr.Height = 0.18 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    ' 0.6 is formatted with the current culture, so its second character is that
                    ' culture's decimal separator, "0.6" or "0,6". The ListBox1 text is rewritten
                    ' to use the same separator before CDbl, which also parses by the current
                    ' culture. Example: "148,5" becomes "148.5" under a period culture. The
                    ' rewritten string replaces the item in ListBox1 itself and stays there after
                    ' drawing.
                    decimalni = 0.6
                    If Mid(decimalni.ToString(), 2, 1) = "." Then
                        ListBox1.Items(brojac12) = ListBox1.Items(brojac12).Replace(",", ".")
                    End If
                    If Mid(decimalni.ToString(), 2, 1) = "," Then
                        ListBox1.Items(brojac12) = ListBox1.Items(brojac12).Replace(".", ",")
                    End If
                    ' Format "0.00" always prints two decimals with the culture's separator: 148.5
                    ' shows as "KP= 148.50" and 148 as "KP= 148.00".
                    kp = CDbl(ListBox1.Items(brojac12))
                    atr.TextString = "KP= " & Format(kp, "0.00")
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    ' The scheme symbol is centred on the row mid line at 4, the centre of the 2.5
                    ' to 5.5 column.
                    pt_shema = PolarPoint(pt_red, 0, 4 * varijabla_mjerilo)
                    ime_bloka = resultsArray16(5)
                    ' Field 5 must name a block already defined in this drawing. It is only looked
                    ' up in the block table, and no definition is created here. Field 6 goes
                    ' straight into BlockReference.Rotation, which is in radians.
                    blockId = blockTbl(ime_bloka)
                    ' The reference keeps the default scale of 1. Unlike every offset around it,
                    ' its size is not multiplied by varijabla_mjerilo, so the symbol's size in the
                    ' row comes from the block definition alone.
                    blkRef = New BlockReference(pt_shema, blockId)
                    blkRef.Rotation = CDbl(resultsArray16(6))
                    blockTblRec.AppendEntity(blkRef)
                    lock.AddNewlyCreatedDBObject(blkRef, True)

                    ' A fixed cross of four 1.2-long arms, labelled 0°, 90°, 180° and 270°, shows
                    ' the angle convention the pipe arrows use: counter-clockwise from +X, at 0,
                    ' π/2, π and 3π/2 rad. The cross ignores the block rotation from field 6.
                    pt_0 = PolarPoint(pt_shema, 0, 1.2 * varijabla_mjerilo)
                    ' 4.71238898, 1.57079633 and 3.14159265 are 3π/2, π/2 and π cut to eight
                    ' decimals. The arms therefore miss the exact axes by under 4e-9 rad, far
                    ' below drawing precision.
                    pt_270 = PolarPoint(pt_shema, 4.71238898, 1.2 * varijabla_mjerilo)
                    pt_90 = PolarPoint(pt_shema, 1.57079633, 1.2 * varijabla_mjerilo)
                    pt_180 = PolarPoint(pt_shema, 3.14159265, 1.2 * varijabla_mjerilo)

                    ' The cross's arms get no explicit layer after SetDatabaseDefaults, unlike the
                    ' pipe arrows below, which go on each pipe's own layer.
                    lin = New Line(pt_shema, pt_0)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    ' Each cross label is aligned so it sits outside its arm end. 0° is
                    ' left-aligned to the right of its arm and 180° right-aligned to the left. 90°
                    ' is bottom-aligned above and 270° top-aligned below.
                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 0
                    atr.VerticalMode = 2
                    atr.AlignmentPoint = pt_0
                    atr.Rotation = 0
                    atr.Height = 0.12 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    atr.TextString = "0°"
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    lin = New Line(pt_shema, pt_270)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)


                    ' 270° hangs below the lower arm end, 1.2 under the mid line. With the 1.5
                    ' half-row that leaves 0.3, room for a 0.12 text at scale 1.
                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 1
                    atr.VerticalMode = 3
                    atr.AlignmentPoint = pt_270
                    atr.Rotation = 0
                    atr.Height = 0.12 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    atr.TextString = "270°"
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    lin = New Line(pt_shema, pt_90)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    ' 90° mirrors it above: bottom-aligned 1.2 over the mid line, inside the 0.3
                    ' left under the row's top.
                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 1
                    atr.VerticalMode = 1
                    atr.AlignmentPoint = pt_90
                    atr.Rotation = 0
                    atr.Height = 0.12 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    atr.TextString = "90°"
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)

                    lin = New Line(pt_shema, pt_180)
                    lin.SetDatabaseDefaults(acCurDb)
                    lin.Visible = True
                    blockTblRec.AppendEntity(lin)
                    lock.AddNewlyCreatedDBObject(lin, True)

                    ' HorizontalMode 2 right-aligns 180° so it ends at the left arm end, 4 - 1.2 =
                    ' 2.8, just inside the column edge at 2.5.
                    atr = New DBText()
                    atr.SetDatabaseDefaults(acCurDb)
                    atr.HorizontalMode = 2
                    atr.VerticalMode = 2
                    atr.AlignmentPoint = pt_180
                    atr.Rotation = 0
                    atr.Height = 0.12 * varijabla_mjerilo
                    atr.WidthFactor = 0.8
                    atr.TextString = "180°"
                    blockTblRec.AppendEntity(atr)
                    lock.AddNewlyCreatedDBObject(atr, True)


                    ' ListBox3 to ListBox8 hold pipes c1 to c6 in that order, matching the c1 to
                    ' c6 header labels. An item of exactly "0" means no pipe, so its three cells
                    ' and its arrow are left out. Otherwise the fields are: 0 mark, 1 direction in
                    ' radians, 2 angle text printed with "°", 3 diameter printed after "DN", and 4
                    ' the layer for every text and line of this pipe.
                    If ListBox3.Items(brojac12).ToString = "0" Then
                    Else

                        ' Fields up to 4 are read, so every item other than "0" needs at least
                        ' five fields. The mark, direction, angle text, DN and layer all come from
                        ' this one split.
                        Dim resultsArray17 As String()
                        Dim c1_oznaka, c1_dn, c1_kut, c1_vrh, c1_str1, c1_str2, c1_tekst As Point3d
                        resultsArray17 = ListBox3.Items(brojac12).Split(New Char() {";"c})

                        ' Pipe cell centres: the mark goes at 10.45, the first 0.9-wide cell of
                        ' the column starting at 10. The DN goes at 15.85, the first 0.9-wide cell
                        ' of the column starting at 15.4. The angle goes at 21.4, the first
                        ' 1.2-wide cell of the column starting at 20.8. Each later pipe adds 0.9,
                        ' 0.9 and 1.2 to these.
                        c1_oznaka = PolarPoint(pt_red, 0, 10.45 * varijabla_mjerilo)

                        ' Only a mark equal to "0" is replaced by "N". Any other text, including
                        ' an empty one, is printed as it stands.
                        If resultsArray17(0) = "0" Then

                            resultsArray17(0) = "N"

                        End If

                        ' The mark, DN and angle texts are middle-aligned on the row's mid line,
                        ' one per cell in their group. Pipe n of a row therefore fills the same
                        ' sub-column in all three groups.
                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c1_oznaka
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = resultsArray17(0)
                        ' Field 4 must name a layer present in the drawing. Entities outside the
                        ' pipe blocks keep the layer set by SetDatabaseDefaults.
                        atr.Layer = resultsArray17(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        c1_dn = PolarPoint(pt_red, 0, 15.85 * varijabla_mjerilo)

                        ' Field 3 is joined to "DN" as text, without parsing: a field 3 of 400
                        ' prints "DN400".
                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c1_dn
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = "DN" & resultsArray17(3)
                        atr.Layer = resultsArray17(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        c1_kut = PolarPoint(pt_red, 0, 21.4 * varijabla_mjerilo)

                        ' Field 2 is printed as given, with a degree sign appended, and is never
                        ' parsed. The arrow's direction comes from field 1 through CDbl, and
                        ' nothing here derives one from the other.
                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c1_kut
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = resultsArray17(2) & "°"
                        atr.Layer = resultsArray17(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' Outlet c1 is drawn as an arrow pointing away from the scheme centre.
                        ' Field 1 is an angle in radians, in the same convention as the
                        ' 0°/90°/180°/270° cross above. The shaft runs 0.8 along it. Both 0.2-long
                        ' barbs start at the shaft tip and point back at field 1 ± 2.70526034 rad,
                        ' which is 180° ∓ 25°. Example: field 1 = 0 puts the tip 0.8 to the right,
                        ' with the barbs going back up-left and down-left.
                        c1_vrh = PolarPoint(pt_shema, CDbl(resultsArray17(1)), 0.8 * varijabla_mjerilo)
                        c1_str1 = PolarPoint(c1_vrh, CDbl(resultsArray17(1)) - 2.70526034, 0.2 * varijabla_mjerilo)

                        c1_str2 = PolarPoint(c1_vrh, CDbl(resultsArray17(1)) + 2.70526034, 0.2 * varijabla_mjerilo)

                        ' The label sits at radius 1.0, just beyond the 0.8 shaft tip and in the
                        ' pipe's direction, so it follows the arrow round the symbol. Every arrow
                        ' of a row shares pt_shema as its centre.
                        c1_tekst = PolarPoint(pt_shema, CDbl(resultsArray17(1)), 1 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c1_tekst
                        atr.Rotation = 0
                        atr.Height = 0.14 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = "c1"
                        atr.Layer = resultsArray17(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)



                        ' The shaft goes from the centre out to the tip at 0.8. The two barbs then
                        ' start at that tip, so c1 reads as an arrow leaving the shaft.
                        lin = New Line(pt_shema, c1_vrh)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray17(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)


                        lin = New Line(c1_vrh, c1_str1)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray17(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)


                        lin = New Line(c1_vrh, c1_str2)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray17(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)
                    End If

                    ' Same as c1's block, for c2 from ListBox4. Items equal to "0" are skipped,
                    ' and the mark is at 11.35, the DN at 16.75 and the angle at 22.6.
                    If ListBox4.Items(brojac12).ToString = "0" Then
                    Else

                        ' resultsArray18 and the c2 points are declared inside the Else. Each
                        ' pipe's values are local to its block and cannot carry over to the next
                        ' pipe or row.
                        Dim resultsArray18 As String()
                        Dim c2_oznaka, c2_dn, c2_kut, c2_vrh, c2_str1, c2_str2, c2_tekst As Point3d
                        resultsArray18 = ListBox4.Items(brojac12).Split(New Char() {";"c})

                        ' 11.35 is the centre of the second mark cell, 10.9 to 11.8.
                        c2_oznaka = PolarPoint(pt_red, 0, 11.35 * varijabla_mjerilo)

                        If resultsArray18(0) = "0" Then

                            resultsArray18(0) = "N"

                        End If

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c2_oznaka
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = resultsArray18(0)
                        atr.Layer = resultsArray18(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' 16.75 is the centre of the second DN cell, 16.3 to 17.2.
                        c2_dn = PolarPoint(pt_red, 0, 16.75 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c2_dn
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = "DN" & resultsArray18(3)
                        atr.Layer = resultsArray18(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' 22.6 is the centre of the second angle cell, 22 to 23.2.
                        c2_kut = PolarPoint(pt_red, 0, 22.6 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c2_kut
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = resultsArray18(2) & "°"
                        atr.Layer = resultsArray18(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' The shaft is the same as c1's, 0.8 along field 1 from the centre. Only
                        ' the barbs differ.
                        c2_vrh = PolarPoint(pt_shema, CDbl(resultsArray18(1)), 0.8 * varijabla_mjerilo)
                        ' Unlike c1, these barbs start at the scheme centre, at field 1 ±
                        ' 0.436332313 rad (25°). The arrowhead therefore sits on the centre and
                        ' the arrow points into the shaft. Blocks c3 to c6 repeat this same shape,
                        ' so a change here must be made in all five inlet blocks.
                        c2_str1 = PolarPoint(pt_shema, CDbl(resultsArray18(1)) - 0.436332313, 0.2 * varijabla_mjerilo)

                        c2_str2 = PolarPoint(pt_shema, CDbl(resultsArray18(1)) + 0.436332313, 0.2 * varijabla_mjerilo)

                        ' The label sits at radius 1.0, 0.2 beyond the shaft tip and short of the
                        ' 1.2 cross arms, so on an axis it falls between the arrow and the arm
                        ' end.
                        c2_tekst = PolarPoint(pt_shema, CDbl(resultsArray18(1)), 1 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c2_tekst
                        atr.Rotation = 0
                        atr.Height = 0.14 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = "c2"
                        atr.Layer = resultsArray18(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        lin = New Line(pt_shema, c2_vrh)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray18(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)


                        ' Both barb lines start at pt_shema, not at c2_vrh, so their 0.2 length
                        ' runs out from the centre at ±25° around the shaft.
                        lin = New Line(pt_shema, c2_str1)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray18(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)


                        lin = New Line(pt_shema, c2_str2)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray18(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)
                    End If


                    ' c3 comes from ListBox5 and follows c2's layout. Its mark is at 12.25, its DN
                    ' at 17.65 and its angle at 23.8.
                    If ListBox5.Items(brojac12).ToString = "0" Then
                    Else

                        Dim resultsArray19 As String()
                        Dim c3_oznaka, c3_dn, c3_kut, c3_vrh, c3_str1, c3_str2, c3_tekst As Point3d
                        resultsArray19 = ListBox5.Items(brojac12).Split(New Char() {";"c})

                        ' 12.25 is the centre of the third mark cell, 11.8 to 12.7.
                        c3_oznaka = PolarPoint(pt_red, 0, 12.25 * varijabla_mjerilo)

                        If resultsArray19(0) = "0" Then

                            resultsArray19(0) = "N"

                        End If

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c3_oznaka
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = resultsArray19(0)
                        atr.Layer = resultsArray19(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' 17.65 is the centre of the third DN cell, 17.2 to 18.1.
                        c3_dn = PolarPoint(pt_red, 0, 17.65 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c3_dn
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = "DN" & resultsArray19(3)
                        atr.Layer = resultsArray19(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' 23.799999999999997 is 23.8 in double precision. It is the centre of the
                        ' third 1.2-wide angle cell: 20.8 + 2 × 1.2 + 0.6.
                        c3_kut = PolarPoint(pt_red, 0, 23.799999999999997 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c3_kut
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = resultsArray19(2) & "°"
                        atr.Layer = resultsArray19(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' Field 1 of ListBox5 drives the shaft, both barbs and the label. It is
                        ' parsed by CDbl four times from the same text, so all four agree.
                        c3_vrh = PolarPoint(pt_shema, CDbl(resultsArray19(1)), 0.8 * varijabla_mjerilo)
                        c3_str1 = PolarPoint(pt_shema, CDbl(resultsArray19(1)) - 0.436332313, 0.2 * varijabla_mjerilo)

                        c3_str2 = PolarPoint(pt_shema, CDbl(resultsArray19(1)) + 0.436332313, 0.2 * varijabla_mjerilo)

                        c3_tekst = PolarPoint(pt_shema, CDbl(resultsArray19(1)), 1 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c3_tekst
                        atr.Rotation = 0
                        atr.Height = 0.14 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = "c3"
                        atr.Layer = resultsArray19(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        lin = New Line(pt_shema, c3_vrh)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray19(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)

                        lin = New Line(pt_shema, c3_str1)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray19(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)

                        lin = New Line(pt_shema, c3_str2)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray19(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)
                    End If


                    ' c4 comes from ListBox6. Its mark is at 13.15, its DN at 18.55 and its angle
                    ' at 25.0.
                    If ListBox6.Items(brojac12).ToString = "0" Then
                    Else

                        Dim resultsArray20 As String()
                        Dim c4_oznaka, c4_dn, c4_kut, c4_vrh, c4_str1, c4_str2, c4_tekst As Point3d
                        resultsArray20 = ListBox6.Items(brojac12).Split(New Char() {";"c})

                        ' 13.15 is the centre of the fourth mark cell, 12.7 to 13.6. It equals 10
                        ' + 3.15, the x of the header point carrying both DOVODNE and c4.
                        c4_oznaka = PolarPoint(pt_red, 0, 13.15 * varijabla_mjerilo)

                        If resultsArray20(0) = "0" Then

                            resultsArray20(0) = "N"

                        End If

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c4_oznaka
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = resultsArray20(0)
                        atr.Layer = resultsArray20(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' 18.55 is the centre of the fourth DN cell, 18.1 to 19, directly under
                        ' the second group's c4 label at 15.4 + 3.15.
                        c4_dn = PolarPoint(pt_red, 0, 18.55 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c4_dn
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = "DN" & resultsArray20(3)
                        atr.Layer = resultsArray20(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' 25.0 is the centre of the fourth angle cell, 24.4 to 25.6, under the
                        ' KUTEVI group's c4 label at 20.8 + 4.2.
                        c4_kut = PolarPoint(pt_red, 0, 25.0 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c4_kut
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = resultsArray20(2) & "°"
                        atr.Layer = resultsArray20(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        c4_vrh = PolarPoint(pt_shema, CDbl(resultsArray20(1)), 0.8 * varijabla_mjerilo)
                        c4_str1 = PolarPoint(pt_shema, CDbl(resultsArray20(1)) - 0.436332313, 0.2 * varijabla_mjerilo)

                        c4_str2 = PolarPoint(pt_shema, CDbl(resultsArray20(1)) + 0.436332313, 0.2 * varijabla_mjerilo)

                        c4_tekst = PolarPoint(pt_shema, CDbl(resultsArray20(1)), 1 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c4_tekst
                        atr.Rotation = 0
                        atr.Height = 0.14 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = "c4"
                        atr.Layer = resultsArray20(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        lin = New Line(pt_shema, c4_vrh)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray20(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)


                        lin = New Line(pt_shema, c4_str1)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray20(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)

                        lin = New Line(pt_shema, c4_str2)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray20(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)

                    End If

                    ' c5 comes from ListBox7. Its mark is at 14.05, its DN at 19.45 and its angle
                    ' at 26.2.
                    If ListBox7.Items(brojac12).ToString = "0" Then
                    Else

                        Dim resultsArray21 As String()
                        Dim c5_oznaka, c5_dn, c5_kut, c5_vrh, c5_str1, c5_str2, c5_tekst As Point3d
                        resultsArray21 = ListBox7.Items(brojac12).Split(New Char() {";"c})

                        ' 14.05 is the centre of the fifth mark cell, 13.6 to 14.5.
                        c5_oznaka = PolarPoint(pt_red, 0, 14.05 * varijabla_mjerilo)

                        If resultsArray21(0) = "0" Then

                            resultsArray21(0) = "N"

                        End If

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c5_oznaka
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = resultsArray21(0)
                        atr.Layer = resultsArray21(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' 19.450000000000003 is 19.45 in double precision. It is the centre of the
                        ' fifth 0.9-wide DN cell: 15.4 + 4 × 0.9 + 0.45.
                        c5_dn = PolarPoint(pt_red, 0, 19.450000000000003 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c5_dn
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = "DN" & resultsArray21(3)
                        atr.Layer = resultsArray21(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' 26.200000000000003 is 26.2 in double precision. It is the centre of the
                        ' fifth angle cell: 20.8 + 4 × 1.2 + 0.6.
                        c5_kut = PolarPoint(pt_red, 0, 26.200000000000003 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c5_kut
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = resultsArray21(2) & "°"
                        atr.Layer = resultsArray21(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' Each inlet draws three lines from pt_shema, the 0.8 shaft and two 0.2
                        ' barbs, all on the layer named by field 4.
                        c5_vrh = PolarPoint(pt_shema, CDbl(resultsArray21(1)), 0.8 * varijabla_mjerilo)
                        c5_str1 = PolarPoint(pt_shema, CDbl(resultsArray21(1)) - 0.436332313, 0.2 * varijabla_mjerilo)

                        c5_str2 = PolarPoint(pt_shema, CDbl(resultsArray21(1)) + 0.436332313, 0.2 * varijabla_mjerilo)

                        c5_tekst = PolarPoint(pt_shema, CDbl(resultsArray21(1)), 1 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c5_tekst
                        atr.Rotation = 0
                        atr.Height = 0.14 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = "c5"
                        atr.Layer = resultsArray21(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        lin = New Line(pt_shema, c5_vrh)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray21(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)


                        lin = New Line(pt_shema, c5_str1)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray21(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)

                        lin = New Line(pt_shema, c5_str2)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray21(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)
                    End If


                    ' c6 comes from ListBox8 and is the last pipe. Its mark is at 14.95, its DN at
                    ' 20.35 and its angle at 27.4, each in the last cell before its group's right
                    ' edge at 15.4, 20.8 and 28.
                    If ListBox8.Items(brojac12).ToString = "0" Then
                    Else

                        Dim resultsArray22 As String()
                        Dim c6_oznaka, c6_dn, c6_kut, c6_vrh, c6_str1, c6_str2, c6_tekst As Point3d
                        resultsArray22 = ListBox8.Items(brojac12).Split(New Char() {";"c})

                        ' 14.95 is the centre of the sixth mark cell, 14.5 to 15.4.
                        c6_oznaka = PolarPoint(pt_red, 0, 14.95 * varijabla_mjerilo)

                        If resultsArray22(0) = "0" Then

                            resultsArray22(0) = "N"

                        End If

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c6_oznaka
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = resultsArray22(0)
                        atr.Layer = resultsArray22(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' 20.35 is the centre of the sixth DN cell, 19.9 to 20.8.
                        c6_dn = PolarPoint(pt_red, 0, 20.35 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c6_dn
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = "DN" & resultsArray22(3)
                        atr.Layer = resultsArray22(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' 27.4 is the centre of the sixth angle cell, 26.8 to 28.
                        c6_kut = PolarPoint(pt_red, 0, 27.4 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c6_kut
                        atr.Rotation = 0
                        atr.Height = 0.18 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = resultsArray22(2) & "°"
                        atr.Layer = resultsArray22(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        ' With all six pipes present, a row has six shafts from one centre. Pipes
                        ' with equal field 1 values draw their arrows and labels at the same
                        ' place.
                        c6_vrh = PolarPoint(pt_shema, CDbl(resultsArray22(1)), 0.8 * varijabla_mjerilo)
                        c6_str1 = PolarPoint(pt_shema, CDbl(resultsArray22(1)) - 0.436332313, 0.2 * varijabla_mjerilo)

                        c6_str2 = PolarPoint(pt_shema, CDbl(resultsArray22(1)) + 0.436332313, 0.2 * varijabla_mjerilo)

                        c6_tekst = PolarPoint(pt_shema, CDbl(resultsArray22(1)), 1 * varijabla_mjerilo)

                        atr = New DBText()
                        atr.SetDatabaseDefaults(acCurDb)
                        atr.HorizontalMode = 1
                        atr.VerticalMode = 2
                        atr.AlignmentPoint = c6_tekst
                        atr.Rotation = 0
                        atr.Height = 0.14 * varijabla_mjerilo
                        atr.WidthFactor = 0.8
                        atr.TextString = "c6"
                        atr.Layer = resultsArray22(4)
                        blockTblRec.AppendEntity(atr)
                        lock.AddNewlyCreatedDBObject(atr, True)

                        lin = New Line(pt_shema, c6_vrh)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray22(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)


                        lin = New Line(pt_shema, c6_str1)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray22(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)

                        lin = New Line(pt_shema, c6_str2)
                        lin.SetDatabaseDefaults(acCurDb)
                        lin.Visible = True
                        lin.Layer = resultsArray22(4)
                        blockTblRec.AppendEntity(lin)
                        lock.AddNewlyCreatedDBObject(lin, True)
                    End If

                    ' This row's bottom points become the next row's top points.
                    red_gore1 = red_dolje1
                    red_gore2 = red_dolje2
                    red_gore3 = red_dolje3
                    red_gore4 = red_dolje4
                    red_gore5 = red_dolje5
                    red_gore6 = red_dolje6
                    red_gore7 = red_dolje7
                    red_gore8 = red_dolje8
                    red_gore9 = red_dolje9
                    red_gore10 = red_dolje10
                    red_gore11 = red_dolje11
                    red_gore12 = red_dolje12


                Next


                ' Page frame. The picked point is the first page's top-left corner, and each page
                ' moves 42 to the right. 42 by 29.7 has A3 landscape proportions, 420 × 297 mm at
                ' one tenth.
                ct63 = New Point3d(pt_x_1.X, pt_x_1.Y, 0)

                ' Page 3 starts at X + 84. Its inner frame and table origin ct1 then both lie at X
                ' + 86, so each page's table keeps the same place within its frame.
                ct50 = New Point3d(ct63.X + 42 * openloop2 - 42, ct63.Y, 0)

                ' The top edge is 42 long and ends where the next page's frame starts.
                ' Neighbouring pages draw their shared vertical at the same x.
                ct51 = PolarPoint(ct50, 0, 42)
                lin = New Line(ct50, ct51)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' 29.7 straight down gives the page height.
                ct52 = PolarPoint(ct50, 4.71238898, 29.7)
                ' The left edge, from the page corner down to ct52, the bottom-left corner used
                ' for the footer positions.
                lin = New Line(ct50, ct52)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' ct53 is the bottom-right corner. The bottom edge and then the right edge are
                ' drawn from it.
                ct53 = PolarPoint(ct52, 0, 42)
                lin = New Line(ct53, ct52)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)
                ' The right edge at X + 42 closes the outer frame. The next page's left edge is
                ' drawn at the same x.
                lin = New Line(ct53, ct51)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)


                ' Inner frame, 2 in from the left edge and 0.5 in from the other three: 39.5 by
                ' 28.7. The 0.5 strip below it holds the footer.
                ct54 = New Point3d(ct50.X + 2, ct50.Y - 0.5, 0)
                ' At scale 1 the table's left edge (X + 2) lies on this inner frame's left side
                ' and its top (Y - 1) sits 0.5 under the frame's top.
                ct55 = PolarPoint(ct54, 0, 39.5)
                lin = New Line(ct54, ct55)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

                ' 28.7 down from Y - 0.5 ends at Y - 29.2. That leaves the 0.5 footer strip above
                ' the outer bottom at Y - 29.7.
                ct56 = PolarPoint(ct54, 4.71238898, 28.7)
                lin = New Line(ct54, ct56)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)
                ct57 = PolarPoint(ct56, 0, 39.5)
                lin = New Line(ct57, ct56)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)
                lin = New Line(ct57, ct55)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)


                ' Footer texts are 0.2 high and bottom-aligned on the outer bottom line, so they
                ' fit in the 0.5 strip. The title is centred at 21, the page number right-aligned
                ' at 41, and the format note left-aligned at 3.
                ct58 = PolarPoint(ct52, 0, 21)

                ' Footer texts use fixed heights and offsets and are placed by AlignmentPoint like
                ' the table texts. The title at 21 is the centre of the 42-wide page.
                rr1_1 = New DBText()
                rr1_1.SetDatabaseDefaults(acCurDb)
                rr1_1.HorizontalMode = 1
                rr1_1.VerticalMode = 1
                rr1_1.AlignmentPoint = ct58
                rr1_1.Height = 0.2
                rr1_1.WidthFactor = 0.8
                rr1_1.TextString = "ElneVo - Tabelarni prikaz RO"
                blockTblRec.AppendEntity(rr1_1)
                lock.AddNewlyCreatedDBObject(rr1_1, True)


                ' 41 is 1 inside the page's right edge and 0.5 short of the inner frame's right
                ' side at 41.5, so the page number ends under it.
                ct59 = PolarPoint(ct52, 0, 41)
                rr1_2 = New DBText
                rr1_2.SetDatabaseDefaults(acCurDb)
                rr1_2.HorizontalMode = 2
                rr1_2.VerticalMode = 1
                rr1_2.AlignmentPoint = ct59
                rr1_2.Height = 0.2
                rr1_2.WidthFactor = 0.8
                ' openloop2 and openloop are Doubles holding whole numbers, so they print without
                ' decimals, for example "Stranica 2 / 3".
                rr1_2.TextString = "Stranica " & (openloop2) & " / " & (openloop)
                blockTblRec.AppendEntity(rr1_2)
                lock.AddNewlyCreatedDBObject(rr1_2, True)

                ' 3 is 1 inside the inner frame's left side at 2. The format note starts there,
                ' left-aligned.
                ct60 = PolarPoint(ct52, 0, 3)

                rr1_3 = New DBText
                rr1_3.SetDatabaseDefaults(acCurDb)
                rr1_3.HorizontalMode = 0
                rr1_3.VerticalMode = 1
                rr1_3.AlignmentPoint = ct60
                rr1_3.Height = 0.2
                rr1_3.WidthFactor = 0.8
                rr1_3.TextString = "Format A3"
                blockTblRec.AppendEntity(rr1_3)
                lock.AddNewlyCreatedDBObject(rr1_3, True)

                ' A short separator at 23.5 spans exactly the 0.5 strip, from the outer bottom
                ' line up to the inner one.
                ct61 = PolarPoint(ct52, 0, 23.5)
                ' 1.57079633 is π/2 cut to eight decimals and points straight up. The 0.5 length
                ' reaches from Y - 29.7 to Y - 29.2, the inner frame's bottom.
                ct62 = PolarPoint(ct61, 1.57079633, 0.5)
                lin = New Line(ct62, ct61)
                lin.SetDatabaseDefaults(acCurDb)
                lin.Visible = True
                blockTblRec.AppendEntity(lin)
                lock.AddNewlyCreatedDBObject(lin, True)

            Next

            ' Every page is committed in one step. An early exit, after no point is picked or on
            ' an error, leaves without committing, so no partial table is kept.
            lock.Commit()
            ' The transaction is disposed right after Commit, and End Using then disposes it as
            ' well. The entities are committed by then, so they stay in the drawing.
            lock.Dispose()
        End Using

        ' Runs after the commit. The form closes once all pages are drawn.
        Me.Close()
        Catch ex As System.Exception
            ' Only ex.Message is shown, with no type or location, for instance the framework's own
            ' text for an index outside a list.
            MsgBox(ex.Message)
            ' Me.Close also runs on the error path, so the form ends up closed whether the run
            ' draws, is cancelled or fails.
            Me.Close()
        End Try

    End Sub


End Class
