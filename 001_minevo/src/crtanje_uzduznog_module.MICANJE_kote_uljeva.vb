' Moves the ESSO_KU blocks of one numbered point vertically to a new elevation and drags the
' profile geometry tied to them along. It selects ESSO_KU blocks by xdata and reads each block's
' xdata under its layer name plus "_P". It then finds the matching ESSO_KT block to get a
' reference point. When the block's number equals oib_r, it shifts the start points of the linked
' lines, rewrites the linked texts and passes new values to the pipe and record helpers. All edits
' run in one transaction that is committed only at the end, and any entity found without the
' expected xdata disposes the transaction and discards every change made so far.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' nova_tocka supplies only the new Y; the X of moved points comes from the block position and
    ''' Z is set to zero. d_iskopa is the vertical gap between the block and its DEBS line.
    ''' tocka_pointera and visina_kote_P feed the new value written to TKU texts.
    ''' </summary>
    Public Function MICANJE_kote_uljeva(ByVal oib_r As String, ByVal lejer_r As String, ByVal d_iskopa As Double, ByVal tocka_pointera As Point3d, ByVal visina_kote_P As Double, ByVal nova_tocka As Point3d)
        ' Holders for xdata fields, shared by every loop pass. They are not cleared between
        ' entities, so a buffer with fewer entries leaves earlier values in place.
        Dim ime_broja As String = "0"
        Dim broj As String = "0"
        Dim ime_visine_iskopa As String = "0"
        Dim visina_iskopa As String = "0"
        Dim ime_nagiba_cijevi As String = "0"
        Dim nagib_cijevi As String = "0"
        Dim ime_duzine_nagiba As String = "0"
        Dim duzina_nagiba As String = "0"
        Dim ime_vrsta_tocke As String = "0"
        Dim vrsta_tocke As String = "0"
        Dim ime_kote_tla As String = "0"
        Dim kota_tla As String = "0"
        Dim ime_kote_izvedene As String = "0"
        Dim kota_izvedena As String = "0"
        Dim r_br As String = "0"
        ' Set only when an ESSO_KT with the same number is found. Otherwise it keeps the default
        ' Point3d, which is zero in all coordinates, when it is passed on at the end.
        Dim tocka_pad As Point3d

        Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        ' One transaction covers every block, line and text touched here, so a single abort undoes
        ' the whole move.
        Using TransactionManager1 As Transaction = db.TransactionManager.StartTransaction

            Dim Oznake_blokova_usjeka As New ObjectIdCollection
            Dim TipOB_KU(2) As TypedValue
            ' The filter keeps ESSO_KU block references that carry both an xdata app named lejer_r
            ' plus "_P" and one named oib_r.
            TipOB_KU.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KU"), 0)
            TipOB_KU.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, lejer_r & "_P"), 1)
            TipOB_KU.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)

            Dim OB_KU As New SelectionFilter(TipOB_KU)
            Dim ed As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            ' If nothing matches, the status is not OK; no block is touched and the empty
            ' transaction is committed.
            Dim filterResult As PromptSelectionResult = ed.SelectAll(OB_KU)
            If filterResult.Status = PromptStatus.OK Then
                Dim selSet As SelectionSet = filterResult.Value
                Oznake_blokova_usjeka = New ObjectIdCollection(selSet.GetObjectIds)
                For Each objSelKU In Oznake_blokova_usjeka
                    ' Opened for write because its position changes at the end of the pass. The
                    ' cast to BlockReference relies on the block-name filter.
                    Dim ku_blok As Entity = TransactionManager1.GetObject(objSelKU, OpenMode.ForWrite)
                    Dim ku As BlockReference = ku_blok
                    Dim tocka_ku As Point3d = ku.Position
                    Dim brojac_xdata As Integer = 0

                    ' The app name is built from the block's own layer, not from lejer_r, so it
                    ' matches the filter only when the block sits on that layer.
                    Dim rbku As ResultBuffer = ku_blok.GetXDataForApplication(ku.Layer & "_P")

                    'damo provjeru da li pise ustvari nesto u njoj, izbacuje error ako piše u nutrini aplikacičava (gleda se (ed))
                    If rbku Is Nothing Then
                        ' Disposing without Commit aborts the transaction, so changes already made
                        ' to earlier blocks in this loop are lost as well.
                        TransactionManager1.Dispose()
                        Return False
                    End If

                    ' Index 0 is the registered application name that GetXDataForApplication puts
                    ' first. Fields are taken by position from index 1, so broj comes from index 1
                    ' and entries past index 6 are ignored.
                    For Each itemku As TypedValue In rbku
                        If brojac_xdata = 1 Then broj = itemku.Value.ToString
                        If brojac_xdata = 2 Then ime_visine_iskopa = itemku.Value.ToString
                        If brojac_xdata = 3 Then visina_iskopa = itemku.Value.ToString
                        If brojac_xdata = 4 Then ime_nagiba_cijevi = itemku.Value.ToString
                        If brojac_xdata = 5 Then nagib_cijevi = itemku.Value.ToString
                        If brojac_xdata = 6 Then ime_duzine_nagiba = itemku.Value.ToString
                        brojac_xdata += 1
                    Next

                    ' The second character of 0.6 as text is the current culture's decimal
                    ' separator: "0.6" gives "." and "0,6" gives ",".
                    Dim var = 0.6
                    ' Rewrites the numeric strings to the culture's separator so later implicit
                    ' conversions parse them. For example, with a comma culture "1.25" becomes
                    ' "1,25".
                    If Mid(var.ToString, 2, 1) = "." Then
                        broj = broj.Replace(",", ".")
                        ime_visine_iskopa = ime_visine_iskopa.Replace(",", ".")
                        visina_iskopa = visina_iskopa.Replace(",", ".")
                        ime_nagiba_cijevi = ime_nagiba_cijevi.Replace(",", ".")
                        nagib_cijevi = nagib_cijevi.Replace(",", ".")
                        ime_duzine_nagiba = ime_duzine_nagiba.Replace(",", ".")
                    End If
                    If Mid(var.ToString, 2, 1) = "," Then
                        broj = broj.Replace(".", ",")
                        ime_visine_iskopa = ime_visine_iskopa.Replace(".", ",")
                        visina_iskopa = visina_iskopa.Replace(".", ",")
                        ime_nagiba_cijevi = ime_nagiba_cijevi.Replace(".", ",")
                        nagib_cijevi = nagib_cijevi.Replace(".", ",")
                        ime_duzine_nagiba = ime_duzine_nagiba.Replace(".", ",")
                    End If

                    ' Uzima Točku usjeka isto samo u drugih layerima
                    Dim Oznake_blokova_usjeka_2 As New ObjectIdCollection
                    ' The same kind of search for ESSO_KT blocks, additionally limited to the
                    ' ESSO_KU block's layer and tagged with oib_r.
                    Dim TipOB_KU_2(3) As TypedValue
                    TipOB_KU_2.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KT"), 0)
                    TipOB_KU_2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, ku.Layer & "_P"), 1)
                    TipOB_KU_2.SetValue(New TypedValue(DxfCode.LayerName, ku.Layer), 2)
                    TipOB_KU_2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 3)

                    Dim OB_KU_2 As New SelectionFilter(TipOB_KU_2)
                    Dim ed_2 As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                    Dim filterResult_2 As PromptSelectionResult = ed_2.SelectAll(OB_KU_2)
                    If filterResult_2.Status = PromptStatus.OK Then
                        Dim selSet_2 As SelectionSet = filterResult_2.Value
                        Oznake_blokova_usjeka_2 = New ObjectIdCollection(selSet_2.GetObjectIds)
                        For Each objSelKU_2 In Oznake_blokova_usjeka_2
                            Dim ku_blok_2 As Entity = TransactionManager1.GetObject(objSelKU_2, OpenMode.ForRead)
                            Dim ku_2 As BlockReference = ku_blok_2
                            Dim brojac_xdata_2 As Integer = 0

                            ' Any ESSO_KT without this xdata aborts everything, even one whose
                            ' number would not match.
                            Dim rbku_2 As ResultBuffer = ku_blok_2.GetXDataForApplication(ku.Layer & "_P")
                            'damo provjeru da li pise ustvari nesto u njoj, izbacuje error ako piše u nutrini aplikacičava (gleda se (ed))
                            If rbku_2 Is Nothing Then
                                TransactionManager1.Dispose()
                                Return False
                            End If
                            Dim broj_2 As String = ""
                            For Each itemku_2 As TypedValue In rbku_2
                                If brojac_xdata_2 = 1 Then broj_2 = itemku_2.Value.ToString
                                brojac_xdata_2 += 1
                            Next
                            ' Matching uses the value at xdata index 1. If several ESSO_KT blocks
                            ' match, the last one wins.
                            If broj_2 = broj Then
                                tocka_pad = ku_2.Position
                            End If
                        Next
                    End If

                    ' Only the block whose number equals oib_r is moved; the other selected blocks
                    ' are only read.
                    If oib_r = broj Then
                        Dim OB_LINIJE_2 As New ObjectIdCollection
                        Dim linije_2(1) As TypedValue
                        ' Selects every line carrying the layer's "_P" app, with no number filter.
                        ' The start-point tests below pick out the lines that belong to this block
                        ' by position.
                        linije_2.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                        linije_2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, ku.Layer & "_P"), 1)


                        Dim OB_LINIJE As New SelectionFilter(linije_2)
                        Dim ed4 As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim filterResult4 As PromptSelectionResult = ed4.SelectAll(OB_LINIJE)
                        If filterResult4.Status = PromptStatus.OK Then
                            Dim selSet4 As SelectionSet = filterResult4.Value
                            OB_LINIJE_2 = New ObjectIdCollection(selSet4.GetObjectIds)

                            For Each objSel4 In OB_LINIJE_2
                                ' Each line is opened for write even when it does not match. The
                                ' cast to Line relies on the type filter.
                                Dim linije_blok As Entity = TransactionManager1.GetObject(objSel4, OpenMode.ForWrite)
                                Dim lin As Line = linije_blok
                                Dim brojac_xdata4 As Integer = 0

                                Dim rblin As ResultBuffer = linije_blok.GetXDataForApplication(ku.Layer & "_P")
                                'damo provjeru da li pise ustvari nesto u njoj, izbacuje error ako piše u nutrini aplikacičava (gleda se (ed))
                                If rblin Is Nothing Then
                                    TransactionManager1.Dispose()
                                    Return False
                                End If
                                ' Line xdata by position: 1 ime_broja, 2 ime_vrsta_tocke, 3
                                ' kota_tla, 4 ime_kote_izvedene, 5 kota_izvedena, 6 r_br.
                                For Each itemlin As TypedValue In rblin
                                    If brojac_xdata4 = 1 Then ime_broja = itemlin.Value.ToString
                                    If brojac_xdata4 = 2 Then ime_vrsta_tocke = itemlin.Value.ToString
                                    If brojac_xdata4 = 3 Then kota_tla = itemlin.Value.ToString
                                    If brojac_xdata4 = 4 Then ime_kote_izvedene = itemlin.Value.ToString
                                    If brojac_xdata4 = 5 Then kota_izvedena = itemlin.Value.ToString
                                    If brojac_xdata4 = 6 Then r_br = itemlin.Value.ToString
                                    brojac_xdata4 += 1
                                Next
                                ' Same separator normalisation as for the block fields, so
                                ' kota_tla converts correctly below.
                                Dim var4 = 0.6
                                If Mid(var4.ToString, 2, 1) = "." Then
                                    ime_broja = ime_broja.Replace(",", ".")
                                    ime_vrsta_tocke = ime_vrsta_tocke.Replace(",", ".")
                                    kota_tla = kota_tla.Replace(",", ".")
                                    ime_kote_izvedene = ime_kote_izvedene.Replace(",", ".")
                                    kota_izvedena = kota_izvedena.Replace(",", ".")
                                    r_br = r_br.Replace(",", ".")
                                End If
                                If Mid(var4.ToString, 2, 1) = "," Then
                                    ime_broja = ime_broja.Replace(".", ",")
                                    ime_vrsta_tocke = ime_vrsta_tocke.Replace(".", ",")
                                    kota_tla = kota_tla.Replace(".", ",")
                                    ime_kote_izvedene = ime_kote_izvedene.Replace(".", ",")
                                    kota_izvedena = kota_izvedena.Replace(".", ",")
                                    r_br = r_br.Replace(".", ",")
                                End If

                                If ime_vrsta_tocke = "DEBS" Then
                                    ' The block has not moved yet, so this test uses its old
                                    ' position. A DEBS line starting exactly d_iskopa below the
                                    ' block is re-anchored the same distance below nova_tocka. For
                                    ' example, with the block at Y 50, d_iskopa 2 and a new Y of
                                    ' 53, a start at (x, 48) moves to (x, 51).
                                    If lin.StartPoint.Y = ku.Position.Y - d_iskopa And lin.StartPoint.X = ku.Position.X Then
                                        lin.StartPoint = New Point3d(ku.Position.X, nova_tocka.Y - d_iskopa, 0)
                                    End If
                                End If

                                If ime_vrsta_tocke = "DLC" Then
                                    ' A DLC line starting exactly at the block's old position
                                    ' moves to the new Y. The pipe and its text on the layer plus
                                    ' "_T_CIJEVI" are then refreshed, keyed by this line's
                                    ' ime_broja.
                                    If lin.StartPoint.Y = ku.Position.Y And lin.StartPoint.X = ku.Position.X Then
                                        lin.StartPoint = New Point3d(ku.Position.X, nova_tocka.Y, 0)
                                        'FORMIRA CIJEV I TEKST CIJEVI
                                        promjeni_podatke_CIJEVI(ime_broja, vrati_pad_micanje_kota, ku.Layer)
                                        promjeni_podatke_tekst_CIJEVI(ime_broja, vrati_pad_micanje_kota, ku.Layer & "_T_CIJEVI")
                                    End If
                                End If

                                If ime_vrsta_tocke = "GLC" Then
                                    ' kota_tla is a string here and is converted implicitly using
                                    ' the current culture, then scaled by 0.001. For example,
                                    ' "1500" gives an offset of 1.5 above the block, both in the
                                    ' test and in the new start point.
                                    If lin.StartPoint.Y = ku.Position.Y + kota_tla * 0.001 And lin.StartPoint.X = ku.Position.X Then
                                        lin.StartPoint = New Point3d(ku.Position.X, nova_tocka.Y + kota_tla * 0.001, 0)
                                    End If
                                End If
                            Next

                        End If


                        Dim OB_TEXTA_2 As New ObjectIdCollection
                        Dim text_2(1) As TypedValue
                        ' Texts are again gathered by the "_P" app alone and picked out below by
                        ' their xdata fields.
                        text_2.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                        text_2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, ku.Layer & "_P"), 1)

                        Dim OB_TEXT As New SelectionFilter(text_2)
                        Dim ed5 As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim filterResult5 As PromptSelectionResult = ed5.SelectAll(OB_TEXT)
                        If filterResult5.Status = PromptStatus.OK Then
                            Dim selSet5 As SelectionSet = filterResult5.Value
                            OB_TEXTA_2 = New ObjectIdCollection(selSet5.GetObjectIds)

                            For Each objSel5 In OB_TEXTA_2
                                Dim text_blok As Entity = TransactionManager1.GetObject(objSel5, OpenMode.ForWrite)
                                Dim text1 As DBText = text_blok
                                Dim brojac_xdata5 As Integer = 0

                                Dim rbt As ResultBuffer = text_blok.GetXDataForApplication(ku.Layer & "_P")
                                'damo provjeru da li pise ustvari nesto u njoj, izbacuje error ako piše u nutrini aplikacičava (gleda se (ed))
                                If rbt Is Nothing Then
                                    TransactionManager1.Dispose()
                                    Return False
                                End If
                                ' Text xdata is read with the same positional layout as the lines,
                                ' into the same shared variables.
                                For Each itemtext As TypedValue In rbt
                                    If brojac_xdata5 = 1 Then ime_broja = itemtext.Value.ToString
                                    If brojac_xdata5 = 2 Then ime_vrsta_tocke = itemtext.Value.ToString
                                    If brojac_xdata5 = 3 Then kota_tla = itemtext.Value.ToString
                                    If brojac_xdata5 = 4 Then ime_kote_izvedene = itemtext.Value.ToString
                                    If brojac_xdata5 = 5 Then kota_izvedena = itemtext.Value.ToString
                                    If brojac_xdata5 = 6 Then r_br = itemtext.Value.ToString
                                    brojac_xdata5 += 1
                                Next
                                Dim var5 = 0.6
                                If Mid(var5.ToString, 2, 1) = "." Then
                                    ime_broja = ime_broja.Replace(",", ".")
                                    ime_vrsta_tocke = ime_vrsta_tocke.Replace(",", ".")
                                    kota_tla = kota_tla.Replace(",", ".")
                                    ime_kote_izvedene = ime_kote_izvedene.Replace(",", ".")
                                    kota_izvedena = kota_izvedena.Replace(",", ".")
                                    r_br = r_br.Replace(",", ".")
                                End If
                                If Mid(var5.ToString, 2, 1) = "," Then
                                    ime_broja = ime_broja.Replace(".", ",")
                                    ime_vrsta_tocke = ime_vrsta_tocke.Replace(".", ",")
                                    kota_tla = kota_tla.Replace(".", ",")
                                    ime_kote_izvedene = ime_kote_izvedene.Replace(".", ",")
                                    kota_izvedena = kota_izvedena.Replace(".", ",")
                                    r_br = r_br.Replace(".", ",")
                                End If
                                ' A TKU text with a matching number gets nova_tocka.Y minus
                                ' tocka_pointera.Y plus visina_kote_P. For example, 105.3 - 100 +
                                ' 2.1 gives 7.4, shown as "7.40".
                                If ime_vrsta_tocke = "TKU" And broj = ime_broja Then
                                    'AKO JE TKU MIČE VIŠINU ISKOPA 
                                    text1.TextString = nova_tocka.Y - tocka_pointera.Y + visina_kote_P
                                    ' The number was first stored as text, so it is parsed back
                                    ' with CDbl before being formatted to two decimals.
                                    text1.TextString = Format(CDbl(text1.TextString), "0.00")
                                End If
                                ' For PC texts, broj is compared with the third field (kota_tla),
                                ' not ime_broja. The text takes vrati_pad_micanje_kota and is
                                ' formatted to round_posto decimals when that is 2, 3 or 4; any
                                ' other value leaves the text as assigned.
                                If ime_vrsta_tocke = "PC" And broj = kota_tla Then
                                    'AKO JE PC NAGIB CIJEVI
                                    text1.TextString = vrati_pad_micanje_kota

                                    'round posto
                                    If round_posto = 2 Then text1.TextString = Format(CDbl(text1.TextString), "0.00")
                                    If round_posto = 3 Then text1.TextString = Format(CDbl(text1.TextString), "0.000")
                                    If round_posto = 4 Then text1.TextString = Format(CDbl(text1.TextString), "0.0000")

                                End If
                            Next

                            ' Recomputes the value written to TKU texts. This line and the call
                            ' below run only when the text selection succeeded, and they pass
                            ' tocka_pad.Y from the matched ESSO_KT.
                            Dim promjena_ro As String = nova_tocka.Y - tocka_pointera.Y + visina_kote_P
                            promjena_ro = Format(CDbl(promjena_ro), "0.00")
                            'ispunjava novu b1 tocku 
                            promjeni_podatke_ro(broj, tocka_pad.Y, promjena_ro, "KU", ku.Layer)
                        End If


                        ' Moved last so the line tests above could still compare against the old
                        ' position; Z is set to zero.
                        ku.Position = New Point3d(ku.Position.X, nova_tocka.Y, 0)
                    End If


                Next
            End If
            ' Reached only if no entity aborted the run. Commit makes all line, text and block
            ' edits permanent together.
            TransactionManager1.Commit()
            TransactionManager1.Dispose()
        End Using

        ' The same False result as the abort paths is returned after a successful commit.
        Return False
    End Function

End Module
