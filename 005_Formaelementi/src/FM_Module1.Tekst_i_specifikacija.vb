#Region "Imports"

Imports Teigha
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Teigha.BoundaryRepresentation
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Bricscad.ApplicationServices
Imports Bricscad.Runtime
Imports Bricscad.Windows
Imports Bricscad.EditorInput
Imports System.Math
Imports System.Data.OleDb

Imports DB = Teigha.DatabaseServices
Imports BO = Bricscad.ApplicationServices
Imports Bricscad.BoundaryRepresentation
Imports System.Drawing.Drawing2D
Imports Bricscad.Publishing
Imports Form = System.Windows.Forms.Form
#End Region

Partial Module FM_Module1

#Region "Tekst-Postavke"

    ''' <summary>
    ''' Runs in two transactions. The first one reads the picked block's XData and, unless field 4
    ''' equals "NOVI", draws the leader segment from the block's insertion point to a first picked
    ''' point. The second one asks for the label point, draws the second segment, and adds the text.
    ''' idx carries the outcome across: it becomes 1 only after the first stage finishes without
    ''' leaving the method, so the second stage never runs after a cancelled or invalid pick.
    ''' </summary>
    Sub ispis_teksta2()
        Dim idx As Integer = 0
        Dim kontola1, oznaka, posebna_oznaka, vrsta1, postav_priklj, priklj1, visina_hd, puni_pr, promjer, luk, dulj_ek As String
        Dim p1_, p2_ As Point3d
        kontola1 = ""
        oznaka = ""
        posebna_oznaka = ""
        vrsta1 = ""
        postav_priklj = ""
        priklj1 = ""
        visina_hd = ""
        puni_pr = ""
        promjer = ""
        luk = ""
        dulj_ek = ""

        Dim thisDrawing As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = thisDrawing.Database
        Dim pPtRes As Bricscad.EditorInput.PromptEntityResult
        Dim peo As New Bricscad.EditorInput.PromptEntityOptions(vbLf & "Oznacite objekat sheme:")
        Dim ed As Editor = thisDrawing.Editor
        peo.SetRejectMessage(vbLf & "Niste oznacili dobar objekat:" & vbCrLf)
        ' The second argument also admits classes derived from BlockReference, so the TypeOf check
        ' further down can only fail if the selected entity changes.
        peo.AddAllowedClass(GetType(DB.BlockReference), True)
        '
        pPtRes = thisDrawing.Editor.GetEntity(peo)
        Select Case pPtRes.Status
            Case PromptStatus.OK
                Using tr As Transaction = acCurDb.TransactionManager.StartTransaction()
                    Dim ent As Entity = pPtRes.ObjectId.GetObject(DB.OpenMode.ForRead)
                    If TypeOf (ent) Is BlockReference Then
                        Dim br As DB.BlockReference = ent
                        '
                        Dim pozicija_bloka As Point3d = br.Position
                        Dim rat As DB.RegAppTable
                        rat = tr.GetObject(acCurDb.RegAppTableId, DB.OpenMode.ForRead)
                        ' The application name is registered before reading so that later XData
                        ' work against "VcadShema" has a table entry. That registration only
                        ' persists if this transaction is committed further down.
                        If Not rat.Has("VcadShema") Then
                            rat.UpgradeOpen()
                            Dim ratr As New DB.RegAppTableRecord
                            ratr.Name = "VcadShema"
                            rat.Add(ratr)
                            tr.AddNewlyCreatedDBObject(ratr, True)
                        End If
                        Dim objekt_ReadEnt As ResultBuffer = ent.GetXDataForApplication("VcadShema")
                        ' Blocks without XData under this name end the command silently and
                        ' nothing is drawn. Disposing the transaction without committing also
                        ' discards any registration just added.
                        If objekt_ReadEnt Is Nothing Then
                            rat.Dispose()
                            tr.Dispose()
                            Exit Sub
                        End If

                        Dim brow As Integer = 0
                        Dim xdata_sheme As ResultBuffer
                        xdata_sheme = br.GetXDataForApplication("VcadShema")
                        Dim tv As DB.TypedValue
                        ' In an XData buffer the first value is the application name, and
                        ' positions 1 to 10 hold the fields in a fixed order. Fields past position
                        ' 10 are ignored. Fields that are absent keep their empty defaults. The
                        ' label's name, profile and pressure are positions 1 to 3, where the
                        ' element routines write them.
                        For Each tv In xdata_sheme
                            ' Position 0 is checked against "VcadShema" below. The label text uses
                            ' priklj1 from position 1, visina_hd from position 2 and puni_pr from
                            ' position 3. postav_priklj comes from position 4 and chooses between
                            ' the leader and no-leader layouts.
                            If (brow = 0) Then
                                kontola1 = tv.Value.ToString
                            End If
                            If (brow = 1) Then
                                oznaka = tv.Value.ToString
                            End If
                            If (brow = 2) Then
                                posebna_oznaka = tv.Value.ToString
                            End If
                            If (brow = 3) Then
                                vrsta1 = tv.Value.ToString
                            End If
                            If (brow = 4) Then
                                postav_priklj = tv.Value.ToString
                            End If
                            If (brow = 1) Then
                                priklj1 = tv.Value.ToString
                            End If
                            If (brow = 2) Then
                                visina_hd = tv.Value.ToString
                            End If
                            If (brow = 3) Then
                                puni_pr = tv.Value.ToString
                            End If
                            If (brow = 8) Then
                                promjer = tv.Value.ToString
                            End If
                            If (brow = 9) Then
                                luk = tv.Value.ToString
                            End If
                            If (brow = 10) Then
                                dulj_ek = tv.Value.ToString
                            End If
                            brow += 1
                        Next

                        ' A buffer whose first value is not the application name is treated as
                        ' foreign data, and the command ends without drawing anything.
                        If Not (kontola1 = "VcadShema") Then
                            tr.Dispose()
                            Exit Sub
                        End If

                        ' The prompt rubber-bands from the block's insertion point. The picked
                        ' point is flattened to Z = 0 before being stored in p1_, so both leader
                        ' segments lie in the XY plane.
                        If Not postav_priklj = "NOVI" Then
                            Dim ppr_1 As New Bricscad.EditorInput.PromptPointOptions("")
                            ppr_1.Message = vbLf & "Oznacite prvu tocku: "
                            ppr_1.UseBasePoint = True
                            ppr_1.BasePoint = pozicija_bloka
                            Dim prez As Bricscad.EditorInput.PromptPointResult = thisDrawing.Editor.GetPoint(ppr_1)
                            p2_ = prez.Value
                            p1_ = New Point3d(p2_.X, p2_.Y, 0)
                            ' Cancelling here leaves the Using block without a commit, so nothing
                            ' from this stage is kept.
                            If prez.Status <> PromptStatus.OK Then
                                Exit Sub
                            End If
                        End If

                        ' Reaching this line means the block was valid and any first point was
                        ' accepted. This is the only place that enables the second stage.
                        idx = 1

                        If Not postav_priklj = "NOVI" Then
                            Dim btbl As DB.BlockTable
                            btbl = tr.GetObject(acCurDb.BlockTableId, DB.OpenMode.ForWrite)
                            Dim btbtr As DB.BlockTableRecord
                            btbtr = tr.GetObject(btbl(DB.BlockTableRecord.ModelSpace), DB.OpenMode.ForWrite)
                            Dim ten_linija As New DB.Line(pozicija_bloka, p1_)
                            ten_linija.SetDatabaseDefaults(acCurDb)
                            ten_linija.Visible = True
                            btbtr.AppendEntity(ten_linija)
                            tr.AddNewlyCreatedDBObject(ten_linija, True)
                        End If
                        ' The first leader segment is committed at this point. A later cancel of
                        ' the second prompt therefore leaves this segment in the drawing without
                        ' any text.
                        tr.Commit()
                        tr.Dispose()
                    End If
                End Using
            Case PromptStatus.Cancel
                Exit Select
            Case PromptStatus.Error
                Exit Select
        End Select
        If (idx = 1) Then
            Using tr As Transaction = acCurDb.TransactionManager.StartTransaction()
                '
                Dim btbl As DB.BlockTable
                btbl = tr.GetObject(acCurDb.BlockTableId, DB.OpenMode.ForWrite)
                Dim btbtr As DB.BlockTableRecord
                btbtr = tr.GetObject(btbl(DB.BlockTableRecord.ModelSpace), DB.OpenMode.ForWrite)
                Dim ppr_2 As New Bricscad.EditorInput.PromptPointOptions("")
                ppr_2.Message = vbLf & "Oznacite drugu tocku: "
                ' In the "NOVI" layout there is no base point, p1_ keeps its default value, no
                ' line is drawn, and the label is placed horizontally at the picked point.
                If Not postav_priklj = "NOVI" Then
                    ppr_2.UseBasePoint = True
                    ppr_2.BasePoint = p1_
                End If
                Dim prez As Bricscad.EditorInput.PromptPointResult = thisDrawing.Editor.GetPoint(ppr_2)
                Dim p2_2 As Point3d = prez.Value
                Dim p1_2 As New Point3d(p2_.X, p2_.Y, 0)
                ' Leaving here discards only this second transaction, so the first segment
                ' committed earlier remains.
                If prez.Status <> PromptStatus.OK Then
                    Exit Sub
                End If
                If Not postav_priklj = "NOVI" Then
                    Dim ten_linija As New DB.Line(p1_, p2_2)
                    ten_linija.SetDatabaseDefaults(acCurDb)
                    ten_linija.Visible = True
                    btbtr.AppendEntity(ten_linija)
                    tr.AddNewlyCreatedDBObject(ten_linija, True)
                End If

                Dim tekst_kut As Double = 0
                ' The text angle is the direction from the first point to the label point.
                ' Vector2d.Angle measures it counter-clockwise from +X within one full turn, so it
                ' is never negative.
                If Not postav_priklj = "NOVI" Then
                    Dim p1__ As New Geometry.Point2d(p2_2.X, p2_2.Y)
                    Dim p2__ As New Geometry.Point2d(p1_.X, p1_.Y)
                    Dim vctr As Geometry.Vector2d = p2__.GetVectorTo(p1__)
                    tekst_kut = vctr.Angle
                End If
                Dim st_Tocka As String = "lijeva"
                Dim kut_rotacije As Double = tekst_kut
                Dim str_textOznake As String = priklj1
                ' The four ranges keep the text readable. For directions between KUT0 and KUT90,
                ' or above KUT270, the text is left-aligned at the label point along the leader.
                ' For directions above KUT90 up to KUT270, it is turned by an extra KUT180 and
                ' right-aligned instead, so it still ends at the label point and extends away from
                ' the leader.
                If (tekst_kut >= (KUT0) And tekst_kut <= (KUT90)) Then
                    st_Tocka = "lijeva"
                    kut_rotacije = tekst_kut
                End If
                If (tekst_kut > (KUT90) And tekst_kut <= (KUT180)) Then
                    st_Tocka = "desna"
                    kut_rotacije = tekst_kut + (KUT180)
                End If
                If (tekst_kut > (KUT180) And tekst_kut <= (KUT270)) Then
                    st_Tocka = "desna"
                    kut_rotacije = tekst_kut + (KUT180)
                End If
                If (tekst_kut > (KUT270) And tekst_kut < ((KUT270 + KUT90))) Then
                    st_Tocka = "lijeva"
                    kut_rotacije = tekst_kut
                End If
                ' The label content depends on int_Ispis_Teksta. For example, priklj1 "P1",
                ' visina_hd "12.5" and puni_pr "6" give "P1" for mode 0, "P1 12.5" for mode 1,
                ' "P1, 6 bara" for mode 2 and "P1 12.5, 6 bara" for mode 3. Any other value leaves
                ' the plain priklj1 set above.
                If (int_Ispis_Teksta = 0) Then
                    str_textOznake = priklj1
                End If
                If (int_Ispis_Teksta = 1) Then
                    str_textOznake = priklj1 & " " & visina_hd
                End If
                If (int_Ispis_Teksta = 2) Then
                    str_textOznake = priklj1 & ", " & puni_pr & " bara"
                End If
                If (int_Ispis_Teksta = 3) Then
                    str_textOznake = priklj1 & " " & visina_hd & ", " & puni_pr & " bara"
                End If
                Dim tekst_ As DBText = New DBText
                tekst_.SetDatabaseDefaults(acCurDb)


                ' Both modes centre the text vertically, so the leader end lines up with the
                ' middle of the text height.
                If st_Tocka = "lijeva" Then
                    tekst_.HorizontalMode = TextHorizontalMode.TextLeft
                    tekst_.VerticalMode = TextVerticalMode.TextVerticalMid
                Else
                    tekst_.HorizontalMode = TextHorizontalMode.TextRight
                    tekst_.VerticalMode = TextVerticalMode.TextVerticalMid
                End If
                ' With a non-default justification, DBText is positioned through AlignmentPoint,
                ' so the label point becomes the anchor at the leader's end.
                tekst_.AlignmentPoint = p2_2
                tekst_.Rotation = kut_rotacije

                ' The height scales linearly with the module setting. For example,
                ' dbl_Vel_Ispis_Teksta = 10 gives a height of 1.8, drawn at 80% width.
                tekst_.Height = 0.18 * dbl_Vel_Ispis_Teksta
                tekst_.WidthFactor = 0.8
                tekst_.TextString = str_textOznake

                btbtr.AppendEntity(tekst_)
                tr.AddNewlyCreatedDBObject(tekst_, True)
                tr.Commit()
                tr.Dispose()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Shows a new Form_OBJEKT through the host application's modal dialog call, which blocks the
    ''' command until the form closes.
    ''' </summary>
    Sub kreiraj_objekt()
        Dim tst As New Form_OBJEKT
        Application.ShowModalDialog(tst)
    End Sub
    ''' <summary>
    ''' Shows a new F_elem1 modally in the same way.
    ''' </summary>
    Sub tekst_postavke()
        Dim tst As New F_elem1
        Application.ShowModalDialog(tst)
    End Sub
