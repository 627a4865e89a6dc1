' Recomputes the bottom-elevation point of marked ESSO_KD block references in a longitudinal
' profile and updates the geometry and text tied to it. Everything runs in one transaction on the
' active drawing. For each matching KD block the code reads its xdata and finds the ESSO_KT block
' with the same name, which gives the top position. It then computes a new Y from the start point,
' the slope and the horizontal distance, and reattaches the marked side lines. It also rewrites
' the depth text, hands the new elevation to promjeni_podatke_ro and
' pomakni_kote_ostalih_uzduznih, and finally moves the block.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' Every path returns 0, so callers learn nothing from the result; the work is done entirely
    ''' through drawing changes. oib_r names the block to recompute, and lejer_r &amp; "_P" plus
    ''' oib_r are xdata application names used to filter. pad_r is the slope in percent and
    ''' pozicija_Prvog is the reference point it is measured from. tocka_pointera.Y and
    ''' visina_kote_P convert a drawing Y into an elevation value.
    ''' </summary>
    Public Function racunanje_kote_dna(oib_r As String, lejer_r As String, pad_r As Double, pozicija_Prvog As Point3d, d_iskopa As Double, tocka_pointera As Point3d,
    visina_kote_P As Double, prvilildrugi As String, nak_promjeni_kotu As String)
        ' Stays at the default Point3d (the origin) when no ESSO_KT block name matches, and the
        ' depth text is then computed from Y = 0.
        Dim pozicija_vrha_CS As Point3d
        ' These hold xdata items 1 to 6 of the KD block; the "0" defaults remain when the xdata
        ' list is shorter than that.
        Dim objekt_Napuek As String = "0"
        Dim objekt_zavrsniNaziv As String = "0"
        Dim objekt_kraciNaziv As String = "0"
        Dim objekt_brojKanala As String = "0"
        Dim objekt_dimenzijaKanala As String = "0"
        Dim objekt_vrstaMaterijala As String = "0"
        Dim objekt_brojRevizija As String = "0"

        ' These are shared by the line loop and the text loop, so each carries over whatever was
        ' last read if a later xdata list has fewer items.
        Dim objekt_namjena_DK As String = "0"
        Dim objekt_materijal_DK As String = "0"
        Dim objekt_proizvodjac_DK As String = "0"
        Dim objekt_tk_DK_a_DK As String = "0"

        Dim ime_layera2 As String = "0"
        Dim oznaka_f As String = "0"


        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        ' Any early Return disposes this transaction without Commit, which discards every change
        ' already made in this call, including lines and blocks edited for earlier matches.
        Using tr As Transaction = db.TransactionManager.StartTransaction()

            Dim selRes As PromptSelectionResult
            Dim SelSet As SelectionSet
            Dim ed As Editor

            Dim ObjIds As New ObjectIdCollection
            ' The filter matches block references named ESSO_KD that carry xdata for the
            ' application names lejer_r & "_P" and oib_r.
            Dim values As TypedValue() = New TypedValue(2) {}
            values.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KD"), 0)
            values.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, lejer_r & "_P"), 1)
            values.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)
            Dim SelFilter As SelectionFilter = New SelectionFilter(values)

            ed = Application.DocumentManager.MdiActiveDocument.Editor
            ' SelectAll searches the whole drawing without prompting the user; any status other
            ' than OK, such as no matches, skips straight to the commit.
            selRes = ed.SelectAll(SelFilter)
            If selRes.Status = PromptStatus.OK Then
                SelSet = selRes.Value
                ObjIds = New ObjectIdCollection(SelSet.GetObjectIds)

                For Each ObjId As ObjectId In ObjIds

                    Dim blRef As BlockReference
                    ' The block is opened for write because its Position is changed at the end of
                    ' the loop.
                    blRef = tr.GetObject(ObjId, OpenMode.ForWrite)
                    Dim IP_ As Point3d = blRef.Position

                    Dim k2 As Integer = 0

                    ' The xdata is read from the application named after the block's own layer,
                    ' which need not be the lejer_r application used in the filter; if it is
                    ' absent the whole call aborts.
                    Dim resbuf15 As ResultBuffer = blRef.GetXDataForApplication(blRef.Layer & "_P")
                    If resbuf15 Is Nothing Then
                        tr.Dispose()
                        Return 0
                    End If

                    ' Index 0 of the buffer is skipped because it is the registered application
                    ' name entry, so the data items start at index 1.
                    For Each rb15 As TypedValue In resbuf15
                        If k2 = 1 Then objekt_zavrsniNaziv = rb15.Value.ToString
                        If k2 = 2 Then objekt_kraciNaziv = rb15.Value.ToString
                        If k2 = 3 Then objekt_brojKanala = rb15.Value.ToString
                        If k2 = 4 Then objekt_dimenzijaKanala = rb15.Value.ToString
                        If k2 = 5 Then objekt_vrstaMaterijala = rb15.Value.ToString
                        If k2 = 6 Then objekt_brojRevizija = rb15.Value.ToString
                        k2 += 1
                    Next

                    ' 0.6.ToString() yields "0.6" or "0,6" under the current culture, so its
                    ' second character is the decimal separator. Stored values are then rewritten
                    ' to use that separator, for example "1,5" becomes "1.5" under a dot culture.
                    Dim test_za_decimalu1 As Double = 0.6
                    If Mid(test_za_decimalu1.ToString, 2, 1) = "." Then
                        objekt_zavrsniNaziv = objekt_zavrsniNaziv.Replace(",", ".")
                        objekt_kraciNaziv = objekt_kraciNaziv.Replace(",", ".")
                        objekt_brojKanala = objekt_brojKanala.Replace(",", ".")
                        objekt_dimenzijaKanala = objekt_dimenzijaKanala.Replace(",", ".")
                        objekt_vrstaMaterijala = objekt_vrstaMaterijala.Replace(",", ".")
                        objekt_brojRevizija = objekt_brojRevizija.Replace(",", ".")
                    End If

                    If Mid(test_za_decimalu1.ToString, 2, 1) = "," Then
                        objekt_zavrsniNaziv = objekt_zavrsniNaziv.Replace(".", ",")
                        objekt_kraciNaziv = objekt_kraciNaziv.Replace(".", ",")
                        objekt_brojKanala = objekt_brojKanala.Replace(".", ",")
                        objekt_dimenzijaKanala = objekt_dimenzijaKanala.Replace(".", ",")
                        objekt_vrstaMaterijala = objekt_vrstaMaterijala.Replace(".", ",")
                        objekt_brojRevizija = objekt_brojRevizija.Replace(".", ",")
                    End If

                    Dim ObjIds2 As New ObjectIdCollection
                    Dim values2 As TypedValue() = New TypedValue(3) {}
                    ' The matching ESSO_KT block must lie on the same layer as the KD block and
                    ' carry the same two xdata applications.
                    values2.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KT"), 0)
                    values2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, blRef.Layer & "_P"), 1)
                    values2.SetValue(New TypedValue(DxfCode.LayerName, blRef.Layer), 2)
                    values2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 3)

                    Dim SelFilter2 As SelectionFilter = New SelectionFilter(values2)

                    Dim selRes2 As PromptSelectionResult
                    Dim SelSet2 As SelectionSet
                    Dim ed2 As Editor

                    ed2 = Application.DocumentManager.MdiActiveDocument.Editor
                    selRes2 = ed2.SelectAll(SelFilter2)
                    If selRes2.Status = PromptStatus.OK Then
                        SelSet2 = selRes2.Value
                        ObjIds2 = New ObjectIdCollection(SelSet2.GetObjectIds)

                        For Each ObjId2 As ObjectId In ObjIds2

                            Dim blRef1 As BlockReference
                            blRef1 = tr.GetObject(ObjId2, OpenMode.ForRead)

                            Dim k3 As Integer = 0

                            ' The KT xdata is read under the KD block's layer application; since
                            ' both blocks are on the same layer, this is the same name the filter
                            ' used.
                            Dim resbuf16 As ResultBuffer = blRef1.GetXDataForApplication(blRef.Layer & "_P")
                            If resbuf16 Is Nothing Then
                                tr.Dispose()
                                Return 0
                            End If

                            Dim blRef_naziv As String = ""

                            For Each rb16 As TypedValue In resbuf16
                                If k3 = 1 Then blRef_naziv = rb16.Value.ToString

                                k3 += 1
                            Next

                            ' If several KT blocks carry the same name, the last one enumerated
                            ' wins.
                            If blRef_naziv = objekt_zavrsniNaziv Then
                                pozicija_vrha_CS = blRef1.Position
                            End If

                        Next
                    End If


                    ' Only the KD block whose xdata name equals oib_r is recomputed; the others
                    ' are read but left unchanged.
                    If oib_r = objekt_zavrsniNaziv Then


                        ' Dx is the horizontal distance from the start point, scaled by
                        ' skala_racunanje.
                        Dim Dx As Double = Math.Abs((IP_.X - pozicija_Prvog.X) * skala_racunanje)
                        Dim Y_nova As Double


                        ' With pozicija_Prvog.Y = 100, Dx = 20 and pad_r = 1.5, the change is 20 *
                        ' 1.5 / 100 = 0.3. "PRVI" gives 100.3 and any other value gives 99.7, and
                        ' FLIP_UZDUZNI_PUBLIC = "1" swaps the two directions.
                        If prvilildrugi = "PRVI" Then
                            Y_nova = Math.Round(pozicija_Prvog.Y + (Dx * (pad_r) / 100), 2)
                            If FLIP_UZDUZNI_PUBLIC = "1" Then
                                Y_nova = Math.Round(pozicija_Prvog.Y - (Dx * (pad_r) / 100), 2)
                            End If
                        Else
                            Y_nova = Math.Round(pozicija_Prvog.Y - (Dx * (pad_r) / 100), 2)
                            If FLIP_UZDUZNI_PUBLIC = "1" Then
                                Y_nova = Math.Round(pozicija_Prvog.Y + (Dx * (pad_r) / 100), 2)
                            End If
                        End If

                        Dim st As Point3d = blRef.Position
                        ' The X is kept from the block and Z is forced to 0.
                        Dim novaPoz As Point3d = New Point3d(st.X, Y_nova, 0.0)


                        ' This converts a drawing Y to an elevation: with novaPoz.Y = 100.3,
                        ' tocka_pointera.Y = 90 and visina_kote_P = 150, the result is 160.3.
                        Dim distanca_pointer As Double = Math.Round(novaPoz.Y - tocka_pointera.Y + visina_kote_P, 2)


                        Dim ObjIds1 As New ObjectIdCollection
                        Dim values1 As TypedValue() = New TypedValue(1) {}
                        ' DxfCode.Start takes a comma-separated list of entity types, so only LINE
                        ' entities with the layer's xdata application are selected.
                        values1.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                        values1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, blRef.Layer & "_P"), 1)

                        Dim SelFilter1 As SelectionFilter = New SelectionFilter(values1)

                        Dim selRes1 As PromptSelectionResult
                        Dim SelSet1 As SelectionSet
                        Dim ed1 As Editor

                        ed1 = Application.DocumentManager.MdiActiveDocument.Editor
                        selRes1 = ed1.SelectAll(SelFilter1)
                        If selRes1.Status = PromptStatus.OK Then
                            SelSet1 = selRes1.Value
                            ObjIds1 = New ObjectIdCollection(SelSet1.GetObjectIds)

                            For Each ObjId1 As ObjectId In ObjIds1

                                Dim lineRef As Line

                                lineRef = tr.GetObject(ObjId1, OpenMode.ForWrite)

                                Dim k4 As Integer = 0

                                ' A line on that application without its own xdata aborts the
                                ' whole call through the early Return, and everything is rolled
                                ' back.
                                Dim resbuf17 As ResultBuffer = lineRef.GetXDataForApplication(blRef.Layer & "_P")
                                If resbuf17 Is Nothing Then
                                    tr.Dispose()
                                    Return 0
                                End If

                                For Each rb17 As TypedValue In resbuf17
                                    If k4 = 1 Then ime_layera2 = rb17.Value.ToString
                                    If k4 = 2 Then oznaka_f = rb17.Value.ToString
                                    If k4 = 3 Then objekt_namjena_DK = rb17.Value.ToString
                                    If k4 = 4 Then objekt_materijal_DK = rb17.Value.ToString
                                    If k4 = 5 Then objekt_proizvodjac_DK = rb17.Value.ToString
                                    If k4 = 6 Then objekt_tk_DK_a_DK = rb17.Value.ToString

                                    k4 += 1
                                Next

                                Dim test_za_decimalu2 As Double = 0.6
                                If Mid(test_za_decimalu2.ToString, 2, 1) = "." Then
                                    ime_layera2 = ime_layera2.Replace(",", ".")
                                    oznaka_f = oznaka_f.Replace(",", ".")
                                    objekt_namjena_DK = objekt_namjena_DK.Replace(",", ".")
                                    objekt_materijal_DK = objekt_materijal_DK.Replace(",", ".")
                                    objekt_proizvodjac_DK = objekt_proizvodjac_DK.Replace(",", ".")
                                    objekt_tk_DK_a_DK = objekt_tk_DK_a_DK.Replace(",", ".")
                                End If

                                If Mid(test_za_decimalu2.ToString, 2, 1) = "," Then
                                    ime_layera2 = ime_layera2.Replace(".", ",")
                                    oznaka_f = oznaka_f.Replace(".", ",")
                                    objekt_namjena_DK = objekt_namjena_DK.Replace(".", ",")
                                    objekt_materijal_DK = objekt_materijal_DK.Replace(".", ",")
                                    objekt_proizvodjac_DK = objekt_proizvodjac_DK.Replace(".", ",")
                                    objekt_tk_DK_a_DK = objekt_tk_DK_a_DK.Replace(".", ",")
                                End If

                                ' An LLS line is reattached only if its start point sits at the
                                ' block's current Y and 0.1 to the left of it. All comparisons are
                                ' rounded to 2 decimals so small floating-point drift still
                                ' matches.
                                If oznaka_f = "LLS" Then
                                    ' This test uses blRef.Position before the block is moved
                                    ' further down. Moving the block first would make the Y
                                    ' comparison fail and leave the lines unattached.
                                    If Math.Round(lineRef.StartPoint.Y, 2) = Math.Round(blRef.Position.Y, 2) And Math.Round(lineRef.StartPoint.X, 2) = Math.Round(blRef.Position.X - 0.1, 2) Then
                                        lineRef.StartPoint = New Point3d(blRef.Position.X - 0.1, novaPoz.Y, 0.0)
                                    End If
                                End If

                                ' DLS is the mirror case: the start point must be 0.1 to the right
                                ' of the block.
                                If oznaka_f = "DLS" Then
                                    If Math.Round(lineRef.StartPoint.Y, 2) = Math.Round(blRef.Position.Y, 2) And Math.Round(lineRef.StartPoint.X, 2) = Math.Round(blRef.Position.X + 0.1, 2) Then
                                        lineRef.StartPoint = New Point3d(blRef.Position.X + 0.1, novaPoz.Y, 0.0)
                                    End If
                                End If

                            Next

                        End If

                        Dim ObjIds3 As New ObjectIdCollection
                        Dim values3 As TypedValue() = New TypedValue(2) {}
                        ' Text entities must carry both the layer's xdata application and oib_r.
                        values3.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                        values3.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, blRef.Layer & "_P"), 1)
                        values3.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)

                        Dim SelFilter3 As SelectionFilter = New SelectionFilter(values3)
                        Dim selRes3 As PromptSelectionResult
                        Dim SelSet3 As SelectionSet
                        Dim ed3 As Editor

                        ed3 = Application.DocumentManager.MdiActiveDocument.Editor
                        selRes3 = ed3.SelectAll(SelFilter3)
                        If selRes3.Status = PromptStatus.OK Then
                            SelSet3 = selRes3.Value
                            ObjIds3 = New ObjectIdCollection(SelSet3.GetObjectIds)
                            For Each ObjId3 As ObjectId In ObjIds3
                                Dim dbText As DBText
                                dbText = tr.GetObject(ObjId3, OpenMode.ForWrite)

                                Dim k5 As Integer = 0

                                Dim resbuf16 As ResultBuffer = dbText.GetXDataForApplication(blRef.Layer & "_P")
                                If resbuf16 Is Nothing Then
                                    tr.Dispose()
                                    Return 0
                                End If

                                For Each rb16 As TypedValue In resbuf16
                                    If k5 = 1 Then ime_layera2 = rb16.Value.ToString
                                    If k5 = 2 Then oznaka_f = rb16.Value.ToString
                                    If k5 = 3 Then objekt_namjena_DK = rb16.Value.ToString
                                    If k5 = 4 Then objekt_materijal_DK = rb16.Value.ToString
                                    If k5 = 5 Then objekt_proizvodjac_DK = rb16.Value.ToString
                                    If k5 = 6 Then objekt_tk_DK_a_DK = rb16.Value.ToString
                                    k5 += 1
                                Next

                                Dim test_za_decimalu3 As Double = 0.6
                                If Mid(test_za_decimalu3.ToString, 2, 1) = "." Then
                                    ime_layera2 = ime_layera2.Replace(",", ".")
                                    oznaka_f = oznaka_f.Replace(",", ".")
                                    objekt_namjena_DK = objekt_namjena_DK.Replace(",", ".")
                                    objekt_materijal_DK = objekt_materijal_DK.Replace(",", ".")
                                    objekt_proizvodjac_DK = objekt_proizvodjac_DK.Replace(",", ".")
                                    objekt_tk_DK_a_DK = objekt_tk_DK_a_DK.Replace(",", ".")
                                End If

                                If Mid(test_za_decimalu3.ToString, 2, 1) = "," Then
                                    ime_layera2 = ime_layera2.Replace(".", ",")
                                    oznaka_f = oznaka_f.Replace(".", ",")
                                    objekt_namjena_DK = objekt_namjena_DK.Replace(".", ",")
                                    objekt_materijal_DK = objekt_materijal_DK.Replace(".", ",")
                                    objekt_proizvodjac_DK = objekt_proizvodjac_DK.Replace(".", ",")
                                    objekt_tk_DK_a_DK = objekt_tk_DK_a_DK.Replace(".", ",")
                                End If

                                ' Only the TDI text whose stored name equals the KD block's name
                                ' is rewritten.
                                If oznaka_f = "TDI" And objekt_zavrsniNaziv = ime_layera2 Then
                                    ' The pointer and visina_kote_P terms cancel, leaving
                                    ' pozicija_vrha_CS.Y - novaPoz.Y. For example, 102.0 - 100.3
                                    ' gives 1.7.
                                    dbText.TextString = pozicija_vrha_CS.Y - tocka_pointera.Y + visina_kote_P - (novaPoz.Y - tocka_pointera.Y + visina_kote_P)
                                    ' The Double is first converted implicitly to a string and
                                    ' then parsed back with CDbl under the same culture before
                                    ' being formatted, so 1.7 is stored as "1.70".
                                    dbText.TextString = Format(CDbl(dbText.TextString), "0.00")
                                End If

                            Next
                        End If

                        ' This is the same elevation as distanca_pointer but not rounded first;
                        ' the "0.00" format then rounds it for display, for example 160.3 becomes
                        ' "160.30".
                        Dim distanca_pointer_txt As String = novaPoz.Y - tocka_pointera.Y + visina_kote_P
                        distanca_pointer_txt = Format(CDbl(distanca_pointer_txt), "0.00")
                        ' This passes the KD name, the top Y, the formatted elevation, the "KD"
                        ' tag and the layer.
                        promjeni_podatke_ro(objekt_zavrsniNaziv, pozicija_vrha_CS.Y, distanca_pointer_txt, "KD", blRef.Layer)

                        ' The block is moved only after the lines and text were matched against
                        ' its old position; Z is reset to 0.
                        blRef.Position = New Point3d(blRef.Position.X, novaPoz.Y, 0.0)

                        ' This receives the rounded numeric elevation rather than the formatted
                        ' string.
                        pomakni_kote_ostalih_uzduznih(objekt_zavrsniNaziv, blRef.Layer, "KD", distanca_pointer)

                    End If


                Next

            End If

            ' This is reached only if no xdata lookup failed, and it makes every line, text and
            ' block change permanent together.
            tr.Commit()

            tr.Dispose()

        End Using
        Return 0

    End Function


End Module
