' Moves a KD block reference in the active BricsCAD drawing onto a sloped line and keeps the
' lines, texts and records tied to it in step; it also rewrites the depth texts of ESSO_KT blocks.
' racunanje_kote_dna_object_id takes a KD/KT pair from the module-level lists LISTA_kd_ID and
' LISTA_kt_ID at one index and computes the new Y from pozicija_Prvog, pad_r and the direction
' flags. It then drags matching connector line ends, rewrites the TDI difference text, and passes
' the new label value to promjeni_podatke_ro_object_id and pomakni_kote_ostalih_uzduznih.
' PROMJENA_DUB_ISKOPA_L writes into TDIL texts the distance from each tagged ESSO_KT block down to
' a given Y. Both link entities only through extended data registered under a layer name plus
' "_P", read by position. Each does its edits in one transaction committed at the end; every early
' exit inside it disposes the transaction uncommitted and returns 0.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports brx = Bricscad.ApplicationServices

Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' Works on the KD block at index broj_u_listi and updates everything tied to it by the same
    ''' identifier. Work happens only when both list entries at that index are set and the KD
    ''' block's xdata identifier equals oib_r; otherwise nothing in the drawing changes. The result
    ''' is always 0, so callers learn nothing from it.
    ''' </summary>
    Public Function racunanje_kote_dna_object_id(ByVal oib_r As String, ByVal lejer_r As String, ByVal pad_r As Double, ByVal pozicija_Prvog As Point3d, ByVal d_iskopa As Double, ByVal tocka_pointera As Point3d, ByVal visina_kote_P As Double, ByVal prvilildrugi As String, ByVal nak_promjeni_kotu As String, ByVal broj_u_listi As Integer)

        ' Filled only when the KT block's xdata identifier matches the KD block's. Otherwise it
        ' keeps the Point3d default at the origin, and that zero Y then feeds the TDI text and the
        ' call to promjeni_podatke_ro_object_id.
        Dim tocka_kt As Point3d

        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Dim test_za_decimalu As Double

        ' The "0" defaults are what remain when the KD xdata list is shorter than the position
        ' being read.
        Dim id As String = "0"
        Dim broj_dept As String = "0"
        Dim nulti_dept As String = "0"
        Dim lijevi_dept As String = "0"
        Dim desni_dept As String = "0"
        Dim sirine_dijelova_cijevi As String = "0"
        Dim dno_cijevi As String = "0"

        Dim dno_cijevi_kota As String
        Dim broj_dept_kota As String
        Dim nulti_dept_kota As String
        Dim lijevi_dept_kota As String
        Dim desni_dept_kota As String
        Dim sirine_dijelova_cijevi_kota As String
        Dim id_kota As String
        Dim pom_str As String
        Dim pom_str_kota As String = "0"

        ' These are declared once for the whole method, so in the line and text loops each entity
        ' overwrites only the positions its own xdata has. A shorter list keeps the previous
        ' entity's values for the rest.
        Dim id_postojeci As String = "0"
        Dim drugi_dopisni_broj_postojeci As String = "0"
        Dim nulti_dopisni_broj_postojeci As String = "0"
        Dim lijevi_dopisni_broj_postojeci As String = "0"
        Dim desni_dopisni_broj_postojeci As String = "0"
        Dim sirine_dijelova_cijevi_postojeci As String = "0"

        ' Both the KD and KT entries for this index must exist; ObjectId.Null in either skips all
        ' work and returns 0.
        If LISTA_kd_ID(broj_u_listi) <> ObjectId.Null Then
            If LISTA_kt_ID(broj_u_listi) <> ObjectId.Null Then
                Using tr As Transaction = db.TransactionManager.StartTransaction

                    Dim spaceId_offseta As ObjectId = ObjectId.Null
                    Dim ent1_offset As Entity
                    Dim bref_offset As BlockReference = Nothing

                    ' The KD block is opened for write because its Position is changed at the end.
                    ' The cast to BlockReference assumes the id refers to a block reference.
                    ent1_offset = tr.GetObject(LISTA_kd_ID(broj_u_listi), OpenMode.ForWrite)
                    bref_offset = ent1_offset

                    Dim center_offseta As Point3d = bref_offset.Position
                    Dim k As Integer = 0


                    ' The registered application name is the KD block's layer plus "_P". Missing
                    ' xdata ends the method after disposing the transaction without commit, so
                    ' nothing is saved.
                    Dim xdataentity_offseta As ResultBuffer = ent1_offset.GetXDataForApplication(bref_offset.Layer & "_P")
                    If xdataentity_offseta Is Nothing Then
                        tr.Dispose()
                        Return 0
                    Else
                        ' Entry 0 is skipped. Entries 1 to 6 are read by position, with entry 1 as
                        ' the identifier and entry 2 as a tag, and any entry beyond 6 is ignored.
                        For Each tv As TypedValue In xdataentity_offseta
                            If k = 1 Then
                                id = tv.Value.ToString
                            End If
                            If k = 2 Then
                                broj_dept = tv.Value.ToString
                            End If
                            If k = 3 Then
                                nulti_dept = tv.Value.ToString
                            End If
                            If k = 4 Then
                                lijevi_dept = tv.Value.ToString
                            End If
                            If k = 5 Then
                                desni_dept = tv.Value.ToString
                            End If
                            If k = 6 Then
                                sirine_dijelova_cijevi = tv.Value.ToString
                            End If

                            k = k + 1
                        Next
                        ' ToString of 0.6 follows the current culture, so its second character is
                        ' the local decimal separator. Each xdata string is rewritten to that
                        ' separator so later comparisons and CDbl conversions read it the same
                        ' way. Example: on a comma culture "12.50" becomes "12,50".
                        test_za_decimalu = 0.6
                        If Mid(test_za_decimalu.ToString, 2, 1) = "." Then

                            id = id.Replace(",", ".")
                            broj_dept = broj_dept.Replace(",", ".")
                            nulti_dept = nulti_dept.Replace(",", ".")
                            lijevi_dept = lijevi_dept.Replace(",", ".")
                            desni_dept = desni_dept.Replace(",", ".")
                            sirine_dijelova_cijevi = sirine_dijelova_cijevi.Replace(",", ".")

                        End If

                        ' At most one of the two branches runs, because the second character
                        ' cannot be both a point and a comma.
                        If Mid(test_za_decimalu.ToString, 2, 1) = "," Then
                            id = id.Replace(".", ",")
                            broj_dept = broj_dept.Replace(".", ",")
                            nulti_dept = nulti_dept.Replace(".", ",")
                            lijevi_dept = lijevi_dept.Replace(".", ",")
                            desni_dept = desni_dept.Replace(".", ",")
                            sirine_dijelova_cijevi = sirine_dijelova_cijevi.Replace(".", ",")

                        End If


                    End If


                    Dim ent1_offset_kota As Entity
                    Dim bref_offset_kota As BlockReference = Nothing


                    ' The KT block is only read. Its xdata is looked up under the KD block's layer
                    ' name, not its own, so both blocks must carry xdata registered under that
                    ' same name.
                    ent1_offset_kota = tr.GetObject(LISTA_kt_ID(broj_u_listi), OpenMode.ForRead)
                    bref_offset_kota = ent1_offset_kota


                    Dim k_kota = 0

                    Dim xdataentity_offseta_kota As ResultBuffer = ent1_offset_kota.GetXDataForApplication(bref_offset.Layer & "_P")
                    ' Missing KT xdata also discards the transaction and returns 0.
                    If xdataentity_offseta_kota Is Nothing Then
                        tr.Dispose()
                        Return 0
                    Else

                        ' Only entry 1, the identifier, is taken from the KT xdata.
                        id_kota = ""
                        For Each tv As TypedValue In xdataentity_offseta_kota
                            If k_kota = 1 Then
                                id_kota = tv.Value.ToString
                            End If

                            k_kota = k_kota + 1
                        Next

                        ' The KT position is accepted only when its identifier equals the KD
                        ' identifier read above.
                        If id_kota = id Then
                            tocka_kt = bref_offset_kota.Position
                        End If

                    End If

                    ' All geometry changes depend on the caller's oib_r matching the KD
                    ' identifier. On a mismatch the transaction is still committed, but nothing
                    ' was modified.
                    If oib_r = id Then
                        Dim delta_x_od_prvog_stuba As Double
                        ' This is the horizontal distance from the first point, scaled by the
                        ' module-level factor skala_racunanje. Abs makes it the same whichever
                        ' side of the first point the block lies.
                        delta_x_od_prvog_stuba = Math.Abs((center_offseta.X - pozicija_Prvog.X) * skala_racunanje)

                        Dim pozicija_y As Double

                        ' pad_r is a percentage, so the vertical change is distance × pad_r / 100.
                        ' It is added for "PRVI" and subtracted for any other value, and
                        ' FLIP_UZDUZNI_PUBLIC = "1" reverses the sign. Example: first Y 100,
                        ' scaled distance 20 and pad_r 1.5 give 0.3, so "PRVI" yields 100.30, or
                        ' 99.70 when flipped.
                        If prvilildrugi = "PRVI" Then
                            pozicija_y = Math.Round(pozicija_Prvog.Y + delta_x_od_prvog_stuba * pad_r / 100, 2)
                            If FLIP_UZDUZNI_PUBLIC = "1" Then
                                pozicija_y = Math.Round(pozicija_Prvog.Y - delta_x_od_prvog_stuba * pad_r / 100, 2)
                            End If


                        Else
                            pozicija_y = Math.Round(pozicija_Prvog.Y - delta_x_od_prvog_stuba * pad_r / 100, 2)
                            If FLIP_UZDUZNI_PUBLIC = "1" Then
                                pozicija_y = Math.Round(pozicija_Prvog.Y + delta_x_od_prvog_stuba * pad_r / 100, 2)
                            End If

                        End If

                        ' Keeps the KD block's X and sets Z to 0; only the Y is recomputed.
                        Dim pozicija_point As Point3d = New Point3d(bref_offset.Position.X, pozicija_y, 0)

                        ' This is the label value of the new position: the new Y relative to
                        ' tocka_pointera, offset by visina_kote_P and rounded to two decimals. It
                        ' equals the value later put in pom_str and is the shift passed to
                        ' pomakni_kote_ostalih_uzduznih. Example: new Y 100.30, pointer Y 95.00
                        ' and visina_kote_P 2.00 give 7.30.
                        Dim d_y_offseta As Double = Math.Round(pozicija_point.Y - tocka_pointera.Y + visina_kote_P, 2)

                        Dim idCol As New ObjectIdCollection

                        Dim filTypes(1) As TypedValue

                        ' Selects every line in the drawing that carries xdata under the KD
                        ' layer's application name. The DXF 0 value is a comma-separated list of
                        ' entity type names.
                        filTypes(0) = New TypedValue(0, "Line,")
                        filTypes(1) = New TypedValue(1001, bref_offset.Layer & "_P")
                        Dim filCig As New SelectionFilter(filTypes)
                        Dim edCig As Editor = brx.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim rCig As PromptSelectionResult
                        rCig = edCig.SelectAll(filCig)
                        If rCig.Status = PromptStatus.OK Then
                            Dim sSet As SelectionSet = rCig.Value
                            idCol = New ObjectIdCollection(sSet.GetObjectIds)
                            For Each oid As ObjectId In idCol
                                Dim entity_telefon_postojeci As Entity
                                Dim entity_postojeci As Line
                                ' Each selected line is opened for write and cast to Line. A line
                                ' without the xdata aborts the whole method uncommitted,
                                ' discarding edits already made to earlier lines.
                                entity_telefon_postojeci = tr.GetObject(oid, OpenMode.ForWrite)
                                entity_postojeci = entity_telefon_postojeci
                                k_kota = 0
                                Dim xdataentity As ResultBuffer = entity_telefon_postojeci.GetXDataForApplication(bref_offset.Layer & "_P")
                                If xdataentity Is Nothing Then
                                    tr.Dispose()
                                    Return 0
                                Else
                                    ' Uses the same positional layout as the KD xdata: entry 1 is
                                    ' the identifier and entry 2 the tag.
                                    For Each tv As TypedValue In xdataentity
                                        If k_kota = 1 Then
                                            id_postojeci = tv.Value.ToString
                                        End If
                                        If k_kota = 2 Then
                                            drugi_dopisni_broj_postojeci = tv.Value.ToString
                                        End If
                                        If k_kota = 3 Then
                                            nulti_dopisni_broj_postojeci = tv.Value.ToString
                                        End If
                                        If k_kota = 4 Then
                                            lijevi_dopisni_broj_postojeci = tv.Value.ToString
                                        End If
                                        If k_kota = 5 Then
                                            desni_dopisni_broj_postojeci = tv.Value.ToString
                                        End If
                                        If k_kota = 6 Then
                                            sirine_dijelova_cijevi_postojeci = tv.Value.ToString
                                        End If


                                        k_kota = k_kota + 1
                                    Next

                                    test_za_decimalu = 0.6
                                    If Mid(test_za_decimalu.ToString, 2, 1) = "." Then

                                        id_postojeci = id_postojeci.Replace(",", ".")
                                        drugi_dopisni_broj_postojeci = drugi_dopisni_broj_postojeci.Replace(",", ".")
                                        nulti_dopisni_broj_postojeci = nulti_dopisni_broj_postojeci.Replace(",", ".")
                                        lijevi_dopisni_broj_postojeci = lijevi_dopisni_broj_postojeci.Replace(",", ".")
                                        desni_dopisni_broj_postojeci = desni_dopisni_broj_postojeci.Replace(",", ".")
                                        sirine_dijelova_cijevi_postojeci = sirine_dijelova_cijevi_postojeci.Replace(",", ".")


                                    End If

                                    If Mid(test_za_decimalu.ToString, 2, 1) = "," Then
                                        id_postojeci = id_postojeci.Replace(".", ",")
                                        drugi_dopisni_broj_postojeci = drugi_dopisni_broj_postojeci.Replace(".", ",")
                                        nulti_dopisni_broj_postojeci = nulti_dopisni_broj_postojeci.Replace(".", ",")
                                        lijevi_dopisni_broj_postojeci = lijevi_dopisni_broj_postojeci.Replace(".", ",")
                                        desni_dopisni_broj_postojeci = desni_dopisni_broj_postojeci.Replace(".", ",")
                                        sirine_dijelova_cijevi_postojeci = sirine_dijelova_cijevi_postojeci.Replace(".", ",")

                                    End If

                                    ' An "LLS" line moves only if its start point lies, to two
                                    ' decimals, at the KD block's current position shifted 0.1 to
                                    ' the left. No identifier test is made, so position alone
                                    ' picks the line. The start keeps that X and takes the new Y,
                                    ' so the line follows the block. The test needs the block's
                                    ' old position, which is why the block is moved only after
                                    ' these loops.
                                    If drugi_dopisni_broj_postojeci = "LLS" Then
                                        If Math.Round(entity_postojeci.StartPoint.Y, 2) = Math.Round(bref_offset.Position.Y, 2) And Math.Round(entity_postojeci.StartPoint.X, 2) = Math.Round(bref_offset.Position.X - 0.1, 2) Then

                                            entity_postojeci.StartPoint = New Point3d(bref_offset.Position.X - 0.1, pozicija_point.Y, 0)

                                        End If

                                    End If

                                    ' "DLS" mirrors "LLS" on the right side, at X + 0.1.
                                    If drugi_dopisni_broj_postojeci = "DLS" Then
                                        If Math.Round(entity_postojeci.StartPoint.Y, 2) = Math.Round(bref_offset.Position.Y, 2) And Math.Round(entity_postojeci.StartPoint.X, 2) = Math.Round(bref_offset.Position.X + 0.1, 2) Then

                                            entity_postojeci.StartPoint = New Point3d(bref_offset.Position.X + 0.1, pozicija_point.Y, 0)

                                        End If

                                    End If

                                End If
                            Next
                        End If

                        Dim idCol1 As New ObjectIdCollection
                        Dim filTypes1(2) As TypedValue

                        ' Texts are filtered by the layer application name and also by oib_r as a
                        ' second 1001 value.
                        filTypes1(0) = New TypedValue(0, "Text,")
                        filTypes1(1) = New TypedValue(1001, bref_offset.Layer & "_P")
                        filTypes1(2) = New TypedValue(1001, oib_r)
                        Dim filCol1 As New SelectionFilter(filTypes1)
                        Dim edCig1 As Editor = brx.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim rCig1 As PromptSelectionResult
                        rCig1 = edCig1.SelectAll(filCol1)
                        If rCig1.Status = PromptStatus.OK Then
                            Dim sSet1 As SelectionSet = rCig1.Value
                            idCol1 = New ObjectIdCollection(sSet1.GetObjectIds)

                            For Each oid As ObjectId In idCol1
                                Dim entity_telefon_postojeci As Entity
                                Dim entity_postojeci As DBText
                                ' Opened for write and cast to DBText. Missing xdata aborts
                                ' uncommitted, as in the line loop.
                                entity_telefon_postojeci = tr.GetObject(oid, OpenMode.ForWrite)
                                entity_postojeci = entity_telefon_postojeci
                                k_kota = 0
                                Dim xdataentity As ResultBuffer = entity_telefon_postojeci.GetXDataForApplication(bref_offset.Layer & "_P")
                                If xdataentity Is Nothing Then
                                    tr.Dispose()
                                    Return 0
                                Else
                                    For Each tv As TypedValue In xdataentity
                                        If k_kota = 1 Then
                                            id_postojeci = tv.Value.ToString
                                        End If
                                        If k_kota = 2 Then
                                            drugi_dopisni_broj_postojeci = tv.Value.ToString
                                        End If
                                        If k_kota = 3 Then
                                            nulti_dopisni_broj_postojeci = tv.Value.ToString
                                        End If
                                        If k_kota = 4 Then
                                            lijevi_dopisni_broj_postojeci = tv.Value.ToString
                                        End If
                                        If k_kota = 5 Then
                                            desni_dopisni_broj_postojeci = tv.Value.ToString
                                        End If
                                        If k_kota = 6 Then
                                            sirine_dijelova_cijevi_postojeci = tv.Value.ToString
                                        End If


                                        k_kota = k_kota + 1
                                    Next

                                    test_za_decimalu = 0.6
                                    If Mid(test_za_decimalu.ToString, 2, 1) = "." Then

                                        id_postojeci = id_postojeci.Replace(",", ".")
                                        drugi_dopisni_broj_postojeci = drugi_dopisni_broj_postojeci.Replace(",", ".")
                                        nulti_dopisni_broj_postojeci = nulti_dopisni_broj_postojeci.Replace(",", ".")
                                        lijevi_dopisni_broj_postojeci = lijevi_dopisni_broj_postojeci.Replace(",", ".")
                                        desni_dopisni_broj_postojeci = desni_dopisni_broj_postojeci.Replace(",", ".")
                                        sirine_dijelova_cijevi_postojeci = sirine_dijelova_cijevi_postojeci.Replace(",", ".")


                                    End If

                                    If Mid(test_za_decimalu.ToString, 2, 1) = "," Then
                                        id_postojeci = id_postojeci.Replace(".", ",")
                                        drugi_dopisni_broj_postojeci = drugi_dopisni_broj_postojeci.Replace(".", ",")
                                        nulti_dopisni_broj_postojeci = nulti_dopisni_broj_postojeci.Replace(".", ",")
                                        lijevi_dopisni_broj_postojeci = lijevi_dopisni_broj_postojeci.Replace(".", ",")
                                        desni_dopisni_broj_postojeci = desni_dopisni_broj_postojeci.Replace(".", ",")
                                        sirine_dijelova_cijevi_postojeci = sirine_dijelova_cijevi_postojeci.Replace(".", ",")

                                    End If

                                    ' A TDI text is rewritten only when its own identifier matches
                                    ' the KD identifier. The expression reduces to tocka_kt.Y
                                    ' minus the new KD Y, because the pointer Y and visina_kote_P
                                    ' cancel. Example: KT Y 98.50 and new Y 100.30 give -1.80. The
                                    ' Double is converted implicitly to text, then parsed back
                                    ' with CDbl and formatted to two decimals.
                                    If drugi_dopisni_broj_postojeci = "TDI" And id = id_postojeci Then

                                        entity_postojeci.TextString = tocka_kt.Y - tocka_pointera.Y + visina_kote_P - (pozicija_point.Y - tocka_pointera.Y + visina_kote_P)
                                        entity_postojeci.TextString = Format(CDbl(entity_postojeci.TextString), "0.00")
                                    End If
                                End If
                            Next
                        End If

                        '*************************PROMJENA PODATAKA U BAZI**********************************************
                        pom_str = pozicija_point.Y - tocka_pointera.Y + visina_kote_P
                        ' pom_str now holds the new label value with two decimals, written with
                        ' the current culture's separator.
                        pom_str = Format(CDbl(pom_str), "0.00")

                        ' The record is updated before the block moves. The call passes the KT Y
                        ' (origin Y if the identifiers differed), the formatted label value, the
                        ' kind "KD", the KD layer and the list index.
                        promjeni_podatke_ro_object_id(id, tocka_kt.Y, pom_str, "KD", bref_offset.Layer, broj_u_listi)

                        ' Only now is the KD block moved to the new Y, after the line matches that
                        ' relied on its old position.
                        bref_offset.Position = New Point3d(bref_offset.Position.X, pozicija_point.Y, 0)
                        ' Other longitudinal labels with this identifier are shifted by
                        ' d_y_offseta. It holds the same value as pom_str, as a rounded Double.
                        pomakni_kote_ostalih_uzduznih(id, bref_offset.Layer, "KD", d_y_offseta)


                    End If


                    ' Commit saves every edit above; the explicit Dispose is followed by the Using
                    ' block's own disposal.
                    tr.Commit()
                    tr.Dispose()

                End Using
            End If
        End If

        ' Reached both after a completed update and when either list entry was null.
        Return 0


    End Function
    ''' <summary>
    ''' For every ESSO_KT block tagged with lejer_r and oib_r, writes into that block's TDIL texts
    ''' the distance from the block's Y down to Y_KOORDINATA_DUB_ISKOPA. The result is always 0.
    ''' </summary>
    Public Function PROMJENA_DUB_ISKOPA_L(ByVal oib_r As String, ByVal lejer_r As String, ByVal Y_KOORDINATA_DUB_ISKOPA As Double)

        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Dim test_za_decimalu As Double

        Dim id As String = "0"
        Dim broj_dept As String = "0"
        Dim nulti_dept As String = "0"
        Dim lijevi_dept As String = "0"
        Dim desni_dept As String = "0"
        Dim sirine_dijelova_cijevi As String = "0"
        Dim dno_cijevi As String = "0"
        ' These start as "0". Because they are declared outside the loops, a text whose xdata is
        ' shorter keeps an earlier text's values for the positions it lacks.
        Dim dno_cijevi_kota As String = "0"
        Dim broj_dept_kota As String = "0"
        Dim nulti_dept_kota As String = "0"
        Dim lijevi_dept_kota As String = "0"
        Dim desni_dept_kota As String = "0"
        Dim sirine_dijelova_cijevi_kota As String = "0"
        Dim id_kota As String

        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim idCol1 As New ObjectIdCollection
            Dim filTypes1(2) As TypedValue
            ' DXF 2 filters on the block name ESSO_KT; the two 1001 values are lejer_r plus "_P"
            ' and oib_r.
            filTypes1(0) = New TypedValue(2, "ESSO_KT")
            filTypes1(1) = New TypedValue(1001, lejer_r & "_P")
            filTypes1(2) = New TypedValue(1001, oib_r)
            Dim filCol1 As New SelectionFilter(filTypes1)
            Dim edCig1 As Editor = brx.Application.DocumentManager.MdiActiveDocument.Editor
            Dim rCig1 As PromptSelectionResult
            rCig1 = edCig1.SelectAll(filCol1)

            If rCig1.Status = PromptStatus.OK Then
                Dim sSet1 As SelectionSet = rCig1.Value
                idCol1 = New ObjectIdCollection(sSet1.GetObjectIds)

                For Each oid As ObjectId In idCol1
                    Dim ent1_offset_kote As Entity
                    Dim bref_offset_ktoe As BlockReference = Nothing
                    ' The block is opened for write, though only its Position and Layer are read.
                    ' Its xdata is only checked for presence, and if it is absent the transaction
                    ' is discarded and the method returns 0.
                    ent1_offset_kote = tr.GetObject(oid, OpenMode.ForWrite)
                    bref_offset_ktoe = ent1_offset_kote

                    Dim k As Integer = 0
                    Dim xdataentity As ResultBuffer = ent1_offset_kote.GetXDataForApplication(bref_offset_ktoe.Layer & "_P")
                    If xdataentity Is Nothing Then
                        tr.Dispose()
                        Return 0
                    End If



                    'Selekcija kotu tocaka,dubina iskopa za sve
                    Dim idCol2_KOTE As New ObjectIdCollection
                    Dim filTypes(2) As TypedValue

                    ' The text search is repeated for each matching block and uses that block's
                    ' own layer for the application name. With several ESSO_KT blocks, the same
                    ' texts can be rewritten more than once, and the last block's value remains.
                    filTypes(0) = New TypedValue(0, "Text,")
                    filTypes(1) = New TypedValue(1001, bref_offset_ktoe.Layer & "_P")
                    filTypes(2) = New TypedValue(1001, oib_r)
                    Dim filCol2_KOTE As New SelectionFilter(filTypes)
                    Dim edCig2_KOTE As Editor = brx.Application.DocumentManager.MdiActiveDocument.Editor
                    Dim rCig2_KOTE As PromptSelectionResult
                    rCig2_KOTE = edCig2_KOTE.SelectAll(filCol2_KOTE)
                    If rCig2_KOTE.Status = PromptStatus.OK Then
                        Dim sSet2_KOTE As SelectionSet = rCig2_KOTE.Value
                        idCol2_KOTE = New ObjectIdCollection(sSet2_KOTE.GetObjectIds)


                        For Each oid2 As ObjectId In idCol2_KOTE
                            Dim ent2_offset_kote As Entity
                            Dim bref_offset_ktoe2 As DBText = Nothing
                            ent2_offset_kote = tr.GetObject(oid2, OpenMode.ForWrite)
                            bref_offset_ktoe2 = ent2_offset_kote

                            Dim k_kote As Integer = 0
                            Dim xdataentity_kota As ResultBuffer = ent2_offset_kote.GetXDataForApplication(bref_offset_ktoe.Layer & "_P")
                            If xdataentity_kota Is Nothing Then
                                tr.Dispose()
                                Return 0
                            Else
                                ' Positions match the texts read in racunanje_kote_dna_object_id,
                                ' but the variable names are shifted: broj_dept_kota holds entry
                                ' 1, the identifier, and nulti_dept_kota holds entry 2, the tag.
                                For Each tv As TypedValue In xdataentity_kota
                                    If k_kote = 1 Then
                                        broj_dept_kota = tv.Value.ToString
                                    End If
                                    If k_kote = 2 Then
                                        nulti_dept_kota = tv.Value.ToString
                                    End If
                                    If k_kote = 3 Then
                                        lijevi_dept_kota = tv.Value.ToString
                                    End If
                                    If k_kote = 4 Then
                                        desni_dept_kota = tv.Value.ToString
                                    End If
                                    If k_kote = 5 Then
                                        sirine_dijelova_cijevi_kota = tv.Value.ToString
                                    End If
                                    If k_kote = 6 Then
                                        dno_cijevi_kota = tv.Value.ToString
                                    End If


                                    k_kote = k_kote + 1
                                Next

                                ' This is the same decimal-separator normalization as in
                                ' racunanje_kote_dna_object_id.
                                test_za_decimalu = 0.6
                                If Mid(test_za_decimalu.ToString, 2, 1) = "." Then

                                    broj_dept_kota = broj_dept_kota.Replace(",", ".")
                                    nulti_dept_kota = nulti_dept_kota.Replace(",", ".")
                                    lijevi_dept_kota = lijevi_dept_kota.Replace(",", ".")
                                    desni_dept_kota = desni_dept_kota.Replace(",", ".")
                                    sirine_dijelova_cijevi_kota = sirine_dijelova_cijevi_kota.Replace(",", ".")
                                    dno_cijevi_kota = dno_cijevi_kota.Replace(",", ".")

                                End If

                                If Mid(test_za_decimalu.ToString, 2, 1) = "," Then
                                    broj_dept_kota = broj_dept_kota.Replace(".", ",")
                                    nulti_dept_kota = nulti_dept_kota.Replace(".", ",")
                                    lijevi_dept_kota = lijevi_dept_kota.Replace(".", ",")
                                    desni_dept_kota = desni_dept_kota.Replace(".", ",")
                                    sirine_dijelova_cijevi_kota = sirine_dijelova_cijevi_kota.Replace(".", ",")
                                    dno_cijevi_kota = dno_cijevi_kota.Replace(".", ",")

                                End If
                                '************************************************************************************************************************************************
                                If nulti_dept_kota = "TDIL" And oib_r = broj_dept_kota Then


                                    bref_offset_ktoe2.TextString = bref_offset_ktoe.Position.Y - Y_KOORDINATA_DUB_ISKOPA
                                    bref_offset_ktoe2.TextString = Format(CDbl(bref_offset_ktoe2.TextString), "0.00")
                                End If


                            End If
                        Next
                    End If

                Next
            End If


            ' Commit happens once, after all blocks and texts have been processed; an earlier
            ' missing-xdata exit discards everything.
            tr.Commit()
            tr.Dispose()

        End Using

        Return 0
    End Function
End Module
