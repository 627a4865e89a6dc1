' Recalculates the drawn height of an elevation marker block on a longitudinal profile from a
' grade, and moves the related drawing objects with it. In one transaction it selects the matching
' marker blocks, reads their extended data and finds the terrain marker with the same identifier.
' For the marker whose identifier equals oib_r, it computes a new Y from the horizontal distance
' to a reference point. Lines that end at the marker's old position are moved to the matching
' offsets of the new Y, and labelled texts get the new elevation, depth and grade. The marker is
' moved last because every endpoint test compares against its old position.
Imports System.Runtime.InteropServices
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Windows.Forms.Application
Imports Teigha.Colors
Imports Bricscad.EditorInput
Imports System.Management

Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' pad_r is a grade in percent, applied over the horizontal distance from pozicija_Prvog.
    ''' prvilildrugi = "PRVI" makes the height rise towards the marker and any other value makes it
    ''' fall; FLIP_UZDUZNI_PUBLIC = "1" swaps both directions. tocka_pointera and visina_kote_P link
    ''' drawing Y to elevation, so a point at tocka_pointera.Y reads as visina_kote_P. d_iskopa is a
    ''' vertical drop below the marker, used for DEBS lines and for the TDIL depth text.
    ''' </summary>
    Sub racunanje_kote_nivilete(oib_r As String, lejer_r As String, pad_r As Double, ByVal pozicija_Prvog As Point3d, d_iskopa As Double, tocka_pointera As Point3d, visina_kote_P As Double, prvilildrugi As String, ByVal nak_promjeni_kotu As String)
        ' Holds the offset of the DEBS line below the drop. It stays 0 unless a DEBS line is
        ' matched, and the TDIL depth text reads it later, so the line loop must run before the
        ' text loop.
        Dim vrijednost_geodretske_str_dodani_pad As Double = 0
        Dim sirina_N_t As String = "0"
        Dim sirina_N As String = "0"
        Dim debljina_cijevi_o_t As String = "0"
        Dim debljina_cijevi_o As String = "0"
        Dim debljina_cijevi_u_t As String = "0"
        Dim debljina_cijevi_u As String = "0"
        Dim visina_cijevi_o_t As String = "0"
        Dim visina_cijevi_o As String = "0"
        ' The _t strings come from the marker block's extended data. The unsuffixed strings are
        ' overwritten by every line and text read further down.
        Dim ID_OD_t As String = "0"
        Dim ID_OD As String = "0"
        Dim debljina_stijenke_t As String = "0"
        Dim debljina_stijenke As String = "0"
        Dim teme_cijevi_t As String = "0"
        Dim teme_cijevi As String = "0"

        ' Rounded elevation of the moved marker, passed on to pomakni_kote_ostalih_uzduznih at the
        ' end.
        Dim nova_kota As Double

        Dim vr As Point3d

        ' Position of the terrain marker with the same identifier. It keeps its earlier or default
        ' value when none matches, which ima_teren guards against for the depth text.
        Dim vr_odbaci As Point3d

        Dim point2 As String
        Dim point2_plus As String
        ' New drawing Y of the marker, rounded to two decimals.
        Dim visina_N_t_dodani_pad As Double

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''PETLJA- POMICE SVE ELEMENTE UZDUZNOG PROFILA PREMA NOVOJ KOTI
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim mgdDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = mgdDoc.Database

        ' All edits share this transaction, and none is kept unless Commit at the end is reached.
        Using ThisTran As Transaction = db.TransactionManager.StartTransaction()


            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''''''''''''UZ REF KOTE NA POINTERU

            Dim ids As New ObjectIdCollection
            ' Filter for block references named ESSO_KI that carry the given extended-data
            ' application names. The search is not limited to a layer; each found block's own
            ' layer drives every later lookup.
            Dim tvs(2) As TypedValue
            tvs.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KI"), 0)
            tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, lejer_r & "_P"), 1)
            tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)

            Dim sf As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(tvs)
            Dim ed As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            ' SelectAll searches the whole drawing without prompting. Any status other than OK,
            ' such as no match, skips all the work and only commits an empty transaction.
            Dim pr As Bricscad.EditorInput.PromptSelectionResult = ed.SelectAll(sf)
            If pr.Status = Bricscad.EditorInput.PromptStatus.OK Then
                Dim gg As Bricscad.EditorInput.SelectionSet = pr.Value
                ids = New ObjectIdCollection(gg.GetObjectIds())
                For Each obj As Object In ids
                    ' Opened for write because its Position is reset after its lines and texts
                    ' have been moved. It is cast directly to BlockReference.
                    Dim acEnt As Entity = ThisTran.GetObject(obj, OpenMode.ForWrite)
                    Dim objekt_kote As BlockReference = acEnt
                    vr = objekt_kote.Position
                    Dim i_k As Integer = 0
                    ' The application name is built from the block's layer, so extended data
                    ' stored under any other name is not seen. The first entry of the returned
                    ' buffer is the application name, which is why index 0 is skipped below and
                    ' indices 1 to 6 fill the six _t strings in order.
                    Dim rbb As ResultBuffer = acEnt.GetXDataForApplication(objekt_kote.Layer & "_P")
                    If rbb Is Nothing Then
                        ' Disposing before Commit discards every change made so far in this call,
                        ' including markers moved in earlier iterations.
                        ThisTran.Dispose()
                        Exit Sub
                    End If
                    For Each tv As TypedValue In rbb
                        If i_k = 1 Then
                            ID_OD_t = tv.Value.ToString
                        ElseIf i_k = 2 Then
                            debljina_stijenke_t = tv.Value.ToString
                        ElseIf i_k = 3 Then
                            visina_cijevi_o_t = tv.Value.ToString
                        ElseIf i_k = 4 Then
                            debljina_cijevi_o_t = tv.Value.ToString
                        ElseIf i_k = 5 Then
                            debljina_cijevi_u_t = tv.Value.ToString
                        ElseIf i_k = 6 Then
                            teme_cijevi_t = tv.Value.ToString
                        End If
                        i_k = i_k + 1
                    Next
                    ' Formatting 0.6 with the current culture gives "0.6" or "0,6", and the second
                    ' character shows which decimal separator is in use. The strings are rewritten
                    ' to that separator because later they are used as numbers through implicit
                    ' conversion, which parses with the current culture. Example: "150.5" becomes
                    ' "150,5" under a comma culture.
                    Dim test_za_decimalu As Double = 0.6
                    If Mid(test_za_decimalu.ToString, 2, 1) = "." Then
                        ID_OD_t = ID_OD_t.Replace(",", ".")
                        debljina_stijenke_t = debljina_stijenke_t.Replace(",", ".")
                        visina_cijevi_o_t = visina_cijevi_o_t.Replace(",", ".")
                        debljina_cijevi_o_t = debljina_cijevi_o_t.Replace(",", ".")
                        debljina_cijevi_u_t = debljina_cijevi_u_t.Replace(",", ".")
                        teme_cijevi_t = teme_cijevi_t.Replace(",", ".")

                    End If

                    ' Same rewrite for cultures that use a comma; at most one of the two branches
                    ' can apply.
                    If Mid(test_za_decimalu.ToString, 2, 1) = "," Then
                        ID_OD_t = ID_OD_t.Replace(".", ",")
                        debljina_stijenke_t = debljina_stijenke_t.Replace(".", ",")
                        visina_cijevi_o_t = visina_cijevi_o_t.Replace(".", ",")
                        debljina_cijevi_o_t = debljina_cijevi_o_t.Replace(".", ",")
                        debljina_cijevi_u_t = debljina_cijevi_u_t.Replace(".", ",")
                        teme_cijevi_t = teme_cijevi_t.Replace(".", ",")
                    End If

                    '''''''''''''''''''''''''''''''''''''''''''''
                    '''''''''''''geodetska kota terena istog objekta
                    '''''''''''''''''''''''''''''''''''''''''''''
                    Dim ima_teren As Boolean = False
                    Dim ids3 As New ObjectIdCollection
                    ' Looks for the terrain marker (block ESSO_KT) on the same layer whose
                    ' extended-data identifier matches this marker's identifier.
                    Dim tvs3(3) As TypedValue
                    tvs3.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KT"), 0)
                    tvs3.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, objekt_kote.Layer & "_P"), 1)
                    tvs3.SetValue(New TypedValue(DxfCode.LayerName, objekt_kote.Layer), 2)
                    tvs3.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 3)

                    Dim sf3 As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(tvs3)
                    Dim ed3 As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                    Dim pr3 As Bricscad.EditorInput.PromptSelectionResult = ed3.SelectAll(sf3)
                    If pr3.Status = Bricscad.EditorInput.PromptStatus.OK Then
                        Dim gg3 As Bricscad.EditorInput.SelectionSet = pr3.Value
                        ids3 = New ObjectIdCollection(gg3.GetObjectIds())
                        For Each obj3 As Object In ids3
                            ' Opened read-only because terrain markers are not moved here.
                            Dim acEnt3 As Entity = ThisTran.GetObject(obj3, OpenMode.ForRead)
                            Dim objekt_kote_terena As BlockReference = acEnt3
                            Dim i_k3 As Integer = 0
                            Dim rbb3 As ResultBuffer = acEnt3.GetXDataForApplication(objekt_kote.Layer & "_P")
                            ' A terrain marker without this application's data aborts the whole
                            ' call the same way.
                            If rbb3 Is Nothing Then
                                ThisTran.Dispose()
                                Exit Sub
                            End If
                            Dim id_kote_terena As String = ""
                            For Each tv As TypedValue In rbb3
                                If i_k3 = 1 Then
                                    id_kote_terena = tv.Value.ToString
                                End If
                                i_k3 = i_k3 + 1
                            Next
                            ' If several terrain markers carry the same identifier, the last one
                            ' enumerated wins.
                            If id_kote_terena = ID_OD_t Then
                                vr_odbaci = objekt_kote_terena.Position
                                ima_teren = True
                            End If
                        Next
                    End If

                    ' Only a marker whose identifier equals oib_r is moved; the other selected
                    ' markers are just read.
                    If oib_r = ID_OD_t Then

                        '1 promjene kote nivelete
                        ''''''''
                        '' za pointer kote a kasnije za ostale geodetske kote
                        ''''''''''''''''''''''''''''

                        Dim pomak_vrh_pro_rt As Double = Math.Abs((vr.X - pozicija_Prvog.X) * skala_racunanje)

                        ' pomak_vrh_pro_rt is the absolute X distance to pozicija_Prvog scaled by
                        ' skala_racunanje, so the direction comes only from prvilildrugi and the
                        ' flip flag. Example: pozicija_Prvog.Y = 100, scaled distance 50 and pad_r
                        ' = 2 give 100 + 50·2/100 = 101.00 for PRVI, or 99.00 in the other
                        ' direction.
                        If prvilildrugi = "PRVI" Then
                            visina_N_t_dodani_pad = Math.Round(pozicija_Prvog.Y + pomak_vrh_pro_rt * pad_r / 100, 2)
                            If FLIP_UZDUZNI_PUBLIC = "1" Then
                                visina_N_t_dodani_pad = Math.Round(pozicija_Prvog.Y - pomak_vrh_pro_rt * pad_r / 100, 2)
                            End If

                        Else
                            visina_N_t_dodani_pad = Math.Round(pozicija_Prvog.Y - pomak_vrh_pro_rt * pad_r / 100, 2)
                            If FLIP_UZDUZNI_PUBLIC = "1" Then
                                visina_N_t_dodani_pad = Math.Round(pozicija_Prvog.Y + pomak_vrh_pro_rt * pad_r / 100, 2)
                            End If
                        End If

                        ' Only Y changes: X stays at the marker and Z is forced to 0.
                        Dim position_t_dodani_pad As Point3d = New Point3d(objekt_kote.Position.X, visina_N_t_dodani_pad, 0)

                        ' Converts drawing Y to elevation. With new Y 101, tocka_pointera.Y 95 and
                        ' visina_kote_P 120, the result is 101 − 95 + 120 = 126.00.
                        nova_kota = Math.Round(position_t_dodani_pad.Y - tocka_pointera.Y + visina_kote_P, 2)


                        Dim ids1 As New ObjectIdCollection
                        Dim tvs1(1) As TypedValue
                        ' Selects every line carrying this layer's extended data, on any layer.
                        ' Which lines belong to the marker is decided by their end points, not by
                        ' their identifier.
                        tvs1.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                        tvs1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, objekt_kote.Layer & "_P"), 1)

                        Dim sf1 As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(tvs1)
                        Dim ed1 As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim pr1 As Bricscad.EditorInput.PromptSelectionResult = ed1.SelectAll(sf1)
                        If pr1.Status = Bricscad.EditorInput.PromptStatus.OK Then
                            Dim gg1 As Bricscad.EditorInput.SelectionSet = pr1.Value
                            ids1 = New ObjectIdCollection(gg1.GetObjectIds())
                            For Each obj1 As Object In ids1
                                ' Each line's extended data overwrites the shared unsuffixed
                                ' strings, so inside this loop only the values of the line being
                                ' tested are current.
                                Dim acEnt1 As Entity = ThisTran.GetObject(obj1, OpenMode.ForWrite)
                                Dim line1 As Line = acEnt1
                                Dim i_k1 As Integer = 0
                                Dim rbb1 As ResultBuffer = acEnt1.GetXDataForApplication(objekt_kote.Layer & "_P")
                                ' A line without this application's data aborts the whole call and
                                ' discards all changes made so far.
                                If rbb1 Is Nothing Then
                                    ThisTran.Dispose()
                                    Exit Sub
                                End If
                                For Each tv As TypedValue In rbb1
                                    If i_k1 = 1 Then
                                        ID_OD = tv.Value.ToString
                                    ElseIf i_k1 = 2 Then
                                        debljina_stijenke = tv.Value.ToString
                                    ElseIf i_k1 = 3 Then
                                        visina_cijevi_o = tv.Value.ToString
                                    ElseIf i_k1 = 4 Then
                                        debljina_cijevi_o = tv.Value.ToString
                                    ElseIf i_k1 = 5 Then
                                        debljina_cijevi_u = tv.Value.ToString
                                    ElseIf i_k1 = 6 Then
                                        teme_cijevi = tv.Value.ToString
                                    End If
                                    i_k1 = i_k1 + 1
                                Next


                                ' Same separator rewrite, needed because point2_plus and
                                ' visina_cijevi_o are multiplied as numbers below.
                                Dim test_za_decimalu1 As Double = 0.6
                                If Mid(test_za_decimalu1.ToString, 2, 1) = "." Then

                                    ID_OD = ID_OD.Replace(",", ".")
                                    debljina_stijenke = debljina_stijenke.Replace(",", ".")
                                    visina_cijevi_o = visina_cijevi_o.Replace(",", ".")
                                    debljina_cijevi_o = debljina_cijevi_o.Replace(",", ".")
                                    debljina_cijevi_u = debljina_cijevi_u.Replace(",", ".")
                                    teme_cijevi = teme_cijevi.Replace(",", ".")
                                End If

                                If Mid(test_za_decimalu1.ToString, 2, 1) = "," Then
                                    ID_OD = ID_OD.Replace(".", ",")
                                    debljina_stijenke = debljina_stijenke.Replace(".", ",")
                                    visina_cijevi_o = visina_cijevi_o.Replace(".", ",")
                                    debljina_cijevi_o = debljina_cijevi_o.Replace(".", ",")
                                    debljina_cijevi_u = debljina_cijevi_u.Replace(".", ",")
                                    teme_cijevi = teme_cijevi.Replace(".", ",")
                                End If

                                point2 = "ID"
                                point2_plus = "0"
                                ' Index 4 chooses whether the offset is measured as ID or OD. With
                                ' any other value, the offset is "0" and the ID cases apply.
                                ' point2_plus and visina_cijevi_o are scaled by 0.001 wherever
                                ' they are used.
                                If debljina_cijevi_o = "ID" Or debljina_cijevi_o = "OD" Then
                                    point2 = debljina_cijevi_o
                                    point2_plus = debljina_cijevi_u
                                Else
                                    point2 = "ID"
                                    point2_plus = "0"
                                End If

                                If debljina_stijenke = "DEBS" Then
                                    ' A line belongs to the marker when its end point, rounded to
                                    ' two decimals, lies at the marker's X and at the old Y minus
                                    ' the drop and the offset; the start point stays where it is.
                                    ' Example: old Y 100, d_iskopa 1.2 and point2_plus 150 match
                                    ' an end Y of 98.65, which moves to 101 − 1.35 = 99.65.
                                    If Math.Round(line1.EndPoint.Y, 2) = Math.Round(objekt_kote.Position.Y - d_iskopa - point2_plus * 0.001, 2) And Math.Round(line1.EndPoint.X, 2) = Math.Round(objekt_kote.Position.X, 2) Then
                                        line1.EndPoint = New Point3d(objekt_kote.Position.X, position_t_dodani_pad.Y - d_iskopa - point2_plus * 0.001, 0)
                                        ' Remembered so the TDIL depth text can add the same
                                        ' offset.
                                        vrijednost_geodretske_str_dodani_pad = (point2_plus * 0.001)
                                    End If

                                End If
                                '''''''''''''''''''''''''''''''''''''''''''''
                                '''''''''''''debljina cijevi
                                '''''''''''''''''''''''''''''''''''''''''''''

                                If debljina_stijenke = "DLC" Then
                                    ' A DLC line ends exactly at the marker and is moved to the
                                    ' new Y.
                                    If Math.Round(line1.EndPoint.Y, 2) = Math.Round(objekt_kote.Position.Y, 2) And Math.Round(line1.EndPoint.X, 2) = Math.Round(objekt_kote.Position.X, 2) Then
                                        line1.EndPoint = New Point3d(objekt_kote.Position.X, position_t_dodani_pad.Y, 0)

                                        ' Both helpers receive the line's identifier,
                                        ' vrati_pad_micanje_kota and the layer; the second gets
                                        ' the layer with the _T_CIJEVI suffix.
                                        promjeni_podatke_CIJEVI(ID_OD, vrati_pad_micanje_kota, objekt_kote.Layer)
                                        promjeni_podatke_tekst_CIJEVI(ID_OD, vrati_pad_micanje_kota, objekt_kote.Layer & "_T_CIJEVI")

                                    End If
                                End If

                                If debljina_stijenke = "DLC1" Then
                                    ' A DLC1 line ends one offset below the marker and keeps that
                                    ' offset at the new Y.
                                    If Math.Round(line1.EndPoint.Y, 2) = Math.Round(objekt_kote.Position.Y - point2_plus * 0.001, 2) And Math.Round(line1.EndPoint.X, 2) = Math.Round(objekt_kote.Position.X, 2) Then
                                        line1.EndPoint = New Point3d(objekt_kote.Position.X, position_t_dodani_pad.Y - point2_plus * 0.001, 0)
                                    End If
                                End If

                                If debljina_stijenke = "GLC" Then
                                    ' A GLC line ends above the marker by the scaled
                                    ' visina_cijevi_o, either at that height or twice the offset
                                    ' lower. For example, height 300 and offset 20 match ends at
                                    ' old Y + 0.30 or old Y + 0.26.
                                    If Math.Round(line1.EndPoint.Y, 2) = Math.Round(objekt_kote.Position.Y + visina_cijevi_o * 0.001 - point2_plus * 0.001 * 2, 2) And Math.Round(line1.EndPoint.X, 2) = Math.Round(objekt_kote.Position.X, 2) Or
                                    Math.Round(line1.EndPoint.Y, 2) = Math.Round(objekt_kote.Position.Y + visina_cijevi_o * 0.001, 2) And Math.Round(line1.EndPoint.X, 2) = Math.Round(objekt_kote.Position.X, 2) Then
                                        ' ID puts the end at the full height, and OD puts it twice
                                        ' the offset lower, whichever of the two old positions
                                        ' matched.
                                        If point2 = "ID" Then
                                            line1.EndPoint = New Point3d(objekt_kote.Position.X, position_t_dodani_pad.Y + visina_cijevi_o * 0.001, 0)
                                        End If
                                        If point2 = "OD" Then
                                            line1.EndPoint = New Point3d(objekt_kote.Position.X, position_t_dodani_pad.Y + visina_cijevi_o * 0.001 - point2_plus * 0.001 * 2, 0)
                                        End If
                                    End If
                                End If

                                If debljina_stijenke = "GLC1" Then
                                    ' A GLC1 line matches an end at the height minus or plus one
                                    ' offset. ID moves it to the height plus the offset, and OD to
                                    ' the height minus the offset.
                                    If Math.Round(line1.EndPoint.Y, 2) = Math.Round(objekt_kote.Position.Y + visina_cijevi_o * 0.001 - point2_plus * 0.001, 2) And Math.Round(line1.EndPoint.X, 2) = Math.Round(objekt_kote.Position.X, 2) Or
                                        Math.Round(line1.EndPoint.Y, 2) = Math.Round(objekt_kote.Position.Y + visina_cijevi_o * 0.001 + point2_plus * 0.001, 2) And Math.Round(line1.EndPoint.X, 2) = Math.Round(objekt_kote.Position.X, 2) Then
                                        If point2 = "ID" Then
                                            line1.EndPoint = New Point3d(objekt_kote.Position.X, position_t_dodani_pad.Y + visina_cijevi_o * 0.001 + point2_plus * 0.001, 0)
                                        End If
                                        If point2 = "OD" Then
                                            line1.EndPoint = New Point3d(objekt_kote.Position.X, position_t_dodani_pad.Y + visina_cijevi_o * 0.001 - point2_plus * 0.001, 0)
                                        End If
                                    End If
                                End If
                            Next

                        End If

                        '''''''''''''''''''''''''''''''''''''


                        '''''''''''''''''''''''''''''''''
                        ''tedt kote geodetske  KOTE  KOTE KOTE
                        '''''''''''''''''''''''''''''''''
                        ''''''''''''''''''''''''''''''''''
                        ''' ovjde idu i ostale kote
                        Dim ids2 As New ObjectIdCollection
                        Dim tvs2(1) As TypedValue

                        ' Next come all texts carrying this layer's extended data. They are
                        ' matched to the marker by identifier, not by position.
                        tvs2.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                        tvs2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, objekt_kote.Layer & "_P"), 1)


                        Dim sf2 As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(tvs2)
                        Dim ed2 As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim pr2 As Bricscad.EditorInput.PromptSelectionResult = ed2.SelectAll(sf2)
                        If pr2.Status = Bricscad.EditorInput.PromptStatus.OK Then
                            Dim gg2 As Bricscad.EditorInput.SelectionSet = pr2.Value
                            ids2 = New ObjectIdCollection(gg2.GetObjectIds())
                            For Each obj2 As Object In ids2
                                ' Opened for write because TextString is replaced for the TKN,
                                ' TDIL and PC labels.
                                Dim acEnt2 As Entity = ThisTran.GetObject(obj2, OpenMode.ForWrite)
                                Dim text2 As DBText = acEnt2
                                Dim i_k2 As Integer = 0
                                Dim rbb2 As ResultBuffer = acEnt2.GetXDataForApplication(objekt_kote.Layer & "_P")
                                ' A text without this application's data also aborts the call and
                                ' discards all earlier moves.
                                If rbb2 Is Nothing Then
                                    ThisTran.Dispose()
                                    Exit Sub
                                End If
                                For Each tv As TypedValue In rbb2
                                    If i_k2 = 1 Then
                                        ID_OD = tv.Value.ToString
                                    ElseIf i_k2 = 2 Then
                                        debljina_stijenke = tv.Value.ToString
                                    ElseIf i_k2 = 3 Then
                                        visina_cijevi_o = tv.Value.ToString
                                    ElseIf i_k2 = 4 Then
                                        debljina_cijevi_o = tv.Value.ToString
                                    ElseIf i_k2 = 5 Then
                                        debljina_cijevi_u = tv.Value.ToString
                                    ElseIf i_k2 = 6 Then
                                        teme_cijevi = tv.Value.ToString
                                    End If
                                    i_k2 = i_k2 + 1
                                Next
                                ' Same separator rewrite, done for each text's own extended data.
                                Dim test_za_decimalu2 As Double = 0.6
                                If Mid(test_za_decimalu2.ToString, 2, 1) = "." Then
                                    ID_OD = ID_OD.Replace(",", ".")
                                    debljina_stijenke = debljina_stijenke.Replace(",", ".")
                                    visina_cijevi_o = visina_cijevi_o.Replace(",", ".")
                                    debljina_cijevi_o = debljina_cijevi_o.Replace(",", ".")
                                    debljina_cijevi_u = debljina_cijevi_u.Replace(",", ".")
                                    teme_cijevi = teme_cijevi.Replace(",", ".")

                                End If

                                If Mid(test_za_decimalu2.ToString, 2, 1) = "," Then
                                    ID_OD = ID_OD.Replace(".", ",")
                                    debljina_stijenke = debljina_stijenke.Replace(".", ",")
                                    visina_cijevi_o = visina_cijevi_o.Replace(".", ",")
                                    debljina_cijevi_o = debljina_cijevi_o.Replace(".", ",")
                                    debljina_cijevi_u = debljina_cijevi_u.Replace(".", ",")
                                    teme_cijevi = teme_cijevi.Replace(".", ",")
                                End If

                                '1 promjene kote nivelete
                                '''''''''''''''''''''''''''''''''''''''''''''''''''''
                                '''pomicanje geodetske kote za iznos iskopupad = d_iskop + pad micanje pointera
                                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                                '''''''''''''''''''''''''''''''''''''''''''''''''


                                If debljina_stijenke = "TKN" And ID_OD_t = ID_OD Then
                                    ' Assigning a Double to TextString converts it with the
                                    ' current culture, and the next line parses it back and
                                    ' formats it to two decimals. The value equals nova_kota
                                    ' before rounding.
                                    text2.TextString = position_t_dodani_pad.Y - tocka_pointera.Y + visina_kote_P
                                    text2.TextString = Format(CDbl(text2.TextString), "0.00")
                                End If

                                ' The depth label is written only when a terrain marker with the
                                ' same identifier was found.
                                If debljina_stijenke = "TDIL" And ID_OD_t = ID_OD And ima_teren Then
                                    ' The pointer terms cancel, leaving terrain Y − new Y +
                                    ' d_iskopa + DEBS offset. Example: terrain Y 103, new Y 101,
                                    ' d_iskopa 1.2 and offset 0.15 give 3.35.
                                    text2.TextString = vr_odbaci.Y - tocka_pointera.Y + visina_kote_P - (position_t_dodani_pad.Y - tocka_pointera.Y + visina_kote_P) + d_iskopa + vrijednost_geodretske_str_dodani_pad
                                    text2.TextString = Format(CDbl(text2.TextString), "0.00")
                                End If

                                If debljina_stijenke = "PC" And ID_OD_t = ID_OD Then
                                    ' The grade label takes vrati_pad_micanje_kota. round_posto
                                    ' selects 2, 3 or 4 decimals, and any other value leaves the
                                    ' converted text unformatted.
                                    text2.TextString = vrati_pad_micanje_kota
                                    If round_posto = 2 Then
                                        text2.TextString = Format(CDbl(text2.TextString), "0.00")
                                    End If
                                    If round_posto = 3 Then
                                        text2.TextString = Format(CDbl(text2.TextString), "0.000")
                                    End If
                                    If round_posto = 4 Then
                                        text2.TextString = Format(CDbl(text2.TextString), "0.0000")
                                    End If
                                End If

                            Next

                            Dim vrijednost_geodretske_str_terena As String
                            ' Same elevation as the TKN text, formatted to two decimals. It is
                            ' passed to promjeni_podatke_ro with the terrain marker's unformatted
                            ' Y, and this call is skipped when the text selection finds nothing.
                            vrijednost_geodretske_str_terena = position_t_dodani_pad.Y - tocka_pointera.Y + visina_kote_P
                            vrijednost_geodretske_str_terena = Format(CDbl(vrijednost_geodretske_str_terena), "0.00")
                            promjeni_podatke_ro(ID_OD_t, CStr(vr_odbaci.Y), vrijednost_geodretske_str_terena, "KN", objekt_kote.Layer)

                        End If

                        ' The marker is moved only now, after every line test has used the old
                        ' position. Moving it earlier would stop the endpoint matches. Afterwards
                        ' the identifier, layer and rounded elevation go to
                        ' pomakni_kote_ostalih_uzduznih.
                        objekt_kote.Position = New Point3d(objekt_kote.Position.X, position_t_dodani_pad.Y, 0)

                        ''''''''''''''''''''''''''''''''''''''''''''
                        '''''kote ostalih uzduznih profila
                        ''''''''''proSJECI
                        pomakni_kote_ostalih_uzduznih(ID_OD_t, objekt_kote.Layer, "KN", nova_kota)
                        '''''''''''''''''''''''''''''''''''''''''

                    End If
                Next

            End If


            ' Commit keeps every move and text change; the Using block then disposes the
            ' transaction again.
            ThisTran.Commit()
            ThisTran.Dispose()
        End Using


        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''KRAJ  PETLJA- PROMJENI KOTE LINIJU VEZE I  T KO

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    End Sub

End Module
