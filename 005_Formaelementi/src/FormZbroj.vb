' Draws a table of lines and centred text into the model space of the active BricsCAD drawing,
' with one row for each entry in the form's grid. Button2_Click hides the form and asks for the
' table's top-left corner. It then builds everything inside one transaction: a 16-unit-wide,
' 2-unit-tall header with four captions, followed by a 1-unit row for each grid row except the
' last. Every coordinate comes from the picked point by chained PolarPoint steps, each scaled by
' scalefactor. Nothing reaches the drawing unless the prompt returns OK and the final Commit runs.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.GraphicsInterface
Imports Teigha.Runtime
Imports Teigha.GraphicsSystem
Imports System.Math

Public Class FormZbroj
    ''' <summary>
    ''' Only hides the form, so the instance and whatever was typed into DataGridView1 stay as they
    ''' were for the next time the form is shown.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Reads up to the first four cells of each grid row into text entities, laid out under the
    ''' header. If any step throws before Commit, the Using block disposes the uncommitted
    ''' transaction and the drawing gets none of the table.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        'Dohvat dokumenta
        Dim acDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim docDB As Database = acDoc.Database

        Dim gornja_lijeva_tocka As Point3d
        ' Every length and text height below is multiplied by this value, so changing it scales
        ' the whole table uniformly. For example, 2 would make the header 32 by 4 units and each
        ' row 2 units tall.
        Dim scalefactor As Integer = 1

        ' The form is hidden before the point prompt and stays hidden whether the pick succeeds or
        ' is cancelled, because nothing in this method shows it again.
        Me.Hide()
        Using tr As Transaction = docDB.TransactionManager.StartTransaction()
            Dim bt As BlockTable
            bt = tr.GetObject(docDB.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord
            ' Model space is opened for write because every line and text entity below is appended
            ' to it through this record.
            btr = tr.GetObject(bt(BlockTableRecord.ModelSpace),
                            OpenMode.ForWrite)
            Dim ent As Teigha.DatabaseServices.Entity
            Dim txt As DBText
            Dim i As Integer

            'Pitam korisnika za geo, lijevu tocku tablice
            Dim ppo As New PromptPointOptions("")
            ppo.Message = vbLf & "Oznacite gornju lijevu tocku tablice (ili pritisnite ESC za izlaz): "
            Dim ppr As PromptPointResult = acDoc.Editor.GetPoint(ppo)
            gornja_lijeva_tocka = ppr.Value

            ' Drops the picked point's elevation, so the whole table lies in the Z = 0 plane
            ' whatever height the pick was made at.
            Dim p1 As New Point3d(gornja_lijeva_tocka.X, gornja_lijeva_tocka.Y, 0)

            ' Without a point the transaction is discarded before anything is appended, so the
            ' drawing stays unchanged.
            If ppr.Status <> PromptStatus.OK Then
                tr.Dispose()
                Exit Sub
            End If

            Dim p1_1 As Point3d
            Dim p2 As Point3d
            Dim p3 As Point3d
            Dim p4 As Point3d
            Dim p5 As Point3d
            Dim p6 As Point3d
            Dim p3_1 As Point3d
            Dim p4_1 As Point3d

            ' The top edge is built from four 4-unit segments, from x+0 to x+16 relative to the
            ' picked point. Each segment starts where the previous one ended.
            p1_1 = PolarPoint(p1, 0, 4 * scalefactor)
            ent = New Teigha.DatabaseServices.Line(p1, p1_1)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            ' AppendEntity puts the line into model space, and AddNewlyCreatedDBObject registers
            ' it with the transaction so that Commit keeps it. Every entity in this method goes
            ' through this same pair in this order.
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)

            p2 = PolarPoint(p1_1, 0, 4 * scalefactor)
            ent = New Teigha.DatabaseServices.Line(p1_1, p2)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)

            p3 = PolarPoint(p2, 0, 4 * scalefactor)
            ent = New Teigha.DatabaseServices.Line(p2, p3)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)

            p4 = PolarPoint(p3, 0, 4 * scalefactor)
            ent = New Teigha.DatabaseServices.Line(p3, p4)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)

            p5 = PolarPoint(p4, 0, 4 * scalefactor)

            p6 = PolarPoint(p5, 0, 4 * scalefactor)

            ' KUT270 is 3π/2, which points down when angles are in radians from +X, and 0
            ' points right. The header row is 2 units tall, with verticals at x = 0, 4, 8, 12 and
            ' 16 from the picked point.
            p3_1 = PolarPoint(p1, KUT270, 2 * scalefactor)
            ent = New Teigha.DatabaseServices.Line(p1, p3_1)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)

            p4_1 = PolarPoint(p1_1, KUT270, 2 * scalefactor)
            ent = New Teigha.DatabaseServices.Line(p1_1, p4_1)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)

            Dim p5_1 As Point3d
            Dim p5_2 As Point3d

            p5_1 = PolarPoint(p2, KUT270, 2 * scalefactor)
            ent = New Teigha.DatabaseServices.Line(p2, p5_1)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)

            p5_2 = PolarPoint(p3, KUT270, 2 * scalefactor)
            ent = New Teigha.DatabaseServices.Line(p3, p5_2)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)

            Dim p6_1 As Point3d
            Dim p6_2 As Point3d
            Dim p7_1 As Point3d

            p6_1 = PolarPoint(p4, KUT270, 2 * scalefactor)
            ent = New Teigha.DatabaseServices.Line(p4, p6_1)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)

            p6_2 = PolarPoint(p5, KUT270, 2 * scalefactor)

            p7_1 = PolarPoint(p6, KUT270, 2 * scalefactor)

            ' Closes the header with a bottom edge at y-2, running through the lower ends of the
            ' five verticals from x+0 to x+16.
            ent = New Teigha.DatabaseServices.Line(p3_1, p4_1)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)
            ent = New Teigha.DatabaseServices.Line(p4_1, p5_1)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)
            ent = New Teigha.DatabaseServices.Line(p5_1, p5_2)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)
            ent = New Teigha.DatabaseServices.Line(p5_2, p6_1)
            ent.SetDatabaseDefaults(docDB)
            ent.Visible = True
            btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)

            Dim p1_nap As Point3d
            Dim p2_nap As Point3d
            Dim p3_nap As Point3d
            Dim p4_nap As Point3d
            Dim p5_nap As Point3d
            Dim p6_nap As Point3d
            Dim p7_nap As Point3d

            ' Caption anchors sit 1 unit down, in the vertical middle of the header, and 2 units
            ' right of each column's left edge. For a pick at (10, 50), the captions centre at
            ' (12, 49), (16, 49), (20, 49) and (24, 49).
            p1_nap = PolarPoint(p1, KUT270, 1 * scalefactor)
            p2_nap = PolarPoint(p1_nap, 0, 2 * scalefactor)
            p3_nap = PolarPoint(p2_nap, 0, 4 * scalefactor)
            p4_nap = PolarPoint(p3_nap, 0, 4 * scalefactor)
            p5_nap = PolarPoint(p4_nap, 0, 4 * scalefactor)
            p6_nap = PolarPoint(p5_nap, 0, 4 * scalefactor)
            p7_nap = PolarPoint(p6_nap, 0, 4 * scalefactor)

            'Ispisujemo NAZIVE stupaca tablice
            txt = New Teigha.DatabaseServices.DBText()
            txt.SetDatabaseDefaults(docDB)
            ' With centre and middle alignment, AlignmentPoint rather than Position places the
            ' text, so each caption is centred on its anchor both ways.
            txt.HorizontalMode = TextHorizontalMode.TextCenter
            txt.VerticalMode = TextVerticalMode.TextVerticalMid
            txt.AlignmentPoint = p2_nap
            txt.Rotation = 0
            txt.Height = 0.25 * scalefactor
            txt.WidthFactor = 0.8
            txt.TextString = "NAZIV OBJEKTA"
            btr.AppendEntity(txt)
            tr.AddNewlyCreatedDBObject(txt, True)
            txt = New Teigha.DatabaseServices.DBText()
            txt.SetDatabaseDefaults(docDB)
            txt.HorizontalMode = TextHorizontalMode.TextCenter
            txt.VerticalMode = TextVerticalMode.TextVerticalMid
            txt.AlignmentPoint = p3_nap
            txt.Rotation = 0
            txt.Height = 0.25 * scalefactor
            txt.WidthFactor = 0.8
            txt.TextString = "PROFIL"
            btr.AppendEntity(txt)
            tr.AddNewlyCreatedDBObject(txt, True)
            txt = New Teigha.DatabaseServices.DBText()
            txt.SetDatabaseDefaults(docDB)
            txt.HorizontalMode = TextHorizontalMode.TextCenter
            txt.VerticalMode = TextVerticalMode.TextVerticalMid
            txt.AlignmentPoint = p4_nap
            txt.Rotation = 0
            txt.Height = 0.25 * scalefactor
            txt.WidthFactor = 0.8
            txt.TextString = "TLAK (bar)"
            btr.AppendEntity(txt)
            tr.AddNewlyCreatedDBObject(txt, True)
            txt = New Teigha.DatabaseServices.DBText()
            txt.SetDatabaseDefaults(docDB)
            txt.HorizontalMode = TextHorizontalMode.TextCenter
            txt.VerticalMode = TextVerticalMode.TextVerticalMid
            txt.AlignmentPoint = p5_nap
            txt.Rotation = 0
            txt.Height = 0.25 * scalefactor
            txt.WidthFactor = 0.8
            txt.TextString = "KOMADA"
            btr.AppendEntity(txt)
            tr.AddNewlyCreatedDBObject(txt, True)

            'Crtamo vertikalne linije tablice
            Dim temp_p1 As Point3d = p3_1
            Dim temp_p2 As Point3d = p4_1
            Dim temp_p3 As Point3d = p5_1
            Dim temp_p4 As Point3d = p5_2
            Dim temp_p5 As Point3d = p6_1
            Dim temp_p6 As Point3d = p6_2
            Dim temp_p7 As Point3d = p7_1

            ' Runs RowCount - 1 times, so the grid's last row is never drawn. With RowCount 3,
            ' rows 0 and 1 become table rows, and with RowCount 0 or 1 the loop does not run and
            ' only the header is drawn.
            For i = 0 To (DataGridView1.RowCount - 2) Step 1
                Dim p1_2 As Point3d
                Dim p2_2 As Point3d
                Dim p3_2 As Point3d
                Dim p4_2 As Point3d
                Dim p5_2_1 As Point3d
                Dim p6_2_1 As Point3d
                Dim p7_2_1 As Point3d

                ' Every corner of the new row is the matching corner of the row above moved 1 unit
                ' straight down, so rows are 1 unit tall and stack without gaps.
                p1_2 = PolarPoint(temp_p1, KUT270, 1 * scalefactor)
                p2_2 = PolarPoint(temp_p2, KUT270, 1 * scalefactor)
                p3_2 = PolarPoint(temp_p3, KUT270, 1 * scalefactor)
                p4_2 = PolarPoint(temp_p4, KUT270, 1 * scalefactor)
                p5_2_1 = PolarPoint(temp_p5, KUT270, 1 * scalefactor)
                p6_2_1 = PolarPoint(temp_p6, KUT270, 1 * scalefactor)
                p7_2_1 = PolarPoint(temp_p7, KUT270, 1 * scalefactor)

                ' Each row adds only its left side, its verticals and its bottom edge at x = 0, 4,
                ' 8, 12 and 16, because its top edge is the bottom of the row above or of the
                ' header.
                ent = New Teigha.DatabaseServices.Line(temp_p1, p1_2)
                ent.SetDatabaseDefaults(docDB)
                ent.Visible = True
                btr.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
                ent = New Teigha.DatabaseServices.Line(p1_2, p2_2)
                ent.SetDatabaseDefaults(docDB)
                ent.Visible = True
                btr.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)

                ent = New Teigha.DatabaseServices.Line(temp_p2, p2_2)
                ent.SetDatabaseDefaults(docDB)
                ent.Visible = True
                btr.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
                ent = New Teigha.DatabaseServices.Line(p2_2, p3_2)
                ent.SetDatabaseDefaults(docDB)
                ent.Visible = True
                btr.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
                ent = New Teigha.DatabaseServices.Line(temp_p3, p3_2)
                ent.SetDatabaseDefaults(docDB)
                ent.Visible = True
                btr.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
                ent = New Teigha.DatabaseServices.Line(p3_2, p4_2)
                ent.SetDatabaseDefaults(docDB)
                ent.Visible = True
                btr.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)

                ent = New Teigha.DatabaseServices.Line(temp_p4, p4_2)
                ent.SetDatabaseDefaults(docDB)
                ent.Visible = True
                btr.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
                ent = New Teigha.DatabaseServices.Line(p4_2, p5_2_1)
                ent.SetDatabaseDefaults(docDB)
                ent.Visible = True
                btr.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
                ent = New Teigha.DatabaseServices.Line(temp_p5, p5_2_1)
                ent.SetDatabaseDefaults(docDB)
                ent.Visible = True
                btr.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)

                'Varijable vrijednosti koje upisujemo u tablicu pri crtanju
                Dim naziv_p As Point3d = PolarPoint(temp_p1, KUT270, 0.5 * scalefactor)
                Dim naziv_p_center As Point3d = PolarPoint(naziv_p, 0, 2 * scalefactor)

                'Ispisuje u tablicu i naziv u tablici
                txt = New Teigha.DatabaseServices.DBText()
                txt.SetDatabaseDefaults(docDB)
                txt.HorizontalMode = TextHorizontalMode.TextCenter
                txt.VerticalMode = TextVerticalMode.TextVerticalMid
                txt.AlignmentPoint = naziv_p_center
                txt.Rotation = 0
                txt.Height = 0.2 * scalefactor
                txt.WidthFactor = 0.8
                ' An empty cell leaves Value as Nothing, and it is written as empty text.
                ' Cells(0) to Cells(3) follow the grid's column order, so reordering
                ' the columns changes what lands under each header.
                txt.TextString = Convert.ToString(DataGridView1.Rows(i).Cells(0).Value)
                btr.AppendEntity(txt)
                tr.AddNewlyCreatedDBObject(txt, True)

                ' Each following value is centred 4 units further right, so the four values land
                ' at x+2, x+6, x+10 and x+14, under the header captions above them.
                Dim profil_p As Point3d = PolarPoint(naziv_p_center, 0, 4 * scalefactor)
                txt = New Teigha.DatabaseServices.DBText()
                txt.SetDatabaseDefaults(docDB)
                txt.HorizontalMode = TextHorizontalMode.TextCenter
                txt.VerticalMode = TextVerticalMode.TextVerticalMid
                txt.AlignmentPoint = profil_p
                txt.Rotation = 0
                txt.Height = 0.2 * scalefactor
                txt.WidthFactor = 0.8
                txt.TextString = Convert.ToString(DataGridView1.Rows(i).Cells(1).Value)
                btr.AppendEntity(txt)
                tr.AddNewlyCreatedDBObject(txt, True)

                Dim tlak_p As Point3d = PolarPoint(profil_p, 0, 4 * scalefactor)
                txt = New Teigha.DatabaseServices.DBText()
                txt.SetDatabaseDefaults(docDB)
                txt.HorizontalMode = TextHorizontalMode.TextCenter
                txt.VerticalMode = TextVerticalMode.TextVerticalMid
                txt.AlignmentPoint = tlak_p
                txt.Rotation = 0
                txt.Height = 0.2 * scalefactor
                txt.WidthFactor = 0.8
                txt.TextString = Convert.ToString(DataGridView1.Rows(i).Cells(2).Value)
                btr.AppendEntity(txt)
                tr.AddNewlyCreatedDBObject(txt, True)

                Dim komada_p As Point3d = PolarPoint(tlak_p, 0, 4 * scalefactor)
                txt = New Teigha.DatabaseServices.DBText()
                txt.SetDatabaseDefaults(docDB)
                txt.HorizontalMode = TextHorizontalMode.TextCenter
                txt.VerticalMode = TextVerticalMode.TextVerticalMid
                txt.AlignmentPoint = komada_p
                txt.Rotation = 0
                txt.Height = 0.2 * scalefactor
                txt.WidthFactor = 0.8
                txt.TextString = Convert.ToString(DataGridView1.Rows(i).Cells(3).Value)
                btr.AppendEntity(txt)
                tr.AddNewlyCreatedDBObject(txt, True)

                'Zamjenjuje tocke radi crtanja tablice u petlji
                temp_p1 = p1_2
                temp_p2 = p2_2
                temp_p3 = p3_2
                temp_p4 = p4_2
                temp_p5 = p5_2_1
                temp_p6 = p6_2_1
                temp_p7 = p7_2_1
            Next i

            'Nakon crtanja završavaš
            tr.Commit()
            tr.Dispose()
        End Using
    End Sub
End Class
