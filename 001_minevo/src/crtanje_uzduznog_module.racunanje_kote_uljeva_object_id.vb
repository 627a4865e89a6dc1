' Recomputes the Y position of one block reference from a start point and a slope in percent, then
' moves the lines linked to it and rewrites the elevation, depth and slope texts tied to it. The
' block pair comes from index broj_u_listi of Module1.LISTA_ku_ID and LISTA_kt_ID. Its string
' fields are read from extended data registered under the block's layer name plus "_P", and the
' first field is the key that links lines, texts and the second block to it. Every edit runs in
' one transaction that is committed at the end. An object that returns no extended data disposes
' the transaction uncommitted and returns True. Module routines such as promjeni_podatke_CIJEVI,
' promjeni_podatke_ro_object_id and pomakni_kote_ostalih_uzduznih then receive the new values.
Imports System.Math
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime


Imports CadApp = Bricscad.ApplicationServices.Application


Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' oib_r gates the whole recalculation: nothing moves unless it equals the block's first
    ''' extended-data field. pad_r is a slope in percent applied over the horizontal distance from
    ''' pozicija_Prvog. tocka_pointera and visina_kote_P tie drawing Y to elevation, and d_iskopa is
    ''' subtracted for depth lines and labels. The function has no declared return type, so it
    ''' returns Object. True means an early exit on missing extended data; False means a normal
    ''' finish or nothing to do.
    ''' </summary>
    Public Function racunanje_kote_uljeva_object_id(ByVal oib_r As String, ByVal lejer_r As String, ByVal pad_r As Double, ByVal pozicija_Prvog As Teigha.Geometry.Point3d, ByVal d_iskopa As Double, ByVal tocka_pointera As Teigha.Geometry.Point3d, ByVal visina_kote_P As Double, ByVal prvilildrugi As String, ByVal nak_promjeni_kotu As String, ByVal broj_u_listi As Integer)
        Dim doc_r As Bricscad.ApplicationServices.Document = _
        Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db_r As Teigha.DatabaseServices.Database = doc_r.Database


        ' Set only when a "DEBS" line matches below; it is added into the "TDID" label and
        ' subtracted in the "KTDID" label. It stays 0 when no such line matches, and the last
        ' match wins if several do.
        Dim knp_kota_id As Double = 0
        ' Fields 1 to 6 of the block's extended data (suffix 1) and of each line or text examined
        ' (suffix 2). Suffix-1 fields keep "0" if the record is shorter, while suffix-2 fields
        ' carry over from the previously read object.
        Dim id_ku1 As String = "0"
        Dim oib_ku1 As String
        Dim id_kt1 As String = "0"
        Dim oib_kt1 As String
        Dim id_r1 As String = "0"
        Dim oib_r1 As String
        Dim id_ku2 As String = "0"
        Dim oib_ku2 As String
        Dim id_kt2 As String = "0"
        Dim oib_kt2 As String
        Dim id_r2 As String = "0"

        oib_ku1 = "0"
        oib_kt1 = "0"
        oib_r1 = "0"
        oib_ku2 = "0"
        oib_kt2 = "0"

        Dim oib_r2 As String = "0"

        ' Both ids at this index must be set; if either is Null the function does nothing and
        ' returns False.
        If Module1.LISTA_ku_ID(broj_u_listi) <> Teigha.DatabaseServices.ObjectId.Null Then
            If Module1.LISTA_kt_ID(broj_u_listi) <> Teigha.DatabaseServices.ObjectId.Null Then

                ' All reads and writes share this transaction. Every early return disposes it
                ' without Commit, which aborts it and drops the changes made through it.
                Using acTrans_r As Teigha.DatabaseServices.Transaction = db_r.TransactionManager.StartTransaction()


                    Dim blRef_kota As Teigha.DatabaseServices.BlockReference
                    Dim br As Teigha.DatabaseServices.BlockReference
                    Dim acEnt_ru As Teigha.DatabaseServices.Entity
                    Dim acEnt_kota As Teigha.DatabaseServices.Entity
                    Dim XDAta_r As Teigha.DatabaseServices.ResultBuffer
                    Dim XDAta_kota As Teigha.DatabaseServices.ResultBuffer

                    ' Opened for write because the block is moved at the end; the cast assumes the
                    ' id refers to a block reference.
                    acEnt_ru = acTrans_r.GetObject(Module1.LISTA_ku_ID(broj_u_listi), Teigha.DatabaseServices.OpenMode.ForWrite)
                    br = CType(acEnt_ru, Teigha.DatabaseServices.BlockReference)
                    Dim tocka_ru As Point3d = br.Position

                    Dim Br_nabrajanja As Integer = 0

                    ' The registered application name is the layer name plus "_P". The same name
                    ' is used for the second block and for the line and text filters, so only
                    ' objects tagged for this layer take part.
                    XDAta_r = acEnt_ru.GetXDataForApplication(br.Layer & "_P")
                    If XDAta_r Is Nothing Then
                        ' Dispose without Commit aborts the transaction; True reports that the
                        ' block had no extended data for this application.
                        acTrans_r.Dispose()
                        Return True
                    End If
                    Dim tv_drugi_r As Teigha.DatabaseServices.TypedValue
                    ' Item 0 of the buffer is the application name, so the counter skips it and
                    ' items 1 to 6 fill the six fields; items past 6 are ignored.
                    For Each tv_drugi_r In XDAta_r
                        ' A conditional expression  
                        If Br_nabrajanja = 1 Then
                            id_ku1 = tv_drugi_r.Value.ToString
                        End If
                        If Br_nabrajanja = 2 Then
                            oib_ku1 = tv_drugi_r.Value.ToString
                        End If
                        If Br_nabrajanja = 3 Then
                            id_kt1 = tv_drugi_r.Value.ToString
                        End If
                        If Br_nabrajanja = 4 Then
                            oib_kt1 = tv_drugi_r.Value.ToString
                        End If
                        If Br_nabrajanja = 5 Then
                            id_r1 = tv_drugi_r.Value.ToString
                        End If
                        If Br_nabrajanja = 6 Then
                            oib_r1 = tv_drugi_r.Value.ToString
                        End If
                        Br_nabrajanja = Br_nabrajanja + 1
                    Next

                    ' 0.6 formatted in the current culture shows its decimal separator as
                    ' character 2, and every field is rewritten to use that separator. CDbl can
                    ' then parse numeric fields written in either culture; for example "0.3"
                    ' becomes "0,3" where the comma is the separator. Non-numeric tags are
                    ' unaffected.
                    Dim broj1_oib As Double = 0.6
                    If Mid(broj1_oib.ToString, 2, 1) = "." Then
                        id_ku1 = id_ku1.Replace(",", ".")
                        oib_ku1 = oib_ku1.Replace(",", ".")
                        id_kt1 = id_kt1.Replace(",", ".")
                        oib_kt1 = oib_kt1.Replace(",", ".")
                        id_r1 = id_r1.Replace(",", ".")
                        oib_r1 = oib_r1.Replace(",", ".")
                    End If
                    If Mid(broj1_oib.ToString, 2, 1) = "," Then
                        id_ku1 = id_ku1.Replace(".", ",")
                        oib_ku1 = oib_ku1.Replace(".", ",")
                        id_kt1 = id_kt1.Replace(".", ",")
                        oib_kt1 = oib_kt1.Replace(".", ",")
                        id_r1 = id_r1.Replace(".", ",")
                        oib_r1 = oib_r1.Replace(".", ",")
                    End If


                    ' The second block is only read, and its extended data is looked up under the
                    ' first block's layer name, not its own.
                    acEnt_kota = acTrans_r.GetObject(Module1.LISTA_kt_ID(broj_u_listi), Teigha.DatabaseServices.OpenMode.ForRead)

                    blRef_kota = CType(acEnt_kota, Teigha.DatabaseServices.BlockReference)
                    Br_nabrajanja = 0

                    XDAta_kota = acEnt_kota.GetXDataForApplication(br.Layer & "_P")
                    If XDAta_kota Is Nothing Then
                        acTrans_r.Dispose()
                        Return True
                    End If
                    Dim tv_drugi_kota As Teigha.DatabaseServices.TypedValue
                    Dim id_kt3 As String = ""
                    For Each tv_drugi_kota In XDAta_kota
                        ' A conditional expression  
                        If Br_nabrajanja = 1 Then
                            id_kt3 = tv_drugi_kota.Value.ToString
                        End If
                        Br_nabrajanja = Br_nabrajanja + 1
                    Next

                    ' The second block's position is taken only when its first field equals the
                    ' first block's key; otherwise tocka_vn_p3d keeps the default Point3d.
                    Dim tocka_vn_p3d As Point3d
                    If id_kt3 = id_ku1 Then
                        tocka_vn_p3d = blRef_kota.Position
                    End If

                    ' Runs only when the caller's oib_r equals this block's key; otherwise the
                    ' transaction is committed with nothing changed.
                    If oib_r = id_ku1 Then   'kod uzduznog se staticki linija pomice 

                        ' Absolute horizontal distance from the start point, multiplied by the
                        ' module-level skala_racunanje.
                        Dim delta_duzine As Double = Abs((tocka_ru.X - pozicija_Prvog.X) * skala_racunanje)
                        Dim nova_N_r_y As Double
                        ' New Y is start Y plus or minus distance × pad_r / 100, rounded to 2
                        ' decimals. "PRVI" adds, any other value subtracts, and
                        ' FLIP_UZDUZNI_PUBLIC = "1" swaps the sign. Example with skala_racunanje
                        ' 1: start Y 100, block 50 units away, pad_r 2 gives 1, so 101.00 for
                        ' "PRVI" and 99.00 otherwise.
                        If prvilildrugi = "PRVI" Then

                            nova_N_r_y = Round(pozicija_Prvog.Y + (delta_duzine * pad_r / 100), 2)
                            If Module1.FLIP_UZDUZNI_PUBLIC = "1" Then
                                nova_N_r_y = Round(pozicija_Prvog.Y - (delta_duzine * pad_r / 100), 2)
                            End If
                        Else

                            nova_N_r_y = Round(pozicija_Prvog.Y - (delta_duzine * pad_r / 100), 2)
                            If Module1.FLIP_UZDUZNI_PUBLIC = "1" Then
                                nova_N_r_y = Round(pozicija_Prvog.Y + (delta_duzine * pad_r / 100), 2)
                            End If
                        End If


                        Dim tocka_k As Point3d = br.Position

                        ' Target of the block: same X, new Y, Z forced to 0.
                        Dim tocka_linije_put As New Point3d(tocka_k.X, nova_N_r_y, 0)

                        ' Converts drawing Y to elevation, since the pointer point sits at
                        ' visina_kote_P. Example: new Y 101, pointer Y 95, visina_kote_P 200 gives
                        ' 206.00. This rounded value is used only for
                        ' pomakni_kote_ostalih_uzduznih; the labels recompute the same sum.
                        Dim visina_k_promjena As Double = Round(tocka_linije_put.Y - tocka_pointera.Y + visina_kote_P, 2)

                        Dim ID_rb As New ObjectIdCollection

                        Dim objects1 As Teigha.DatabaseServices.TypedValue()

                        objects1 = New Teigha.DatabaseServices.TypedValue(1) {}

                        Rem Pass an array of dxf codes, and their value, to the
                        Rem constructor method for the SelectionFilter class.
                        objects1(0) = New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "Line,")
                        ' Selects only Line entities carrying extended data under this layer's
                        ' application name (group code 1001).
                        objects1(1) = New Teigha.DatabaseServices.TypedValue(1001, br.Layer & "_P")

                        Dim rbfilter1 As SelectionFilter = New SelectionFilter(objects1)
                        Dim rbeditor1 As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

                        ' SelectAll scans the whole drawing without prompting. If nothing matches,
                        ' the line step is skipped and the text step still runs.
                        Dim rbRes1 As PromptSelectionResult = rbeditor1.SelectAll(rbfilter1)
                        If rbRes1.Status = PromptStatus.OK Then
                            Dim SS1 As SelectionSet = rbRes1.Value
                            ID_rb = New ObjectIdCollection(SS1.GetObjectIds)
                            ' Each line is opened for write and cast to Line, which the type
                            ' filter allows; a line returning no extended data aborts the whole
                            ' run with True.
                            For Each tvb1 As Object In ID_rb
                                Dim acEnt As Teigha.DatabaseServices.Entity = acTrans_r.GetObject(tvb1, Teigha.DatabaseServices.OpenMode.ForWrite)
                                Dim Line_x As Teigha.DatabaseServices.Line
                                Line_x = CType(acEnt, Teigha.DatabaseServices.Line)
                                Br_nabrajanja = 0
                                Dim XDAta1 As Teigha.DatabaseServices.ResultBuffer
                                XDAta1 = acEnt.GetXDataForApplication(br.Layer & "_P")
                                If XDAta1 Is Nothing Then
                                    acTrans_r.Dispose()
                                    Return True
                                End If
                                Dim tv_drugi As Teigha.DatabaseServices.TypedValue
                                For Each tv_drugi In XDAta1
                                    ' A conditional expression  
                                    If Br_nabrajanja = 1 Then
                                        id_ku2 = tv_drugi.Value.ToString
                                    End If
                                    If Br_nabrajanja = 2 Then
                                        oib_ku2 = tv_drugi.Value.ToString
                                    End If
                                    If Br_nabrajanja = 3 Then
                                        id_kt2 = tv_drugi.Value.ToString
                                    End If
                                    If Br_nabrajanja = 4 Then
                                        oib_kt2 = tv_drugi.Value.ToString
                                    End If
                                    If Br_nabrajanja = 5 Then
                                        id_r2 = tv_drugi.Value.ToString
                                    End If
                                    If Br_nabrajanja = 6 Then
                                        oib_r2 = tv_drugi.Value.ToString
                                    End If
                                    Br_nabrajanja = Br_nabrajanja + 1
                                Next

                                ' Same separator normalisation as for the block, repeated because
                                ' the fields are reread for each line.
                                Dim broj2_oib As Double = 0.6
                                If Mid(broj2_oib.ToString, 2, 1) = "." Then
                                    id_ku2 = id_ku2.Replace(",", ".")
                                    oib_ku2 = oib_ku2.Replace(",", ".")
                                    id_kt2 = id_kt2.Replace(",", ".")
                                    oib_kt2 = oib_kt2.Replace(",", ".")
                                    id_r2 = id_r2.Replace(",", ".")
                                    oib_r2 = oib_r2.Replace(",", ".")
                                End If
                                If Mid(broj2_oib.ToString, 2, 1) = "," Then
                                    id_ku2 = id_ku2.Replace(".", ",")
                                    oib_ku2 = oib_ku2.Replace(".", ",")
                                    id_kt2 = id_kt2.Replace(".", ",")
                                    oib_kt2 = oib_kt2.Replace(".", ",")
                                    id_r2 = id_r2.Replace(".", ",")
                                    oib_r2 = oib_r2.Replace(".", ",")
                                End If


                                ' When the fourth field is "ID" or "OD", that tag is kept and the
                                ' fifth field becomes an offset in thousandths (CDbl × 0.001, so
                                ' "300" gives 0.3). Any other tag falls back to "ID" with offset
                                ' "0". CDbl below throws if that field is not numeric.
                                Dim id_ovdjedef As String = "ID"
                                Dim oib_ovdjedef As String = "0"
                                If oib_kt2 = "ID" Or oib_kt2 = "OD" Then
                                    id_ovdjedef = oib_kt2
                                    oib_ovdjedef = id_r2
                                Else
                                    id_ovdjedef = "ID"
                                    oib_ovdjedef = "0"
                                End If

                                Dim pozicija_snapa As Double

                                'AB
                                If oib_ku2 = "DEBS" Then

                                    ' "DEBS" lines match when their start point lies at the
                                    ' block's X and at its Y − d_iskopa − offset. Every match in
                                    ' this loop reads br.Position before the block is moved after
                                    ' the loops, so the block move must stay last.
                                    Dim pozicija_snap_x As Double
                                    Dim pozicija_kote_x As Double
                                    Dim pozicija_kote_y As Double

                                    pozicija_snapa = Round(Line_x.StartPoint.Y, 2)
                                    pozicija_kote_y = Round(br.Position.Y - d_iskopa - CDbl(oib_ovdjedef) * 0.001, 2)


                                    pozicija_snap_x = Round(Line_x.StartPoint.X, 2)
                                    pozicija_kote_x = Round(br.Position.X, 2)


                                    ' Both coordinates are compared after rounding to 2 decimals,
                                    ' so only an exact match at that precision counts.
                                    If pozicija_snapa = pozicija_kote_y And pozicija_snap_x = pozicija_kote_x Then

                                        ' The start shifts by the same rise as the block, to new Y
                                        ' − d_iskopa − offset. Example: 101 − 1.2 − 0.3 = 99.50.
                                        ' Only the start point moves; the end point stays put.
                                        Dim tocka_put As New Point3d(br.Position.X, nova_N_r_y - d_iskopa - CDbl(oib_ovdjedef) * 0.001, 0)

                                        Line_x.StartPoint = tocka_put

                                        ' The offset is kept for the "TDID" and "KTDID" labels
                                        ' written in the text step.
                                        knp_kota_id = CDbl(oib_ovdjedef) * 0.001
                                    End If
                                End If

                                'AC
                                If oib_ku2 = "DLC" Then
                                    ' "DLC" lines start exactly at the block's old position and
                                    ' are moved to its new position.
                                    Dim pozicija_snap_x As Double
                                    Dim pozicija_kote_x As Double
                                    Dim pozicija_kote_y As Double

                                    pozicija_snapa = Round(Line_x.StartPoint.Y, 2)
                                    pozicija_kote_y = Round(br.Position.Y, 2)


                                    pozicija_snap_x = Round(Line_x.StartPoint.X, 2)
                                    pozicija_kote_x = Round(br.Position.X, 2)


                                    If pozicija_snapa = pozicija_kote_y And pozicija_snap_x = pozicija_kote_x Then

                                        Dim tocka_put As New Point3d(br.Position.X, nova_N_r_y, 0)

                                        Line_x.StartPoint = tocka_put

                                        ' After the move, the data and the texts on the layer name
                                        ' plus "_T_CIJEVI" are updated for this line's first
                                        ' field, passing vrati_pad_micanje_kota.
                                        promjeni_podatke_CIJEVI(id_ku2, vrati_pad_micanje_kota, br.Layer)

                                        promjeni_podatke_tekst_CIJEVI(id_ku2, vrati_pad_micanje_kota, br.Layer & "_T_CIJEVI")

                                    End If
                                End If

                                'ac1
                                If oib_ku2 = "DLC1" Then

                                    ' "DLC1" lines start one offset below the block and keep that
                                    ' offset after the move.
                                    Dim pozicija_snap_x As Double
                                    Dim pozicija_kote_x As Double
                                    Dim pozicija_kote_y As Double

                                    pozicija_snapa = Round(Line_x.StartPoint.Y, 2)

                                    pozicija_kote_y = Round(br.Position.Y - CDbl(oib_ovdjedef) * 0.001, 2)


                                    pozicija_snap_x = Round(Line_x.StartPoint.X, 2)
                                    pozicija_kote_x = Round(br.Position.X, 2)


                                    If pozicija_snapa = pozicija_kote_y And pozicija_snap_x = pozicija_kote_x Then

                                        Dim tocka_put As New Point3d(br.Position.X, nova_N_r_y - CDbl(oib_ovdjedef) * 0.001, 0)

                                        Line_x.StartPoint = tocka_put

                                    End If
                                End If

                                Dim pozicija_snap_x1 As Double
                                Dim pozicija_kote_x1 As Double
                                Dim pozicija_kote_y1 As Double

                                Dim pozicija_snap_x2 As Double
                                Dim pozicija_kote_x2 As Double
                                Dim pozicija_kote_y2 As Double

                                'ad
                                If oib_ku2 = "GLC" Then

                                    ' "GLC" lines read the third field as a second amount d in
                                    ' thousandths. The start is accepted at old Y + d or at old Y
                                    ' + d − 2 × offset. Example: old Y 50.00, third field "400",
                                    ' offset 0.15 gives candidates 50.40 and 50.10.
                                    pozicija_snapa = Round(Line_x.StartPoint.Y, 2)

                                    pozicija_kote_y1 = Round(br.Position.Y + CDbl(id_kt2) * 0.001, 2)
                                    pozicija_kote_y2 = Round(br.Position.Y + CDbl(id_kt2) * 0.001 - CDbl(oib_ovdjedef) * 0.001 * 2, 2)

                                    pozicija_snap_x1 = Round(Line_x.StartPoint.X, 2)
                                    pozicija_kote_x1 = Round(br.Position.X, 2)
                                    pozicija_snap_x2 = Round(Line_x.StartPoint.X, 2)
                                    pozicija_kote_x2 = Round(br.Position.X, 2)

                                    If (pozicija_snapa = pozicija_kote_y1 And pozicija_snap_x1 = pozicija_kote_x1) Or (pozicija_snapa = pozicija_kote_y2 And pozicija_snap_x2 = pozicija_kote_x2) Then
                                        ' The target depends on the tag, not on which candidate
                                        ' matched: "ID" gives new Y + d and "OD" gives new Y + d −
                                        ' 2 × offset. With the fallback tag the offset is 0, so
                                        ' both candidates coincide.
                                        If id_ovdjedef = "ID" Then
                                            Dim tocka_put As New Point3d(br.Position.X, nova_N_r_y + CDbl(id_kt2) * 0.001, 0)

                                            Line_x.StartPoint = tocka_put
                                        End If


                                        If id_ovdjedef = "OD" Then
                                            Dim tocka_put As New Point3d(br.Position.X, nova_N_r_y + CDbl(id_kt2) * 0.001 - CDbl(oib_ovdjedef) * 0.001 * 2, 0)

                                            Line_x.StartPoint = tocka_put
                                        End If

                                    End If
                                End If

                                'ae
                                If oib_ku2 = "GLC1" Then

                                    ' "GLC1" candidates are old Y + d − offset and old Y + d +
                                    ' offset.
                                    pozicija_snapa = Round(Line_x.StartPoint.Y, 2)

                                    pozicija_kote_y1 = Round(br.Position.Y + CDbl(id_kt2) * 0.001 - CDbl(oib_ovdjedef) * 0.001, 2)

                                    pozicija_snap_x1 = Round(Line_x.StartPoint.X, 2)
                                    pozicija_kote_x1 = Round(br.Position.X, 2)


                                    pozicija_kote_y2 = Round(br.Position.Y + CDbl(id_kt2) * 0.001 + CDbl(oib_ovdjedef) * 0.001, 2)

                                    pozicija_snap_x2 = Round(Line_x.StartPoint.X, 2)
                                    pozicija_kote_x2 = Round(br.Position.X, 2)

                                    If (pozicija_snapa = pozicija_kote_y1 And pozicija_snap_x1 = pozicija_kote_x1) Or (pozicija_snapa = pozicija_kote_y2 And pozicija_snap_x2 = pozicija_kote_x2) Then
                                        ' Again the tag decides the target: "ID" moves to new Y +
                                        ' d + offset and "OD" to new Y + d − offset, whichever
                                        ' candidate matched.
                                        If id_ovdjedef = "ID" Then
                                            Dim tocka_put As New Point3d(br.Position.X, nova_N_r_y + CDbl(id_kt2) * 0.001 + CDbl(oib_ovdjedef) * 0.001, 0)

                                            Line_x.StartPoint = tocka_put
                                        End If

                                        If id_ovdjedef = "OD" Then
                                            Dim tocka_put As New Point3d(br.Position.X, nova_N_r_y + CDbl(id_kt2) * 0.001 - CDbl(oib_ovdjedef) * 0.001, 0)

                                            Line_x.StartPoint = tocka_put
                                        End If

                                    End If
                                End If

                            Next

                        End If


                        'micaj cijev tekst ----------------------------------------------------
                        Dim ID_rb5 As New ObjectIdCollection

                        ' Second pass over every text carrying the same application data; it runs
                        ' after the line loop so knp_kota_id is final.
                        Dim objects5 As Teigha.DatabaseServices.TypedValue()

                        objects5 = New Teigha.DatabaseServices.TypedValue(1) {}

                        Rem Pass an array of dxf codes, and their value, to the
                        Rem constructor method for the SelectionFilter class.
                        objects5(0) = New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "Text,")
                        objects5(1) = New Teigha.DatabaseServices.TypedValue(1001, br.Layer & "_P")

                        Dim rbfilter5 As SelectionFilter = New SelectionFilter(objects5)
                        Dim rbeditor5 As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

                        Dim rbRes5 As PromptSelectionResult = rbeditor5.SelectAll(rbfilter5)
                        If rbRes5.Status = PromptStatus.OK Then
                            Dim SS5 As SelectionSet = rbRes5.Value
                            ID_rb5 = New ObjectIdCollection(SS5.GetObjectIds)
                            For Each tvb5 As Object In ID_rb5
                                Dim acEnt5 As Teigha.DatabaseServices.Entity = acTrans_r.GetObject(tvb5, Teigha.DatabaseServices.OpenMode.ForWrite)
                                Dim Br_nabrajanja5 As Integer = 0
                                Dim Text_T As Teigha.DatabaseServices.DBText
                                ' The cast to DBText relies on the type filter. The suffix-2
                                ' fields are refilled from each text's own record before the tests
                                ' below.
                                Text_T = CType(acEnt5, Teigha.DatabaseServices.DBText)

                                Br_nabrajanja5 = 0


                                Dim XDAta5 As Teigha.DatabaseServices.ResultBuffer

                                XDAta5 = acEnt5.GetXDataForApplication(br.Layer & "_P")


                                ' A text returning no extended data aborts the run like the line
                                ' case, dropping all moves made so far.
                                If XDAta5 Is Nothing Then
                                    acTrans_r.Dispose()
                                    Return True
                                End If

                                Dim tv_drugi8 As Teigha.DatabaseServices.TypedValue
                                For Each tv_drugi8 In XDAta5
                                    ' A conditional expression  
                                    If Br_nabrajanja5 = 1 Then
                                        id_ku2 = tv_drugi8.Value.ToString
                                    End If
                                    If Br_nabrajanja5 = 2 Then
                                        oib_ku2 = tv_drugi8.Value.ToString
                                    End If
                                    If Br_nabrajanja5 = 3 Then
                                        id_kt2 = tv_drugi8.Value.ToString
                                    End If
                                    If Br_nabrajanja5 = 4 Then
                                        oib_kt2 = tv_drugi8.Value.ToString
                                    End If
                                    If Br_nabrajanja5 = 5 Then
                                        id_r2 = tv_drugi8.Value.ToString
                                    End If
                                    If Br_nabrajanja5 = 6 Then
                                        oib_r2 = tv_drugi8.Value.ToString
                                    End If

                                    Br_nabrajanja5 = Br_nabrajanja5 + 1
                                Next

                                Dim broj9_oib As Double = 0.6
                                If Mid(broj9_oib.ToString, 2, 1) = "." Then
                                    id_ku2 = id_ku2.Replace(",", ".")
                                    oib_ku2 = oib_ku2.Replace(",", ".")
                                    id_kt2 = id_kt2.Replace(",", ".")
                                    oib_kt2 = oib_kt2.Replace(",", ".")
                                    id_r2 = id_r2.Replace(",", ".")
                                    oib_r2 = oib_r2.Replace(",", ".")
                                End If
                                If Mid(broj9_oib.ToString, 2, 1) = "," Then
                                    id_ku2 = id_ku2.Replace(".", ",")
                                    oib_ku2 = oib_ku2.Replace(".", ",")
                                    id_kt2 = id_kt2.Replace(".", ",")
                                    oib_kt2 = oib_kt2.Replace(".", ",")
                                    id_r2 = id_r2.Replace(".", ",")
                                    oib_r2 = oib_r2.Replace(".", ",")

                                End If

                                'tocka uljeva
                                If oib_ku2 = "TKU" And id_ku1 = id_ku2 Then
                                    ' "TKU" texts whose first field equals the block's key show
                                    ' the new elevation. The Double is converted to a string
                                    ' implicitly, then reformatted to two decimals (206.00 in the
                                    ' example above).
                                    Text_T.TextString = (tocka_linije_put.Y - tocka_pointera.Y + visina_kote_P)
                                    Text_T.TextString = Format(CDbl(Text_T.TextString), "0.00")
                                End If
                                If oib_ku2 = "TDID" And id_ku1 = id_ku2 Then
                                    ' "TDID" reduces to second-block Y − new Y + d_iskopa +
                                    ' knp_kota_id. Example: 103 − 101 + 1.2 + 0.3 = 3.50.
                                    Text_T.TextString = (tocka_vn_p3d.Y - tocka_pointera.Y + visina_kote_P - (tocka_linije_put.Y - tocka_pointera.Y + visina_kote_P) + d_iskopa + knp_kota_id)
                                    Text_T.TextString = Format(CDbl(Text_T.TextString), "0.00")
                                End If

                                'od tocke uljeva
                                If oib_ku2 = "KTDID" And id_ku1 = id_ku2 Then
                                    ' "KTDID" is the new elevation − d_iskopa − knp_kota_id, for
                                    ' example 206.00 − 1.2 − 0.3 = 204.50.
                                    Text_T.TextString = (tocka_linije_put.Y - tocka_pointera.Y + visina_kote_P - d_iskopa - knp_kota_id)
                                    Text_T.TextString = Format(CDbl(Text_T.TextString), "0.00")
                                End If

                                ' "PC" texts are linked through their third field, not their
                                ' first.
                                If oib_ku2 = "PC" And id_ku1 = id_kt2 Then

                                    Text_T.TextString = (vrati_pad_micanje_kota)
                                    Text_T.TextString = Format(CDbl(Text_T.TextString), "0.00")
                                    'provjeravanje broja decimalnih mjesta
                                    If Module1.round_posto = 2 Then
                                        Text_T.TextString = Format(CDbl(Text_T.TextString), "0.00")

                                    End If
                                    If Module1.round_posto = 3 Then
                                        Text_T.TextString = Format(vrati_pad_micanje_kota, "0.000")
                                    End If
                                    If Module1.round_posto = 4 Then
                                        Text_T.TextString = Format(vrati_pad_micanje_kota, "0.0000")

                                    End If
                                End If

                                'od tocke uljeva end
                            Next

                            ' Reached only when the text selection succeeded. The new elevation
                            ' and the second block's Y go to promjeni_podatke_ro_object_id with
                            ' the "KU" tag and the list index.
                            Dim visina_k_promjena_string As String = tocka_linije_put.Y - tocka_pointera.Y + visina_kote_P
                            visina_k_promjena_string = Format(CDbl(visina_k_promjena_string), "0.00")
                            promjeni_podatke_ro_object_id(id_ku1, CStr(tocka_vn_p3d.Y), visina_k_promjena_string, "KU", br.Layer, broj_u_listi)


                        End If
                        'micanje tekst kota
                        br.Position = New Teigha.Geometry.Point3d(br.Position.X, nova_N_r_y, 0)

                        ' The block is moved just above, after both loops, because every line
                        ' match compared against its old position. A hidden block also passes its
                        ' rounded elevation to pomakni_kote_ostalih_uzduznih.
                        If br.Visible = False Then

                            pomakni_kote_ostalih_uzduznih(id_ku1, br.Layer, "KU", visina_k_promjena)

                        End If

                    End If
                    ' Commit keeps every move and text change made in this transaction.
                    acTrans_r.Commit()

                    acTrans_r.Dispose()
                End Using
            End If
        End If
        ' False covers both a normal finish and the case where either stored id is Null.
        Return False

    End Function

End Module