#End Region

#Region "Specifikacija-cvorista"
    ''' <summary>
    ''' Builds a digit string from the current day, month, year, hour, minute, second and
    ''' millisecond, in that order.
    ''' </summary>
    Function Timedate() As String
        Dim giorno, mese, anno, ore, minuti, secondi, millisecondi As Object
        Dim data_corrente As String
        giorno = System.DateTime.Now.Day.ToString
        mese = System.DateTime.Now.Month.ToString
        anno = System.DateTime.Now.Year.ToString
        ore = System.DateTime.Now.Hour.ToString
        minuti = System.DateTime.Now.Minute.ToString
        secondi = System.DateTime.Now.Second.ToString
        millisecondi = System.DateTime.Now.Millisecond.ToString

        ' The parts are joined without padding or separators, so their boundaries can't be
        ' recovered. For example, day 1 with month 12 and day 11 with month 2 both start with
        ' "112".
        data_corrente = giorno & mese & anno & ore & minuti & secondi & millisecondi

        Return data_corrente
    End Function

    ''' <summary>
    ''' Rebuilds the frm_zbroj grid from a user selection of scheme blocks. Columns 0 to 2 hold
    ''' XData positions 1 to 3, and column 3 holds the number of blocks sharing those three values.
    ''' The grid is then shown modally.
    ''' </summary>
    Sub specifikacija_cvor()

        Dim oznaka_priklj As String = "0"
        Dim prom_cijevi As String
        Dim kosina As String = "0"
        Dim visina_hid As String = "0"
        Dim d1_tlak As String = "0"
        Dim d2_vacuum As String = "0"
        Dim v3_neispravno As String = "0"
        Dim d4_suvisna As String = "0"
        Dim materijal As String = "0"
        Dim prom_cijevi_ZB As String = "0"


        prom_cijevi = "0"

        ' Clearing first makes the row index brsp, which starts at 0, match the rows this run
        ' appends.
        frm_zbroj.DataGridView1.Rows.Clear()

        Dim thisDrawing As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = thisDrawing.Database

        'prihvat predmeta
        Dim filterCAO_preds(1) As DB.TypedValue
        ' The filter keeps only block inserts that carry XData registered under "VcadShema". Every
        ' entity in the result is therefore a block reference with such a buffer.
        filterCAO_preds(0) = New DB.TypedValue(DxfCode.Start, "INSERT")
        filterCAO_preds(1) = New DB.TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema")


        Dim SIZfilter As SelectionFilter = New SelectionFilter(filterCAO_preds)
        Dim selectionk As PromptSelectionResult = thisDrawing.Editor.GetSelection(SIZfilter)
        '
        If selectionk.Status <> PromptStatus.OK Then
            Exit Sub
        End If
        '
        Using tr As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim acSSet As SelectionSet = selectionk.Value
            Dim array_elementa(acSSet.Count) As String
            Dim array_tocke(acSSet.Count) As String
            Dim array_blok_ubac(acSSet.Count) As String
            Dim array_guhanje(acSSet.Count) As String
            Dim SelObjIdsColl1 As New ObjectIdCollection
            SelObjIdsColl1 = New ObjectIdCollection(acSSet.GetObjectIds())
            ' Iterate through the gathered object IDs      
            Dim id As ObjectId
            Dim idx As Integer = 0
            Dim brsp As Integer = 0
            For Each id In SelObjIdsColl1
                Dim ent As Entity = tr.GetObject(id, DB.OpenMode.ForRead)
                If TypeOf (ent) Is BlockReference Then
                    Dim br As DB.BlockReference = ent
                    '
                    Dim rat As DB.RegAppTable
                    rat = tr.GetObject(acCurDb.RegAppTableId, DB.OpenMode.ForRead)
                    If Not rat.Has("VcadShema") Then
                        rat.UpgradeOpen()
                        Dim ratr As New DB.RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If
                    Dim brow As Integer = 0
                    Dim xdata_sheme As ResultBuffer
                    xdata_sheme = br.GetXDataForApplication("VcadShema")
                    Dim tv As DB.TypedValue
                    ' Only positions 1 to 3 end up in the grid. Positions 4 to 10 are read and
                    ' normalised but never shown.
                    For Each tv In xdata_sheme
                        If (brow = 1) Then
                            oznaka_priklj = tv.Value.ToString
                        End If
                        If (brow = 2) Then
                            prom_cijevi = tv.Value.ToString
                        End If
                        If (brow = 3) Then
                            kosina = tv.Value.ToString
                        End If
                        If (brow = 4) Then
                            visina_hid = tv.Value.ToString
                        End If
                        If (brow = 5) Then
                            d1_tlak = tv.Value.ToString
                        End If
                        If (brow = 6) Then
                            d2_vacuum = tv.Value.ToString
                        End If
                        If (brow = 7) Then
                            v3_neispravno = tv.Value.ToString
                        End If
                        If (brow = 8) Then
                            d4_suvisna = tv.Value.ToString
                        End If
                        If (brow = 9) Then
                            materijal = tv.Value.ToString
                        End If
                        If (brow = 10) Then
                            prom_cijevi_ZB = tv.Value.ToString
                        End If
                        brow += 1
                    Next
                    ' Formatting 0.6 with the current culture exposes its decimal separator as the
                    ' second character. Every field is then rewritten to use it, so "2,5" becomes
                    ' "2.5" under a point-separator culture. This makes blocks that stored the
                    ' same number with different separators compare equal when grouped below.
                    Dim probni_broj As Double = 0.6
                    If (Mid(probni_broj.ToString, 2, 1) = ".") Then
                        oznaka_priklj = oznaka_priklj.Replace(",", ".")
                        prom_cijevi = prom_cijevi.Replace(",", ".")
                        kosina = kosina.Replace(",", ".")
                        visina_hid = visina_hid.Replace(",", ".")
                        d1_tlak = d1_tlak.Replace(",", ".")
                        d2_vacuum = d2_vacuum.Replace(",", ".")
                        v3_neispravno = v3_neispravno.Replace(",", ".")
                        d4_suvisna = d4_suvisna.Replace(",", ".")
                        materijal = materijal.Replace(",", ".")
                        prom_cijevi_ZB = prom_cijevi_ZB.Replace(",", ".")
                    End If
                    If (Mid(probni_broj.ToString, 2, 1) = ",") Then
                        oznaka_priklj = oznaka_priklj.Replace(".", ",")
                        prom_cijevi = prom_cijevi.Replace(".", ",")
                        kosina = kosina.Replace(".", ",")
                        visina_hid = visina_hid.Replace(".", ",")
                        d1_tlak = d1_tlak.Replace(".", ",")
                        d2_vacuum = d2_vacuum.Replace(".", ",")
                        v3_neispravno = v3_neispravno.Replace(".", ",")
                        d4_suvisna = d4_suvisna.Replace(".", ",")
                        materijal = materijal.Replace(".", ",")
                        prom_cijevi_ZB = prom_cijevi_ZB.Replace(".", ",")
                    End If

                    ' The first selected entity always starts a new row with count "1".
                    If (idx = 0) Then
                        frm_zbroj.DataGridView1.Rows.Add()
                        frm_zbroj.DataGridView1.Rows(brsp).Cells(0).Value = oznaka_priklj
                        frm_zbroj.DataGridView1.Rows(brsp).Cells(1).Value = prom_cijevi
                        frm_zbroj.DataGridView1.Rows(brsp).Cells(2).Value = kosina
                        frm_zbroj.DataGridView1.Rows(brsp).Cells(3).Value = "1"
                        brsp += 1
                    Else
                        Dim broj_jednakih As Integer = 0
                        ' The scan compares the three key cells with the current values. The first
                        ' matching row has its count raised, and the jump skips the add-row
                        ' branch.
                        For ii As Integer = 0 To (frm_zbroj.DataGridView1.RowCount - 1) Step 1
                            If frm_zbroj.DataGridView1.Rows(ii).Cells(0).Value = oznaka_priklj And
                               frm_zbroj.DataGridView1.Rows(ii).Cells(1).Value = prom_cijevi And
                               frm_zbroj.DataGridView1.Rows(ii).Cells(2).Value = kosina Then
                                ' The count starts as the string "1". VB's late-bound addition
                                ' converts it, so the cell becomes the number 2, then 3, and so
                                ' on. For example, three blocks keyed P1/110/0.5 and one keyed
                                ' P2/110/0.5 give two rows, with counts 3 and 1.
                                frm_zbroj.DataGridView1.Rows(ii).Cells(3).Value += 1
                                broj_jednakih = 1
                                GoTo ob1_2
                            End If
                        Next
                        ' No match was found, so this combination gets its own row at index brsp,
                        ' which is the next free row, because rows are only ever appended.
                        If (broj_jednakih = 0) Then
                            frm_zbroj.DataGridView1.Rows.Add()
                            frm_zbroj.DataGridView1.Rows(brsp).Cells(0).Value = oznaka_priklj
                            frm_zbroj.DataGridView1.Rows(brsp).Cells(1).Value = prom_cijevi
                            frm_zbroj.DataGridView1.Rows(brsp).Cells(2).Value = kosina
                            frm_zbroj.DataGridView1.Rows(brsp).Cells(3).Value = "1"
                            brsp += 1
                        End If
                    End If

                End If
' Both paths arrive here, so idx counts every processed entity and stays above 0 after the first
' one.
ob1_2:
                idx += 1
            Next
            ' Committing keeps a "VcadShema" registration added inside the loop. The grid content
            ' itself lives outside the drawing.
            tr.Commit()
            tr.Dispose()
        End Using
        ' The dialog is shown after the transaction is closed, so the user views the finished
        ' counts without any database objects held open.
        Application.ShowModalDialog(frm_zbroj)
    End Sub
#End Region

End Module
