' Recomputes the vertical position of one block reference, picked by index from the lists
' LISTA_ki_ID and LISTA_kt_ID, from a start point, a percent grade and the scaled horizontal
' distance. The drawing then follows it. Every entity involved is found through xdata registered
' under the block's layer name plus "_P", whose fields 1 to 6 are read by position. Lines whose
' end point sits at a known offset from the block's old position are moved to the same offset from
' the new one. Matching texts get recomputed values, and helper procedures update related data
' before the block itself moves. Everything runs in one transaction.
Imports Teigha.Geometry
Imports Teigha.DatabaseServices


Imports Bricscad.ApplicationServices
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports System.ComponentModel


Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' broj_u_listi indexes both LISTA_ki_ID and LISTA_kt_ID, so it must be in range for both.
    ''' pad_r is a grade in percent. prvilildrugi chooses whether the grade rises ("PRVI") or falls
    ''' from pozicija_Prvog.
    ''' </summary>
    Public Sub racunanje_kote_nivilete_object_id(ByVal oib_r As String, ByVal lejer_r As String, ByVal pad_r As Double,
										  ByVal pozicija_Prvog As Point3d, ByVal d_iskopa As Double, ByVal tocka_pointera As Point3d,
										  ByVal visina_kote_P As Double, ByVal prvilildrugi As String, ByVal nak_promjeni_kotu As String, ByVal broj_u_listi As Integer)

        ' Set only when a DEBS line matches, and otherwise stays 0. The line loop runs before the
        ' text loop, so the TDIL and KTDIL texts see the value found for this call.
        Dim duzina_cijevi_izracun As Double = 0

        ' Defaults of "0" let CDbl parse fields that the xdata does not supply.
        Dim strXX As String = "0"
        Dim strXX_ki As String = "0"
        Dim strOO As String = "0"
        Dim strOO_ki As String = "0"
        Dim strDD As String = "0"
        Dim strDD_ki As String = "0"
        Dim strZZ As String = "0"
        Dim strZZ_ki As String = "0"
        Dim strzakrivljenost As String = "0"
        Dim strzakrivljenost_ki As String = "0"
        Dim strID_OD As String = "0"
        Dim strID_OD_ki As String = "0"


        Dim acDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        ' A Null slot in either list ends the call before any transaction is opened.
        If LISTA_ki_ID(broj_u_listi) = ObjectId.Null Then Exit Sub
        If LISTA_kt_ID(broj_u_listi) = ObjectId.Null Then Exit Sub

        ' Start a transaction
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim acObj, acObj_tkn As Entity
            Dim blkref_ki As BlockReference


            Dim tocka_ki As Point3d


            ' Opened for write because its Position is replaced once all dependent lines and texts
            ' have been matched.
            acObj = acTrans.GetObject(LISTA_ki_ID(broj_u_listi), OpenMode.ForWrite)

            blkref_ki = DirectCast(acObj, BlockReference)

            tocka_ki = blkref_ki.Position


            Dim AcResBuf As ResultBuffer

            Dim tv As TypedValue
            Dim i_rdb As Integer = 0

            ' Each xdata lookup in this method uses this same application name: the kt block,
            ' every line and every text.
            AcResBuf = acObj.GetXDataForApplication(blkref_ki.Layer & "_P")

            If AcResBuf Is Nothing Then
                ' Disposing without Commit aborts the transaction, although nothing has been
                ' changed yet at this point.
                acTrans.Dispose()
                Exit Sub
            End If


            ' Entry 0 is skipped. Entries 1 to 6 map to the six fields by position, extra entries
            ' are ignored, and missing ones leave "0".
            For Each tv In AcResBuf
                If i_rdb = 1 Then strXX_ki = tv.Value.ToString
                If i_rdb = 2 Then strDD_ki = tv.Value.ToString
                If i_rdb = 3 Then strOO_ki = tv.Value.ToString
                If i_rdb = 4 Then strID_OD_ki = tv.Value.ToString
                If i_rdb = 5 Then strzakrivljenost_ki = tv.Value.ToString
                If i_rdb = 6 Then strZZ_ki = tv.Value.ToString
                i_rdb += 1
            Next


            ' Formatting 0.6 in the current culture gives "0.6" or "0,6", so the second character
            ' is the decimal separator. Each field is rewritten to use it, so "0.25" becomes
            ' "0,25" under a comma culture and later CDbl calls parse it correctly.
            Dim myTest As Double = 0.6

            If Mid(myTest.ToString, 2, 1) = "." Then
                strXX_ki = strXX_ki.Replace(",", ".")
                strDD_ki = strDD_ki.Replace(",", ".")
                strOO_ki = strOO_ki.Replace(",", ".")
                strID_OD_ki = strID_OD_ki.Replace(",", ".")
                strzakrivljenost_ki = strzakrivljenost_ki.Replace(",", ".")
                strZZ_ki = strZZ_ki.Replace(",", ".")
            End If
            If Mid(myTest.ToString, 2, 1) = "," Then
                strXX_ki = strXX_ki.Replace(".", ",")
                strDD_ki = strDD_ki.Replace(".", ",")
                strOO_ki = strOO_ki.Replace(".", ",")
                strID_OD_ki = strID_OD_ki.Replace(".", ",")
                strzakrivljenost_ki = strzakrivljenost_ki.Replace(".", ",")
                strZZ_ki = strZZ_ki.Replace(".", ",")
            End If


            Dim tocka_tkn As Point3d


            ' Only read: its position and its first xdata field are used.
            acObj_tkn = acTrans.GetObject(LISTA_kt_ID(broj_u_listi), OpenMode.ForRead)

            Dim blkref_tkna As BlockReference

            blkref_tkna = DirectCast(acObj_tkn, BlockReference)

            Dim i_rdb_tkna As Integer = 0
            Dim AcResBuf_tkna As ResultBuffer
            Dim tv_tkna As TypedValue
            ' Looked up under the ki block's layer name, so the kt block must carry xdata for that
            ' same application.
            AcResBuf_tkna = acObj_tkn.GetXDataForApplication(blkref_ki.Layer & "_P")

            If AcResBuf_tkna Is Nothing Then
                acTrans.Dispose()
                Exit Sub
            End If
            Dim strOO_tkn As String = ""


            For Each tv_tkna In AcResBuf_tkna
                If i_rdb_tkna = 1 Then strOO_tkn = tv_tkna.Value.ToString

                i_rdb_tkna = i_rdb_tkna + 1
            Next


            ' If field 1 of the two blocks differs, tocka_tkn keeps the default Point3d with Y =
            ' 0. That value then reaches the TDIL text and promjeni_podatke_ro_object_id.
            If strOO_tkn = strXX_ki Then tocka_tkn = blkref_tkna.Position


            Dim poz_prvog_y_sa_visinom As Double

            Dim poz_XY As Point3d
            Dim zabiljezi_poz_Y As Double

            ' All moving happens only when the caller's oib_r equals the block's own field 1;
            ' otherwise the transaction is committed with no edits.
            If oib_r = strXX_ki Then

                ' Example: block X 140, start X 100, skala_racunanje 1 gives 40. With pad_r 2 and
                ' start Y 100, PRVI yields 100.80 and the other case yields 99.20.
                Dim razlika_x_totek = Math.Abs((tocka_ki.X - pozicija_Prvog.X) * skala_racunanje)

                If prvilildrugi = "PRVI" Then

                    zabiljezi_poz_Y = Math.Round((pozicija_Prvog.Y + razlika_x_totek * pad_r / 100), 2)

                    ' FLIP_UZDUZNI_PUBLIC = "1" swaps the sign chosen by prvilildrugi.
                    If FLIP_UZDUZNI_PUBLIC = "1" Then zabiljezi_poz_Y = Math.Round((pozicija_Prvog.Y - razlika_x_totek * pad_r / 100), 2)

                Else

                    zabiljezi_poz_Y = Math.Round((pozicija_Prvog.Y - razlika_x_totek * pad_r / 100), 2)

                    If FLIP_UZDUZNI_PUBLIC = "1" Then zabiljezi_poz_Y = Math.Round((pozicija_Prvog.Y + razlika_x_totek * pad_r / 100), 2)

                End If


                ' Keeps the block's X; Z is forced to 0.
                poz_XY = New Point3d(blkref_ki.Position.X, zabiljezi_poz_Y, 0)



                ' Turns a drawing Y into an elevation value. Example: new Y 100.80, pointer Y 90,
                ' visina_kote_P 150 gives 160.80.
                poz_prvog_y_sa_visinom = Math.Round(poz_XY.Y - tocka_pointera.Y + visina_kote_P, 2)


                Dim selectedTable3 As ObjectIdCollection
                selectedTable3 = New ObjectIdCollection

                Dim tvs As TypedValue() = New TypedValue(1) {}
                Dim curSelectionFilter As SelectionFilter
                Dim pro As SelectionSet
                Dim res As PromptSelectionResult = Nothing
                Dim ed As Editor

                ' DXF code 0 filters by entity type and 1001 by xdata application, so the whole
                ' drawing is searched for lines tagged for this block's layer.
                tvs(0) = New TypedValue(0, "Line,")
                tvs(1) = New TypedValue(1001, blkref_ki.Layer & "_P")

                curSelectionFilter = New SelectionFilter(tvs)
                ed = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                res = ed.SelectAll(curSelectionFilter)

                If (res.Status = PromptStatus.OK) Then


                    pro = res.Value
                    selectedTable3 = New ObjectIdCollection(pro.GetObjectIds())


                    ' Lines are not matched by field 1. A line counts as attached when its
                    ' EndPoint, rounded to two decimals, sits at the block's current (old)
                    ' position plus an offset set by its DD field, and it is reset to that offset
                    ' from the new Y. StartPoint is never touched.
                    For Each id As Object In selectedTable3

                        Dim acObj_line As Entity = acTrans.GetObject(id, OpenMode.ForWrite)
                        Dim lin_tkn As Line
                        lin_tkn = DirectCast(acObj_line, Line)
                        Dim AcResBuf_line As ResultBuffer

                        Dim tv_line As TypedValue
                        Dim i_rdb_line As Integer = 0

                        AcResBuf_line = acObj_line.GetXDataForApplication(blkref_ki.Layer & "_P")

                        ' Aborting here discards end points already moved on earlier lines in this
                        ' call.
                        If AcResBuf_line Is Nothing Then
                            acTrans.Dispose()
                            Exit Sub
                        End If


                        ' The field variables are shared across iterations, so a line with fewer
                        ' xdata entries keeps the previous line's values for the missing fields.
                        For Each tv_line In AcResBuf_line
                            If i_rdb_line = 1 Then strXX = tv_line.Value.ToString
                            If i_rdb_line = 2 Then strDD = tv_line.Value.ToString
                            If i_rdb_line = 3 Then strOO = tv_line.Value.ToString
                            If i_rdb_line = 4 Then strID_OD = tv_line.Value.ToString
                            If i_rdb_line = 5 Then strzakrivljenost = tv_line.Value.ToString
                            If i_rdb_line = 6 Then strZZ = tv_line.Value.ToString

                            i_rdb_line = i_rdb_line + 1
                        Next

                        Dim myTest1 As Double = 0.6

                        If Mid(myTest1.ToString, 2, 1) = "." Then
                            strXX = strXX.Replace(",", ".")
                            strDD = strDD.Replace(",", ".")
                            strOO = strOO.Replace(",", ".")
                            strID_OD = strID_OD.Replace(",", ".")
                            strzakrivljenost = strzakrivljenost.Replace(",", ".")
                            strZZ = strZZ.Replace(",", ".")
                        End If
                        If Mid(myTest1.ToString, 2, 1) = "," Then
                            strXX = strXX.Replace(".", ",")
                            strDD = strDD.Replace(".", ",")
                            strOO = strOO.Replace(".", ",")
                            strID_OD = strID_OD.Replace(".", ",")
                            strzakrivljenost = strzakrivljenost.Replace(".", ",")
                            strZZ = strZZ.Replace(".", ",")
                        End If


                        Dim id_ili_od As String = "ID"
                        Dim zakrivljenostPLus As String = "0"

                        ' Only "ID" or "OD" are kept; any other value is treated as ID with zero
                        ' zakrivljenost, which collapses the curvature offsets below.
                        If strID_OD = "ID" Or strID_OD = "OD" Then
                            id_ili_od = strID_OD
                            zakrivljenostPLus = strzakrivljenost
                        Else
                            id_ili_od = "ID"
                            zakrivljenostPLus = "0"
                        End If

                        ' Example: zakrivljenost 8 gives 0.008, so the end point is expected at
                        ' block Y − d_iskopa − 0.008 and moves to new Y − d_iskopa − 0.008.
                        If strDD = "DEBS" Then

                            'debljina za crtanje ispod trace

                            If Math.Round(lin_tkn.EndPoint.Y, 2) = Math.Round(blkref_ki.Position.Y - d_iskopa - (CDbl(zakrivljenostPLus) * 0.001), 2) And Math.Round(lin_tkn.EndPoint.X, 2) = Math.Round(blkref_ki.Position.X, 2) Then

                                lin_tkn.EndPoint = New Point3d(blkref_ki.Position.X, zabiljezi_poz_Y - d_iskopa - (CDbl(zakrivljenostPLus) * 0.001), 0)

                                ' If several DEBS lines match, the last one's value is used.
                                duzina_cijevi_izracun = CDbl(zakrivljenostPLus) * 0.001

                            End If


                        End If

                        If strDD = "DLC" Then

                            If Math.Round(lin_tkn.EndPoint.Y, 2) = Math.Round(blkref_ki.Position.Y, 2) And Math.Round(lin_tkn.EndPoint.X, 2) = Math.Round(blkref_ki.Position.X, 2) Then

                                ' This line's end point sits exactly at the block. After moving
                                ' it, the line's field 1 and the value vrati_pad_micanje_kota are
                                ' passed on for the pipe data and for texts on the "_T_CIJEVI"
                                ' layer.
                                lin_tkn.EndPoint = New Point3d(blkref_ki.Position.X, zabiljezi_poz_Y, 0)

                                promjeni_podatke_CIJEVI(strXX, vrati_pad_micanje_kota, blkref_ki.Layer)


                                promjeni_podatke_tekst_CIJEVI(strXX, vrati_pad_micanje_kota, blkref_ki.Layer & "_T_CIJEVI")


                            End If


                        End If

                        If strDD = "DLC1" Then

                            If Math.Round(lin_tkn.EndPoint.Y, 2) = Math.Round(blkref_ki.Position.Y - (CDbl(zakrivljenostPLus) * 0.001), 2) And Math.Round(lin_tkn.EndPoint.X, 2) = Math.Round(blkref_ki.Position.X, 2) Then

                                ' Keeps the one-curvature downward offset relative to the new Y.
                                lin_tkn.EndPoint = New Point3d(blkref_ki.Position.X, zabiljezi_poz_Y - (CDbl(zakrivljenostPLus) * 0.001), 0)

                            End If

                        End If

                        If strDD = "GLC" Then

                            ' Both the OD and ID placements are accepted, and the line's own ID/OD
                            ' field decides the new one. Example: OO 300 and zakrivljenost 10
                            ' accept block Y + 0.28 or + 0.30; ID moves to new Y + 0.30 and OD to
                            ' new Y + 0.28.
                            If (Math.Round(lin_tkn.EndPoint.Y, 2) = Math.Round(blkref_ki.Position.Y + (CDbl(strOO) * 0.001) - (CDbl(zakrivljenostPLus) * 0.001 * 2), 2) And Math.Round(lin_tkn.EndPoint.X, 2) = Math.Round(blkref_ki.Position.X, 2)) Or (Math.Round(lin_tkn.EndPoint.Y, 2) = Math.Round(blkref_ki.Position.Y + (CDbl(strOO) * 0.001), 2) And Math.Round(lin_tkn.EndPoint.X, 2) = Math.Round(blkref_ki.Position.X, 2)) Then

                                If id_ili_od = "ID" Then lin_tkn.EndPoint = New Point3d(blkref_ki.Position.X, zabiljezi_poz_Y + (CDbl(strOO) * 0.001), 0)

                                If id_ili_od = "OD" Then lin_tkn.EndPoint = New Point3d(blkref_ki.Position.X, zabiljezi_poz_Y + (CDbl(strOO) * 0.001) - (CDbl(zakrivljenostPLus) * 0.001 * 2), 0)

                            End If
                        End If

                        If strDD = "GLC1" Then

                            ' Example: OO 300 and zakrivljenost 10 accept block Y + 0.29 or +
                            ' 0.31; ID moves to new Y + 0.31 and OD to new Y + 0.29.
                            If (Math.Round(lin_tkn.EndPoint.Y, 2) = Math.Round(blkref_ki.Position.Y + (CDbl(strOO) * 0.001) - (CDbl(zakrivljenostPLus) * 0.001), 2) And Math.Round(lin_tkn.EndPoint.X, 2) = Math.Round(blkref_ki.Position.X, 2)) Or (Math.Round(lin_tkn.EndPoint.Y, 2) = Math.Round(blkref_ki.Position.Y + (CDbl(strOO) * 0.001) + (CDbl(zakrivljenostPLus) * 0.001), 2) And Math.Round(lin_tkn.EndPoint.X, 2) = Math.Round(blkref_ki.Position.X, 2)) Then

                                If id_ili_od = "ID" Then lin_tkn.EndPoint = New Point3d(blkref_ki.Position.X, zabiljezi_poz_Y + (CDbl(strOO) * 0.001) + (CDbl(zakrivljenostPLus) * 0.001), 0)

                                If id_ili_od = "OD" Then lin_tkn.EndPoint = New Point3d(blkref_ki.Position.X, zabiljezi_poz_Y + (CDbl(strOO) * 0.001) - (CDbl(zakrivljenostPLus) * 0.001), 0)

                            End If
                        End If

                    Next


                End If


                Dim selectedTable4 As ObjectIdCollection

                selectedTable4 = New ObjectIdCollection

                Dim tvs5 As TypedValue() = New TypedValue(1) {}
                Dim curSelectionFilter5 As SelectionFilter
                Dim pro5 As SelectionSet
                Dim res5 As PromptSelectionResult = Nothing
                Dim ed5 As Editor

                ' Same search as for lines, now for single-line texts tagged for this layer.
                tvs5(0) = New TypedValue(0, "Text,")
                tvs5(1) = New TypedValue(1001, blkref_ki.Layer & "_P")

                curSelectionFilter5 = New SelectionFilter(tvs5)
                ed5 = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                res5 = ed5.SelectAll(curSelectionFilter5)

                If (res5.Status = PromptStatus.OK) Then

                    pro5 = res5.Value
                    selectedTable4 = New ObjectIdCollection(pro5.GetObjectIds())


                    ' Unlike lines, texts are chosen by field 1 matching the block's field 1
                    ' (checked in each DD case below).
                    For Each id5 As Object In selectedTable4

                        Dim acObj_line5 As Entity = acTrans.GetObject(id5, OpenMode.ForWrite)
                        Dim lin_dbtkn As DBText


                        lin_dbtkn = DirectCast(acObj_line5, DBText)

                        Dim AcResBuf_line5 As ResultBuffer
                        Dim tv_line5 As TypedValue
                        Dim i_rdb_line22 As Integer = 0


                        AcResBuf_line5 = acObj_line5.GetXDataForApplication(blkref_ki.Layer & "_P")

                        ' Aborting here also discards every line end point moved above.
                        If AcResBuf_line5 Is Nothing Then
                            acTrans.Dispose()
                            Exit Sub
                        End If

                        For Each tv_line5 In AcResBuf_line5
                            If i_rdb_line22 = 1 Then strXX = tv_line5.Value.ToString
                            If i_rdb_line22 = 2 Then strDD = tv_line5.Value.ToString
                            If i_rdb_line22 = 3 Then strOO = tv_line5.Value.ToString
                            If i_rdb_line22 = 4 Then strID_OD = tv_line5.Value.ToString
                            If i_rdb_line22 = 5 Then strzakrivljenost = tv_line5.Value.ToString
                            If i_rdb_line22 = 6 Then strZZ = tv_line5.Value.ToString

                            i_rdb_line22 = i_rdb_line22 + 1
                        Next


                        Dim myTest12 As Double = 0.6

                        If Mid(myTest12.ToString, 2, 1) = "." Then
                            strXX = strXX.Replace(",", ".")
                            strDD = strDD.Replace(",", ".")
                            strOO = strOO.Replace(",", ".")
                            strID_OD = strID_OD.Replace(",", ".")
                            strzakrivljenost = strzakrivljenost.Replace(",", ".")
                            strZZ = strZZ.Replace(",", ".")
                        End If
                        If Mid(myTest12.ToString, 2, 1) = "," Then
                            strXX = strXX.Replace(".", ",")
                            strDD = strDD.Replace(".", ",")
                            strOO = strOO.Replace(".", ",")
                            strID_OD = strID_OD.Replace(".", ",")
                            strzakrivljenost = strzakrivljenost.Replace(".", ",")
                            strZZ = strZZ.Replace(".", ",")
                        End If

                        ' The Double is converted to a string in the current culture, then parsed
                        ' back and formatted; for example 160.8 becomes "160.80".
                        If strDD = "TKN" And strXX_ki = strXX Then

                            lin_dbtkn.TextString = poz_XY.Y - tocka_pointera.Y + visina_kote_P
                            lin_dbtkn.TextString = Format(CDbl(lin_dbtkn.TextString), "0.00")

                        End If

                        If strDD = "TDIL" And strXX_ki = strXX Then

                            ' Elevation of the kt point minus the new elevation, plus d_iskopa and
                            ' the DEBS thickness. Example: kt Y 105 gives 165; 165 − 160.80 + 1.2
                            ' + 0.008 = 5.408, shown as "5.41".
                            lin_dbtkn.TextString = tocka_tkn.Y - tocka_pointera.Y + visina_kote_P - CDbl(poz_XY.Y - tocka_pointera.Y + visina_kote_P) + d_iskopa + duzina_cijevi_izracun
                            lin_dbtkn.TextString = Format(CDbl(lin_dbtkn.TextString), "0.00")

                        End If

                        If strDD = "KTDIL" And strXX_ki = strXX Then

                            ' Example: 160.80 − 1.2 − 0.008 = 159.592, shown as "159.59".
                            lin_dbtkn.TextString = poz_XY.Y - tocka_pointera.Y + visina_kote_P - d_iskopa - duzina_cijevi_izracun
                            lin_dbtkn.TextString = Format(CDbl(lin_dbtkn.TextString), "0.00")

                        End If

                        If strDD = "PC" And strXX_ki = strXX Then

                            lin_dbtkn.TextString = vrati_pad_micanje_kota

                            ' round_posto chooses 2, 3 or 4 decimals; any other value leaves the
                            ' text as assigned.
                            If round_posto = 2 Then lin_dbtkn.TextString = Format(CDbl(lin_dbtkn.TextString), "0.00")
                            If round_posto = 3 Then lin_dbtkn.TextString = Format(CDbl(lin_dbtkn.TextString), "0.000")
                            If round_posto = 4 Then lin_dbtkn.TextString = Format(CDbl(lin_dbtkn.TextString), "0.0000")

                        End If



                    Next


                    ' Reached only when the text selection succeeded, so
                    ' promjeni_podatke_ro_object_id is skipped if no tagged texts exist.
                    Dim poz_prvog_y As String = poz_XY.Y - tocka_pointera.Y + visina_kote_P

                    poz_prvog_y = Format(CDbl(poz_prvog_y), "0.00")


                    ' The kt point is passed as a raw drawing Y, while the new value is passed as
                    ' a formatted elevation.
                    promjeni_podatke_ro_object_id(strXX_ki, tocka_tkn.Y, poz_prvog_y, "KN", blkref_ki.Layer, broj_u_listi)

                End If


                ' The block moves only after both loops, because matching compared end points
                ' against its old Position; moving it earlier would make no line match.
                blkref_ki.Position = New Point3d(blkref_ki.Position.X, zabiljezi_poz_Y, 0)

                ' Receives the elevation rounded when the new Y was derived, not the formatted
                ' string.
                pomakni_kote_ostalih_uzduznih(strXX_ki, blkref_ki.Layer, "KN", poz_prvog_y_sa_visinom)

            End If

            ' Commit keeps all edits; leaving the Using block disposes the transaction again.
            acTrans.Commit()
            acTrans.Dispose()
        End Using

    End Sub

End Module
