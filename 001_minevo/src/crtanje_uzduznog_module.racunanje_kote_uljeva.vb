' Recomputes the drawing height of each selected ESSO_KU block reference from a slope and moves
' the line geometry and texts tied to it. For each block it reads the identifier and pipe fields
' from its extended data and finds the ESSO_KT block on the same layer with the same identifier.
' It then derives a new Y from the first point, the horizontal distance and the slope, and
' rewrites matching line start points and elevation, depth and slope texts. All work runs in one
' transaction on the active drawing. The block itself is moved last, because every matching test
' compares against its old position.
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports Teigha.Colors
Imports System.IO.Directory
Imports System.IO.Path
Imports Newtonsoft.Json

Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' No return type is declared, so the result is an Object holding a Boolean: True when an
    ''' entity without the expected extended data stops the run, and False after the commit. pad_r
    ''' is a percentage. prvilildrugi equal to "PRVI" makes Y grow with distance, and any other
    ''' value makes it fall. FLIP_UZDUZNI_PUBLIC = "1" swaps both directions.
    ''' </summary>
    Public Function racunanje_kote_uljeva(ByVal oib_r As String, ByVal lejer_r As String, ByVal pad_r As Double, ByVal pozicija_Prvog As Point3d, ByVal d_iskopa As Double, ByVal tocka_pointera As Point3d, ByVal visina_kote_P As Double, ByVal prvilildrugi As String, ByVal nak_promjeni_kotu As String)
        ' Extra depth taken from a matched DEBS line's offset. It is reset for every block and
        ' added into the TDID depth text.
        Dim visinski_pomak As Double = 0
        ' The _KU fields start as "0" so that the Replace calls below never meet Nothing when the
        ' extended data has fewer than seven items. They always hold the current block's own
        ' values.
        Dim CD_SS_KU As String = "0"
        Dim CD_SS As String
        Dim vrsta_cijevi_KU As String = "0"
        Dim vrsta_cijevi As String
        Dim PROMJER_SS_KU As String = "0"
        Dim PROMJER_SS As String
        Dim materijal_SS_KU As String = "0"
        Dim materijal_SS As String
        Dim oznaka_tablice_KU As String = "0"
        Dim oznaka_tablice As String
        Dim ID_ID_SS_KU As String = "0"
        ' The fields without the _KU suffix are shared by every line and text read below. An
        ' entity with a shorter data list keeps the values of the entity read before it.
        CD_SS = "0"
        vrsta_cijevi = "0"
        PROMJER_SS = "0"
        materijal_SS = "0"
        oznaka_tablice = "0"
        Dim ID_ID_SS As String = "0"
        Dim openedDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = openedDoc.Database
        ' Each early Return disposes this transaction without committing it. That discards every
        ' change already made in this call, including moves of blocks handled earlier in the loop.
        Using transakcija = db.TransactionManager.StartTransaction
            Dim prefilter As ObjectIdCollection = New ObjectIdCollection
            ' The filter requires block name ESSO_KU plus extended data registered under both
            ' lejer_r & "_P" and oib_r.
            Dim acTypValAr(2) As TypedValue
            acTypValAr.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KU"), 0)
            acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, lejer_r & "_P"), 1)
            acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)
            Dim acSelFtr As SelectionFilter = New SelectionFilter(acTypValAr)
            Dim acSSPrompt As PromptSelectionResult
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            acSSPrompt = ed.SelectAll(acSelFtr)
            If acSSPrompt.Status = PromptStatus.OK Then
                Dim SSet As SelectionSet = acSSPrompt.Value
                prefilter = New ObjectIdCollection(SSet.GetObjectIds)
                For Each oID As ObjectId In prefilter
                    ' Opened for write because Position is replaced at the end of this loop body.
                    ' The implicit narrowing to BlockReference relies on the block-name filter
                    ' returning only block references.
                    Dim ent = DirectCast(transakcija.GetObject(oID, OpenMode.ForWrite), Entity)
                    Dim BR1 As BlockReference = ent
                    Dim ResBuf As ResultBuffer
                    Dim oneBloc_Cnt As Integer = 0
                    ' Captured before anything moves. Its X is the horizontal station used for the
                    ' slope distance.
                    Dim pozicija_bloka_P As Point3d = BR1.Position
                    visinski_pomak = 0
                    ' The data is read under the block's own layer name plus "_P", not under
                    ' lejer_r. If that application holds nothing for this block, the whole call
                    ' aborts and returns True.
                    ResBuf = ent.GetXDataForApplication(BR1.Layer & "_P")
                    If ResBuf Is Nothing Then
                        transakcija.Dispose()
                        Return True
                    Else
                        ' Item 0 is skipped. Items 1 to 6 fill, in order, the identifier, pipe
                        ' kind, diameter, material, table mark and ID. Items after 6 are ignored.
                        For Each TypVal As TypedValue In ResBuf
                            If oneBloc_Cnt = 1 Then CD_SS_KU = TypVal.Value.ToString
                            If oneBloc_Cnt = 2 Then vrsta_cijevi_KU = TypVal.Value.ToString
                            If oneBloc_Cnt = 3 Then PROMJER_SS_KU = TypVal.Value.ToString
                            If oneBloc_Cnt = 4 Then materijal_SS_KU = TypVal.Value.ToString
                            If oneBloc_Cnt = 5 Then oznaka_tablice_KU = TypVal.Value.ToString
                            If oneBloc_Cnt = 6 Then ID_ID_SS_KU = TypVal.Value.ToString
                            oneBloc_Cnt = oneBloc_Cnt + 1
                        Next
                    End If
                    ' Formatting 0.6 with the current culture gives "0.6" or "0,6", so the second
                    ' character reveals the decimal separator. All stored strings are rewritten to
                    ' use that separator, so later implicit string-to-Double conversions parse
                    ' them. Example: under a comma culture, "1.25" becomes "1,25".
                    Dim decimalni As Double = 0.6
                    If Mid(decimalni.ToString, 2, 1) = "." Then
                        CD_SS_KU = CD_SS_KU.Replace(",", ".")
                        vrsta_cijevi_KU = vrsta_cijevi_KU.Replace(",", ".")
                        PROMJER_SS_KU = PROMJER_SS_KU.Replace(",", ".")
                        materijal_SS_KU = materijal_SS_KU.Replace(",", ".")
                        oznaka_tablice_KU = oznaka_tablice_KU.Replace(",", ".")
                        ID_ID_SS_KU = ID_ID_SS_KU.Replace(",", ".")
                    End If
                    If Mid(decimalni.ToString, 2, 1) = "," Then
                        CD_SS_KU = CD_SS_KU.Replace(".", ",")
                        vrsta_cijevi_KU = vrsta_cijevi_KU.Replace(".", ",")
                        PROMJER_SS_KU = PROMJER_SS_KU.Replace(".", ",")
                        materijal_SS_KU = materijal_SS_KU.Replace(".", ",")
                        oznaka_tablice_KU = oznaka_tablice_KU.Replace(".", ",")
                        ID_ID_SS_KU = ID_ID_SS_KU.Replace(".", ",")
                    End If
                    ' Second search: ESSO_KT blocks on this block's layer that carry both
                    ' application names. The one whose item 1 equals this block's identifier
                    ' supplies the reference position.
                    Dim prefilter_P As ObjectIdCollection = New ObjectIdCollection
                    ' Stays at the origin, with Y 0, when no ESSO_KT block matches. That 0 then
                    ' flows into the TDID text and into promjeni_podatke_ro.
                    Dim pozicija_bloka_P_P As Point3d = Point3d.Origin
                    Dim acTypValAr_P(3) As TypedValue
                    acTypValAr_P.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KT"), 0)
                    acTypValAr_P.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, BR1.Layer & "_P"), 1)
                    acTypValAr_P.SetValue(New TypedValue(DxfCode.LayerName, BR1.Layer), 2)
                    acTypValAr_P.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 3)
                    Dim acSelFtr_P As SelectionFilter = New SelectionFilter(acTypValAr_P)
                    Dim acSSPrompt_P As PromptSelectionResult
                    Dim ed_P As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                    acSSPrompt_P = ed_P.SelectAll(acSelFtr_P)
                    If acSSPrompt_P.Status = PromptStatus.OK Then
                        Dim SSet_P As SelectionSet = acSSPrompt_P.Value
                        prefilter_P = New ObjectIdCollection(SSet_P.GetObjectIds)
                        For Each oID_P As ObjectId In prefilter_P
                            ' Read only, because only the position of these blocks is used.
                            Dim ent_P = DirectCast(transakcija.GetObject(oID_P, OpenMode.ForRead), Entity)
                            Dim BR1_P As BlockReference = ent_P
                            Dim ResBuf_P As ResultBuffer
                            Dim oneBloc_Cnt_P As Integer = 0
                            ' An ESSO_KT block with no data under this layer's application aborts
                            ' the whole call in the same way as above.
                            ResBuf_P = ent_P.GetXDataForApplication(BR1.Layer & "_P")
                            If ResBuf_P Is Nothing Then
                                transakcija.Dispose()
                                Return True
                            Else
                                Dim stanje_SGDID_psa_P As String = ""
                                For Each TypVal_P As TypedValue In ResBuf_P
                                    If oneBloc_Cnt_P = 1 Then stanje_SGDID_psa_P = TypVal_P.Value.ToString
                                    oneBloc_Cnt_P = oneBloc_Cnt_P + 1
                                Next
                                ' When several blocks share the identifier, the last one in
                                ' selection order wins.
                                If stanje_SGDID_psa_P = CD_SS_KU Then
                                    pozicija_bloka_P_P = BR1_P.Position
                                End If
                            End If
                        Next
                    End If
                    Dim tocka_kote_P As Double
                    ' Only blocks whose own identifier equals oib_r are recomputed. Every other
                    ' selected block is opened but left unchanged.
                    If oib_r = CD_SS_KU Then
                        Dim UdaljenostPR As Double
                        ' Example: block X 120, first point X 100 and skala_racunanje 1 give a
                        ' distance of 20. With pad_r 2, the rise is 20 * 2 / 100 = 0.4. For "PRVI"
                        ' and a first point at Y 100, tocka_pod is 100.4; otherwise it is 99.6.
                        ' FLIP_UZDUZNI_PUBLIC = "1" swaps these two results.
                        UdaljenostPR = Math.Abs((pozicija_bloka_P.X - pozicija_Prvog.X) * skala_racunanje)
                        Dim tocka_pod As Double
                        If prvilildrugi = "PRVI" Then
                            tocka_pod = Math.Round(pozicija_Prvog.Y + (UdaljenostPR * pad_r / 100), 2)
                            If FLIP_UZDUZNI_PUBLIC = "1" Then tocka_pod = Math.Round(pozicija_Prvog.Y - (UdaljenostPR * pad_r / 100), 2)
                        Else
                            tocka_pod = Math.Round(pozicija_Prvog.Y - (UdaljenostPR * pad_r / 100), 2)
                            If FLIP_UZDUZNI_PUBLIC = "1" Then tocka_pod = Math.Round(pozicija_Prvog.Y + (UdaljenostPR * pad_r / 100), 2)
                        End If
                        ' The new point keeps the block's X and forces Z to 0.
                        Dim tocka As Point3d = New Point3d(BR1.Position.X, tocka_pod, 0)
                        ' Converts drawing Y to an elevation, using tocka_pointera as the drawing
                        ' point whose elevation is visina_kote_P. Example: tocka.Y 100.4, pointer
                        ' Y 90 and visina_kote_P 150 give 160.4. The value goes to
                        ' pomakni_kote_ostalih_uzduznih below.
                        tocka_kote_P = Math.Round(tocka.Y - tocka_pointera.Y + visina_kote_P, 2)

                        ' POCETAK REFERENTNA KOTA DEONICE 
                        Dim prefilter_po_kote As ObjectIdCollection = New ObjectIdCollection
                        Dim acTypValAr_po_kote(1) As TypedValue
                        ' Selects every line carrying this layer's application. The loop never
                        ' compares identifiers, so a line is tied to this block only through the
                        ' position tests that follow.
                        acTypValAr_po_kote.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                        acTypValAr_po_kote.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, BR1.Layer & "_P"), 1)
                        Dim acSelFtr_po_kote As SelectionFilter = New SelectionFilter(acTypValAr_po_kote)
                        Dim acSSPrompt_po_kote As PromptSelectionResult
                        Dim ed_po_kote As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                        acSSPrompt_po_kote = ed_po_kote.SelectAll(acSelFtr_po_kote)
                        If acSSPrompt_po_kote.Status = PromptStatus.OK Then
                            Dim SSet_po_kote As SelectionSet = acSSPrompt_po_kote.Value
                            prefilter_po_kote = New ObjectIdCollection(SSet_po_kote.GetObjectIds)
                            For Each oID_po_kote As ObjectId In prefilter_po_kote
                                ' Opened for write because its start point may be replaced.
                                Dim ent_po_kote = DirectCast(transakcija.GetObject(oID_po_kote, OpenMode.ForWrite), Entity)
                                Dim BR1_po_kote As Line = ent_po_kote
                                Dim ResBuf_po_kote As ResultBuffer
                                Dim oneBloc_Cnt_po_kote As Integer = 0
                                ' A line with no data under this application aborts the whole call
                                ' and returns True.
                                ResBuf_po_kote = ent_po_kote.GetXDataForApplication(BR1.Layer & "_P")
                                If ResBuf_po_kote Is Nothing Then
                                    transakcija.Dispose()
                                    Return True
                                Else
                                    For Each TypVal_po_kote As TypedValue In ResBuf_po_kote
                                        If oneBloc_Cnt_po_kote = 1 Then CD_SS = TypVal_po_kote.Value.ToString
                                        If oneBloc_Cnt_po_kote = 2 Then vrsta_cijevi = TypVal_po_kote.Value.ToString
                                        If oneBloc_Cnt_po_kote = 3 Then PROMJER_SS = TypVal_po_kote.Value.ToString
                                        If oneBloc_Cnt_po_kote = 4 Then materijal_SS = TypVal_po_kote.Value.ToString
                                        If oneBloc_Cnt_po_kote = 5 Then oznaka_tablice = TypVal_po_kote.Value.ToString
                                        If oneBloc_Cnt_po_kote = 6 Then ID_ID_SS = TypVal_po_kote.Value.ToString
                                        oneBloc_Cnt_po_kote = oneBloc_Cnt_po_kote + 1
                                    Next
                                    Dim decimalni_po_kote As Double = 0.6
                                    If Mid(decimalni_po_kote.ToString, 2, 1) = "." Then
                                        CD_SS = CD_SS.Replace(",", ".")
                                        vrsta_cijevi = vrsta_cijevi.Replace(",", ".")
                                        PROMJER_SS = PROMJER_SS.Replace(",", ".")
                                        materijal_SS = materijal_SS.Replace(",", ".")
                                        oznaka_tablice = oznaka_tablice.Replace(",", ".")
                                        ID_ID_SS = ID_ID_SS.Replace(",", ".")
                                    End If
                                    If Mid(decimalni_po_kote.ToString, 2, 1) = "," Then
                                        CD_SS = CD_SS.Replace(".", ",")
                                        vrsta_cijevi = vrsta_cijevi.Replace(".", ",")
                                        PROMJER_SS = PROMJER_SS.Replace(".", ",")
                                        materijal_SS = materijal_SS.Replace(".", ",")
                                        oznaka_tablice = oznaka_tablice.Replace(".", ",")
                                        ID_ID_SS = ID_ID_SS.Replace(".", ",")
                                    End If
                                    ' Defaults for a material other than ID or OD: mode "ID" and
                                    ' offset "0", so every offset term below becomes zero.
                                    Dim tocka_ID_kod_deonice As String = "ID"
                                    Dim tocka_PROMJER_SS_kod_deonice As String = "0"
                                    ' For ID or OD, the table mark is used as a numeric offset. It
                                    ' is scaled by 0.001 wherever it appears, through implicit
                                    ' conversion to Double.
                                    If materijal_SS = "ID" Or materijal_SS = "OD" Then
                                        tocka_ID_kod_deonice = materijal_SS
                                        tocka_PROMJER_SS_kod_deonice = oznaka_tablice
                                    Else
                                        tocka_ID_kod_deonice = "ID"
                                        tocka_PROMJER_SS_kod_deonice = "0"
                                    End If
                                    ' Each pipe-kind branch tests whether the line's start point,
                                    ' rounded to two decimals, sits where that kind expects it
                                    ' relative to the block's old position. Only then is the start
                                    ' moved into the same relation with the new Y. This works
                                    ' because BR1.Position is not updated until after these loops.
                                    If vrsta_cijevi = "DEBS" Then
                                        ' DEBS starts d_iskopa plus the offset below the block.
                                        ' Example: block Y 100, d_iskopa 1.2 and offset "10"
                                        ' expect Y 98.79. With a new Y of 100.4, the start moves
                                        ' to 99.19.
                                        Dim tlocrt_debsXX As Boolean = Math.Round(BR1_po_kote.StartPoint.Y, 2) = Math.Round(BR1.Position.Y - d_iskopa - (tocka_PROMJER_SS_kod_deonice * 0.001), 2)
                                        Dim tlocrt_debsYY As Boolean = Math.Round(BR1_po_kote.StartPoint.X, 2) = Math.Round(BR1.Position.X, 2)
                                        If tlocrt_debsXX And tlocrt_debsYY Then
                                            BR1_po_kote.StartPoint = New Point3d(BR1.Position.X, (tocka.Y) - d_iskopa - (tocka_PROMJER_SS_kod_deonice * 0.001), 0)
                                            ' The matched offset is remembered so that the TDID
                                            ' depth text below includes it.
                                            visinski_pomak = tocka_PROMJER_SS_kod_deonice * 0.001
                                        End If
                                    End If
                                    ' DLC starts exactly at the block's Y. When it moves, the pipe
                                    ' data and the pipe texts on the layer's _T_CIJEVI application
                                    ' are updated with vrati_pad_micanje_kota, keyed by the line's
                                    ' identifier.
                                    If vrsta_cijevi = "DLC" Then
                                        Dim tlocrt_debsXX As Boolean = Math.Round(BR1_po_kote.StartPoint.Y, 2) = Math.Round(BR1.Position.Y, 2)
                                        Dim tlocrt_debsYY As Boolean = Math.Round(BR1_po_kote.StartPoint.X, 2) = Math.Round(BR1.Position.X, 2)
                                        If tlocrt_debsXX And tlocrt_debsYY Then
                                            BR1_po_kote.StartPoint = New Point3d(BR1.Position.X, tocka.Y, 0)
                                            promjeni_podatke_CIJEVI(CD_SS, vrati_pad_micanje_kota, BR1.Layer)
                                            promjeni_podatke_tekst_CIJEVI(CD_SS, vrati_pad_micanje_kota, BR1.Layer & "_T_CIJEVI")
                                        End If
                                    End If
                                    'STANJE A
                                    If vrsta_cijevi = "DLC1" Then
                                        ' DLC1 starts one offset below the block, and after the
                                        ' move it keeps that same distance below the new Y.
                                        Dim tlocrt_debsXX As Boolean = Math.Round(BR1_po_kote.StartPoint.Y, 2) = Math.Round(BR1.Position.Y - (tocka_PROMJER_SS_kod_deonice * 0.001), 2)
                                        Dim tlocrt_debsYY As Boolean = Math.Round(BR1_po_kote.StartPoint.X, 2) = Math.Round(BR1.Position.X, 2)
                                        If tlocrt_debsXX And tlocrt_debsYY Then BR1_po_kote.StartPoint = New Point3d(BR1.Position.X, (tocka.Y) - (tocka_PROMJER_SS_kod_deonice * 0.001), 0)
                                    End If
                                    If vrsta_cijevi = "GLC" Then
                                        ' GLC accepts two old start positions: the diameter above
                                        ' the block minus twice the offset, or exactly the
                                        ' diameter above the block. VB's And binds tighter than
                                        ' Or, so each pair is tested together.
                                        Dim tlocrt_debsXX As Boolean = Math.Round(BR1_po_kote.StartPoint.Y, 2) = Math.Round((BR1.Position.Y + (PROMJER_SS * 0.001) - (tocka_PROMJER_SS_kod_deonice * 0.001 * 2)), 2)
                                        Dim tlocrt_debsYY As Boolean = Math.Round(BR1_po_kote.StartPoint.X, 2) = Math.Round(BR1.Position.X, 2)
                                        Dim tlocrt_debsXX_DLC1 As Boolean = Math.Round(BR1_po_kote.StartPoint.Y, 2) = Math.Round(BR1.Position.Y + (PROMJER_SS * 0.001), 2)
                                        Dim tlocrt_debsYY_DLC1 As Boolean = Math.Round(BR1_po_kote.StartPoint.X, 2) = Math.Round(BR1.Position.X, 2)
                                        If tlocrt_debsXX And tlocrt_debsYY Or tlocrt_debsXX_DLC1 And tlocrt_debsYY_DLC1 Then
                                            ' Example: PROMJER_SS "300", offset "10", new Y 100.4.
                                            ' ID gives 100.4 + 0.3 = 100.7. OD gives 100.7 - 0.02
                                            ' = 100.68.
                                            If tocka_ID_kod_deonice = "ID" Then BR1_po_kote.StartPoint = New Point3d(BR1.Position.X, (tocka.Y) + (PROMJER_SS * 0.001), 0)
                                            If tocka_ID_kod_deonice = "OD" Then BR1_po_kote.StartPoint = New Point3d(BR1.Position.X, (tocka.Y) + (PROMJER_SS * 0.001) - (tocka_PROMJER_SS_kod_deonice * 0.001 * 2), 0)
                                        End If
                                    End If

                                    If vrsta_cijevi = "GLC1" Then
                                        ' GLC1 accepts a start at the diameter above the block,
                                        ' either one offset lower or one offset higher.
                                        Dim tlocrt_debsXX As Boolean = Math.Round(BR1_po_kote.StartPoint.Y, 2) = Math.Round((BR1.Position.Y + (PROMJER_SS * 0.001) - (tocka_PROMJER_SS_kod_deonice * 0.001)), 2)
                                        Dim tlocrt_debsYY As Boolean = Math.Round(BR1_po_kote.StartPoint.X, 2) = Math.Round(BR1.Position.X, 2)
                                        Dim tlocrt_debsND_GLC As Boolean = Math.Round(BR1_po_kote.StartPoint.Y, 2) = Math.Round((BR1.Position.Y + (PROMJER_SS * 0.001) + (tocka_PROMJER_SS_kod_deonice * 0.001)), 2)
                                        If tlocrt_debsXX And tlocrt_debsYY Or tlocrt_debsND_GLC And tlocrt_debsYY Then
                                            ' The new start is the diameter above the new Y. ID
                                            ' adds one offset and OD subtracts it.
                                            If tocka_ID_kod_deonice = "ID" Then BR1_po_kote.StartPoint = New Point3d(BR1.Position.X, (tocka.Y) + (PROMJER_SS * 0.001) + (tocka_PROMJER_SS_kod_deonice * 0.001), 0)
                                            If tocka_ID_kod_deonice = "OD" Then BR1_po_kote.StartPoint = New Point3d(BR1.Position.X, (tocka.Y) + (PROMJER_SS * 0.001) - (tocka_PROMJER_SS_kod_deonice * 0.001), 0)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        ' KRAJ REFERENTNA KOTA DEONICE 

                        Dim prefilter_po_text As ObjectIdCollection = New ObjectIdCollection
                        Dim acTypValAr_po_text(1) As TypedValue
                        ' Selects single-line text entities that carry this layer's application.
                        acTypValAr_po_text.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                        acTypValAr_po_text.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, BR1.Layer & "_P"), 1)
                        Dim acSelFtr_po_text As SelectionFilter = New SelectionFilter(acTypValAr_po_text)
                        Dim acSSPrompt_po_text As PromptSelectionResult
                        Dim ed_po_text As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                        acSSPrompt_po_text = ed_po_text.SelectAll(acSelFtr_po_text)
                        If acSSPrompt_po_text.Status = PromptStatus.OK Then
                            Dim SSet_po_text As SelectionSet = acSSPrompt_po_text.Value
                            prefilter_po_text = New ObjectIdCollection(SSet_po_text.GetObjectIds)
                            For Each oID_po_text As ObjectId In prefilter_po_text
                                Dim ent_po_text = DirectCast(transakcija.GetObject(oID_po_text, OpenMode.ForWrite), Entity)
                                Dim BR1_po_text As DBText = ent_po_text
                                Dim ResBuf_po_text As ResultBuffer
                                Dim oneBloc_Cnt_po_text As Integer = 0
                                ResBuf_po_text = ent_po_text.GetXDataForApplication(BR1.Layer & "_P")
                                If ResBuf_po_text Is Nothing Then
                                    transakcija.Dispose()
                                    Return True
                                Else
                                    ' Refills the same shared fields that the line loop used, so
                                    ' any item missing from a text's data keeps its earlier value.
                                    For Each TypVal_po_text As TypedValue In ResBuf_po_text
                                        If oneBloc_Cnt_po_text = 1 Then CD_SS = TypVal_po_text.Value.ToString
                                        If oneBloc_Cnt_po_text = 2 Then vrsta_cijevi = TypVal_po_text.Value.ToString
                                        If oneBloc_Cnt_po_text = 3 Then PROMJER_SS = TypVal_po_text.Value.ToString
                                        If oneBloc_Cnt_po_text = 4 Then materijal_SS = TypVal_po_text.Value.ToString
                                        If oneBloc_Cnt_po_text = 5 Then oznaka_tablice = TypVal_po_text.Value.ToString
                                        If oneBloc_Cnt_po_text = 6 Then ID_ID_SS = TypVal_po_text.Value.ToString
                                        oneBloc_Cnt_po_text = oneBloc_Cnt_po_text + 1
                                    Next
                                    Dim decimalni_po_text As Double = 0.6
                                    If Mid(decimalni_po_text.ToString, 2, 1) = "." Then
                                        CD_SS = CD_SS.Replace(",", ".")
                                        vrsta_cijevi = vrsta_cijevi.Replace(",", ".")
                                        PROMJER_SS = PROMJER_SS.Replace(",", ".")
                                        materijal_SS = materijal_SS.Replace(",", ".")
                                        oznaka_tablice = oznaka_tablice.Replace(",", ".")
                                        ID_ID_SS = ID_ID_SS.Replace(",", ".")
                                    End If
                                    If Mid(decimalni_po_text.ToString, 2, 1) = "," Then
                                        CD_SS = CD_SS.Replace(".", ",")
                                        vrsta_cijevi = vrsta_cijevi.Replace(".", ",")
                                        PROMJER_SS = PROMJER_SS.Replace(".", ",")
                                        materijal_SS = materijal_SS.Replace(".", ",")
                                        oznaka_tablice = oznaka_tablice.Replace(".", ",")
                                        ID_ID_SS = ID_ID_SS.Replace(".", ",")
                                    End If
                                    ' A TKU text with this block's identifier receives the new
                                    ' elevation. The Double is first stored as a culture-formatted
                                    ' string, then parsed back by CDbl and formatted to two
                                    ' decimals.
                                    If vrsta_cijevi = "TKU" And CD_SS_KU = CD_SS Then
                                        BR1_po_text.TextString = (tocka.Y - tocka_pointera.Y + visina_kote_P)
                                        BR1_po_text.TextString = Format(CDbl(BR1_po_text.TextString), "0.00")
                                    End If

                                    If vrsta_cijevi = "TDID" And CD_SS_KU = CD_SS Then
                                        ' The reference terms cancel, so the depth is the ESSO_KT
                                        ' Y minus the new block Y, plus d_iskopa and
                                        ' visinski_pomak. Example: 102.5 - 100.4 + 1.2 + 0 gives
                                        ' "3.30".
                                        BR1_po_text.TextString = (pozicija_bloka_P_P.Y - tocka_pointera.Y + visina_kote_P) - (tocka.Y - tocka_pointera.Y + visina_kote_P) + d_iskopa + visinski_pomak
                                        BR1_po_text.TextString = Format(CDbl(BR1_po_text.TextString), "0.00")
                                    End If
                                    ' A PC text is matched on its diameter field rather than its
                                    ' identifier. It receives vrati_pad_micanje_kota. round_posto
                                    ' values of 3 or 4 give that many decimals, and any other
                                    ' value leaves two decimals.
                                    If vrsta_cijevi = "PC" And CD_SS_KU = PROMJER_SS Then
                                        BR1_po_text.TextString = vrati_pad_micanje_kota
                                        BR1_po_text.TextString = Format(CDbl(BR1_po_text.TextString), "0.00")
                                        If round_posto = 2 Then BR1_po_text.TextString = Format(CDbl(BR1_po_text.TextString), "0.00")
                                        If round_posto = 3 Then BR1_po_text.TextString = Format(vrati_pad_micanje_kota, "0.000")
                                        If round_posto = 4 Then BR1_po_text.TextString = Format(vrati_pad_micanje_kota, "0.0000")
                                    End If
                                End If
                            Next
                            ' The same elevation as the TKU text. promjeni_podatke_ro receives it,
                            ' together with the ESSO_KT Y, only when the text selection found
                            ' something.
                            Dim nova_kota_tekst As String = (tocka.Y - tocka_pointera.Y + visina_kote_P)
                            nova_kota_tekst = Format(CDbl(nova_kota_tekst), "0.00")
                            promjeni_podatke_ro(CD_SS_KU, pozicija_bloka_P_P.Y, nova_kota_tekst, "KU", BR1.Layer)
                        End If
                        'KRAJ  DOBIVANJE GORNJE KOTE NA BRIJEGU
                        BR1.Position = New Point3d(BR1.Position.X, tocka.Y, 0)

                        ' The block's Position was replaced just above, after lines and texts were
                        ' matched against the old one. Hidden blocks additionally pass their
                        ' identifier, layer, "KU" and the computed elevation to
                        ' pomakni_kote_ostalih_uzduznih.
                        If BR1.Visible = False Then pomakni_kote_ostalih_uzduznih(CD_SS_KU, BR1.Layer, "KU", tocka_kote_P)
                    End If
                Next
            End If
            ' Commit is reached only when no entity lacked its extended data, so all moves and
            ' text changes of this call are saved together.
            transakcija.Commit()
            transakcija.Dispose()
        End Using
        ' False signals that every selected block was processed and committed.
        Return False
    End Function

End Module
