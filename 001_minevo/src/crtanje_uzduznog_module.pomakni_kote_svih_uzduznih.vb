' Moves the height markers of one REVIZIJSKO OKNO block, found by item 1 equal to oib_ob, to a new
' Y, and drags tagged lines and numeric text labels along with them. A read-only first pass finds
' that block and takes one name, or a ';'-separated list of names, from its item 22. For each
' name, ESSO_POINTER blocks on layer ESS_KANAL_<name> give the base for the new Y, called novo.
' Matching marker blocks are then processed in a fixed order: neighbour positions are collected,
' lines at the old position are moved, labels are rewritten, and the marker moves last.
' Function-level values carry over between markers and names, and every Return yields False.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.LayerManager
Imports Teigha.Runtime
Imports Teigha

Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports ESS

Imports Newtonsoft.Json.Linq

Imports Newtonsoft.Json
Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' The declaration has no return type, so the function returns Object, and every Return in the
    ''' body hands back False, whether markers were moved or an xdata record was missing. oib_ob
    ''' identifies the REVIZIJSKO OKNO block and its markers. id picks the marker block name.
    ''' pozicija feeds novo and the TKN, TKU, TKT, KTDIL and KTDID labels. pozicija_post_ter feeds
    ''' razlika for TERP line ends. oib_ob is passed ByVal, so the separator swaps applied to it
    ''' below stay local to this call.
    ''' </summary>
    Function pomakni_kote_svih_uzduznih(ByVal oib_ob As String, ByVal lej_stari As String, ByVal id As String, ByVal pozicija As Double, ByVal pozicija_post_ter As Double)

        ' Taken from the ESSO_KT block on the marker's layer whose item 1 matches the marker; the
        ' TDIL, TDID and KD-case TDI labels subtract novo from its Y. Point3d is a structure, so
        ' it starts at the origin. It is not reset between markers, so a marker without its own
        ' ESSO_KT reuses the last one found.
        Dim pocetna_tocka_tekst As Point3d
        ' Receives the position of the matching ESSO_KU block during the neighbour lookups; like
        ' the other collected points, it starts at the origin.
        Dim krajnja_tocka_tekst As Point3d
        ' Never assigned in this function, so it stays at the origin and its Y is 0. In each label
        ' formula it appears twice with opposite signs and drops out, so those labels do not
        ' depend on it.
        Dim pozicija_bloka As Point3d
        ' Position of the ESSO_KD block whose item 1 matches the marker; the KT case writes novo
        ' minus its Y into TDI labels. While no ESSO_KD has matched, it is the origin, and such a
        ' label then shows novo itself.
        Dim pocetna_tocka_kota_DOLAZNI As Point3d
        ' Position of the matching ESSO_KI block, collected in the same lookup sequence as the
        ' other three points and likewise kept across markers.
        Dim pocetna_tocka_kota_NIVELETE As Point3d

        'postojeci podatci stare tocke:
        Dim naziv_objekta As String = "0"
        ' In the first pass it holds item 2 of the ESScad record, and a block is accepted only
        ' when that item reads REVIZIJSKO OKNO. Inside the marker loop it is overwritten with item
        ' 2 of the marker's own record, and that code (KN, KD, KU or KT) decides which lines and
        ' labels are moved.
        Dim Rid As String = "0"
        ' plin through RBRG_y_obj_ranije receive items 3 to 30 of the ESScad record by position.
        ' Each starts as "0", and a record shorter than 30 items leaves the remaining variables at
        ' whatever the previous block set.
        Dim plin As String = "0"
        Dim punjenje As String = "0"
        Dim podzem_iznad As String = "0"
        Dim materijal As String = "0"
        Dim dimenzija_zivot_cijevi As String = "0"
        Dim Rid_opis_obj_ranije As String = "0"
        Dim dubina_obj_ranije As String = "0"
        Dim dubina_kote_obj_ranije As String = "0"
        Dim kota_nivelete_obj_ranije As String = "0"
        Dim smjer_obj_ranije As String = "0"
        Dim geo_obj_ranije As String = "0"
        Dim RBTr_obj_ranije As String = "0"
        Dim rbtr_y_obj_ranije As String = "0"
        Dim RBRP_obj_ranije As String = "0"
        Dim RBRG_obj_ranije As String = "0"
        Dim Tlral_obj_ranije As String = "0"
        Dim Tlral_y_obj_ranije As String = "0"
        Dim Tlaru_obj_ranije As String = "0"
        Dim Tlaru_y_obj_ranije As String = "0"
        Dim TLRVH_obj_ranije As String = "0"
        Dim jig_obj_ranije As String = "0"
        Dim jigs_y As String = "0"
        Dim geof As String = "0"
        Dim pad_obj_ranije As String = "0"
        Dim pad_2_obj_ranije As String = "0"
        Dim pad_t_obj_ranije As String = "0"
        Dim pad_uk_obj_ranije As String = "0"
        Dim RBRG_y_obj_ranije As String = "0"

        ' Set to REVIZIJSKO OKNO only when a block is found whose item 1 equals oib_ob and whose
        ' item 2 is that text. While it stays empty, the guard after the first pass skips all
        ' edits and the function falls through to its final Return False.
        Dim naziv_objekta_stari As String = ""
        ' Item 1 of the accepted block. It equals oib_ob when it is set, which satisfies the
        ' second half of the guard that follows the first pass.
        Dim oib_objekta_stari As String = ""
        ' Name taken from item 22 of the accepted block. It forms layer ESS_KANAL_<name> and
        ' regapps ESS_KANAL_<name>_N and ESS_KANAL_<name>_P, and a ';' in it switches to the
        ' per-name loop. Example: "K1" gives layer ESS_KANAL_K1 and regapp ESS_KANAL_K1_N.
        Dim dimenzija_kanala As String = ""
        ' Starts as "0" and is overwritten by item 22 of every block that has one, whether
        ' accepted or not; only its value at the moment a block is accepted is copied into
        ' dimenzija_kanala.
        Dim kanal_izvorni As String = "0"
        ' Reset to False before each marker and set to True only when a DLC line of that marker
        ' yields a gradient. PC labels are therefore rewritten only with a value computed for the
        ' current marker.
        Dim pad_izracunat As Boolean = False

        ' oib_objekta_OM_Y_POS through lejer_OM_Y_POS hold items 1 to 6 of each line or text
        ' record read in the move passes. Item 1 ties the entity to a block id, item 2 is its tag
        ' (DEBS, DLC, TKN, PC and so on), item 3 is an offset multiplied by 0.001, item 4 is the
        ' zone and item 5 is a dimension multiplied by 0.001. In the KU case, item 3 also
        ' identifies PC labels.
        Dim oib_objekta_OM_Y_POS As String = "0"
        Dim naziv_objekta_OM_Y_POS As String = "0"
        Dim sifra_elementa_OM_Y_POS As String = "0"
        Dim visinska_zona As String = "0"
        Dim dimenzija_cijevi_D As String = "0"
        Dim lejer_OM_Y_POS As String = "0"

        ' Set to 0.6 just before every culture check. Under the current culture its text is "0.6"
        ' or "0,6", and Mid(…, 2, 1) picks the second character, the local decimal separator,
        ' which decides the direction of each swap.
        Dim pom As Double
        ' Used when an ESSO_POINTER record has no item 3; otherwise it is replaced by item 3 and
        ' kept for later pointers and names that lack one. It is the gap between the marker and
        ' DEBS line ends, and it enters the TDIL, TDID, KTDIL and KTDID labels.
        Dim visina_novog_unosa As Double = 0.1
        ' Scaled dimension, D × 0.001, stored by the last tagged line that matched its marker. It
        ' is 0 until a line matches and is not reset between markers or names, so a marker with no
        ' matching line uses the previous value in its labels.
        Dim dimenzija_cijevi_m As Double = 0
        ' Multiplies the horizontal run in the gradient formula; it is 1 unless item 2 of an
        ' ESSO_POINTER record sets it. Example: a run of 10 with multiplier 0.5 counts as 5, so a
        ' drop of 0.5 gives −10 instead of −5. A multiplier of 0 makes the run zero and the
        ' division non-finite.
        Dim podaci_mjerila_cijevi As Double = 1

        Dim lej_ As String = ""
        lej_ = Right(lej_stari, lej_stari.Length - 10)
        'pocetak - provjera postojecih kota:

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' The same database object is later asked for its REGAPP table inside the edit
        ' transactions of both branches.
        Dim acCurDb As Database = acDoc.Database

        ' First transaction: blocks are opened for write, but nothing in them is changed. It only
        ' collects the xdata of the REVIZIJSKO OKNO block and is committed before any edit
        ' transaction starts.
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim objectIdNames As New ObjectIdCollection()
            ' Seven filter items: ESScad xdata is required, and each of the two type exclusions,
            ' lines and single-line text, is wrapped in its own <not … not> pair. Only other
            ' entity kinds that carry that xdata are returned.
            Dim values(6) As TypedValue
            values.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
            values.SetValue(New TypedValue(DxfCode.Operator, "<not"), 1)
            values.SetValue(New TypedValue(DxfCode.Start, "Line,"), 2)
            values.SetValue(New TypedValue(DxfCode.Operator, "not>"), 3)
            values.SetValue(New TypedValue(DxfCode.Operator, "<not"), 4)
            values.SetValue(New TypedValue(DxfCode.Start, "Text,"), 5)
            values.SetValue(New TypedValue(DxfCode.Operator, "not>"), 6)

            Dim filtarrt As SelectionFilter = New SelectionFilter(values)
            Dim docEdpw As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            ' Scans the whole drawing rather than a user pick. A status other than OK, such as an
            ' empty result, skips to the commit; naziv_objekta_stari then stays empty and nothing
            ' is moved.
            Dim acSSPromptg As PromptSelectionResult = docEdpw.SelectAll(filtarrt)

            If acSSPromptg.Status = PromptStatus.OK Then
                Dim selSetw As SelectionSet = acSSPromptg.Value
                objectIdNames = New ObjectIdCollection(selSetw.GetObjectIds)
                ' The loop visits every selected entity. Only block references have their xdata
                ' read, but the id comparison after the type check runs for each entity.
                For Each var As Object In objectIdNames
                    Dim acEnt1w As Entity = acTrans.GetObject(var, OpenMode.ForWrite)
                    'dohvacanje XDATA-e:
                    If TypeOf (acEnt1w) Is BlockReference Then

                        Dim acBlkRef12w As BlockReference = acEnt1w
                        ' Position counter. Position 0 of an xdata record is the application-name
                        ' entry, so data items start at 1.
                        Dim i As Integer = 0
                        ' Returns only the ESScad part of the entity's xdata, not records of other
                        ' applications.
                        Dim rb1w As ResultBuffer = acEnt1w.GetXDataForApplication("ESScad")
                        ' The selection filter demands ESScad xdata, so a selected block normally
                        ' has this record. If it does not, the transaction is disposed without
                        ' Commit and the call ends with False before any edit.
                        If rb1w Is Nothing Then
                            acTrans.Dispose()
                            Return False
                        End If
                        ' Items are assigned purely by position; anything past item 30 is counted
                        ' and then discarded.
                        For Each tv As TypedValue In rb1w
                            If i = 1 Then
                                ' Item 1, the id compared with oib_ob after the separator swaps.
                                naziv_objekta = tv.Value.ToString()
                            End If
                            If i = 2 Then
                                ' Item 2, which must read REVIZIJSKO OKNO for this block to be
                                ' accepted.
                                Rid = tv.Value.ToString()
                            End If
                            If i = 3 Then
                                plin = tv.Value.ToString()
                            End If
                            If i = 4 Then
                                punjenje = tv.Value.ToString()
                            End If
                            If i = 5 Then
                                podzem_iznad = tv.Value.ToString()
                            End If
                            If i = 6 Then
                                materijal = tv.Value.ToString()
                            End If
                            If i = 7 Then
                                dimenzija_zivot_cijevi = tv.Value.ToString()
                            End If
                            If i = 8 Then
                                Rid_opis_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 9 Then
                                dubina_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 10 Then
                                dubina_kote_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 11 Then
                                kota_nivelete_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 12 Then
                                smjer_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 13 Then
                                geo_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 14 Then
                                RBTr_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 15 Then
                                rbtr_y_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 16 Then
                                RBRP_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 17 Then
                                RBRG_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 18 Then
                                Tlral_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 19 Then
                                Tlral_y_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 20 Then
                                Tlaru_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 21 Then
                                Tlaru_y_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 22 Then
                                TLRVH_obj_ranije = tv.Value.ToString()
                                kanal_izvorni = TLRVH_obj_ranije
                            End If
                            If i = 23 Then
                                jig_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 24 Then
                                jigs_y = tv.Value.ToString()
                            End If
                            If i = 25 Then
                                geof = tv.Value.ToString()
                            End If
                            If i = 26 Then
                                pad_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 27 Then
                                pad_2_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 28 Then
                                pad_t_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 29 Then
                                pad_uk_obj_ranije = tv.Value.ToString()
                            End If
                            If i = 30 Then
                                RBRG_y_obj_ranije = tv.Value.ToString()
                            End If
                            i = i + 1
                        Next
                        ' Probe value for the culture check: its text is "0.6" under a dot culture
                        ' and "0,6" under a comma culture.
                        pom = 0.6
                        ' Dot culture: every comma in the values read above becomes a dot, so
                        ' numeric text parses under this culture when it is converted later.
                        ' Example: "1,25" becomes "1.25".
                        If Mid(pom.ToString(), 2, 1) = "." Then
                            Rid = Rid.Replace(",", ".")
                            plin = plin.Replace(",", ".")
                            punjenje = punjenje.Replace(",", ".")
                            podzem_iznad = podzem_iznad.Replace(",", ".")
                            materijal = materijal.Replace(",", ".")
                            dimenzija_zivot_cijevi = dimenzija_zivot_cijevi.Replace(",", ".")
                            Rid_opis_obj_ranije = Rid_opis_obj_ranije.Replace(",", ".")
                            dubina_obj_ranije = dubina_obj_ranije.Replace(",", ".")
                            dubina_kote_obj_ranije = dubina_kote_obj_ranije.Replace(",", ".")
                            kota_nivelete_obj_ranije = kota_nivelete_obj_ranije.Replace(",", ".")
                            smjer_obj_ranije = smjer_obj_ranije.Replace(",", ".")
                            geo_obj_ranije = geo_obj_ranije.Replace(",", ".")
                            RBTr_obj_ranije = RBTr_obj_ranije.Replace(",", ".")
                            rbtr_y_obj_ranije = rbtr_y_obj_ranije.Replace(",", ".")
                            RBRP_obj_ranije = RBRP_obj_ranije.Replace(",", ".")
                            RBRG_obj_ranije = RBRG_obj_ranije.Replace(",", ".")
                            Tlral_obj_ranije = Tlral_obj_ranije.Replace(",", ".")
                            Tlral_y_obj_ranije = Tlral_y_obj_ranije.Replace(",", ".")
                            Tlaru_obj_ranije = Tlaru_obj_ranije.Replace(",", ".")
                            Tlaru_y_obj_ranije = Tlaru_y_obj_ranije.Replace(",", ".")
                            TLRVH_obj_ranije = TLRVH_obj_ranije.Replace(",", ".")
                            jig_obj_ranije = jig_obj_ranije.Replace(",", ".")
                            jigs_y = jigs_y.Replace(",", ".")
                            geof = geof.Replace(",", ".")
                            pad_obj_ranije = pad_obj_ranije.Replace(",", ".")
                            pad_2_obj_ranije = pad_2_obj_ranije.Replace(",", ".")
                            pad_t_obj_ranije = pad_t_obj_ranije.Replace(",", ".")
                            pad_uk_obj_ranije = pad_uk_obj_ranije.Replace(",", ".")
                            RBRG_y_obj_ranije = RBRG_y_obj_ranije.Replace(",", ".")
                        End If

                        ' Comma culture: the reverse swap, so "1.25" becomes "1,25". At most one
                        ' of the two blocks runs; a culture whose separator is neither character
                        ' leaves every value as read.
                        If Mid(pom.ToString(), 2, 1) = "," Then
                            Rid = Rid.Replace(".", ",")
                            plin = plin.Replace(".", ",")
                            punjenje = punjenje.Replace(".", ",")
                            podzem_iznad = podzem_iznad.Replace(".", ",")
                            materijal = materijal.Replace(".", ",")
                            dimenzija_zivot_cijevi = dimenzija_zivot_cijevi.Replace(".", ",")
                            Rid_opis_obj_ranije = Rid_opis_obj_ranije.Replace(".", ",")
                            dubina_obj_ranije = dubina_obj_ranije.Replace(".", ",")
                            dubina_kote_obj_ranije = dubina_kote_obj_ranije.Replace(".", ",")
                            kota_nivelete_obj_ranije = kota_nivelete_obj_ranije.Replace(".", ",")
                            smjer_obj_ranije = smjer_obj_ranije.Replace(".", ",")
                            geo_obj_ranije = geo_obj_ranije.Replace(".", ",")
                            RBTr_obj_ranije = RBTr_obj_ranije.Replace(".", ",")
                            rbtr_y_obj_ranije = rbtr_y_obj_ranije.Replace(".", ",")
                            RBRP_obj_ranije = RBRP_obj_ranije.Replace(".", ",")
                            RBRG_obj_ranije = RBRG_obj_ranije.Replace(".", ",")
                            Tlral_obj_ranije = Tlral_obj_ranije.Replace(".", ",")
                            Tlral_y_obj_ranije = Tlral_y_obj_ranije.Replace(".", ",")
                            Tlaru_obj_ranije = Tlaru_obj_ranije.Replace(".", ",")
                            Tlaru_y_obj_ranije = Tlaru_y_obj_ranije.Replace(".", ",")
                            TLRVH_obj_ranije = TLRVH_obj_ranije.Replace(".", ",")
                            jig_obj_ranije = jig_obj_ranije.Replace(".", ",")
                            jigs_y = jigs_y.Replace(".", ",")
                            geof = geof.Replace(".", ",")
                            pad_obj_ranije = pad_obj_ranije.Replace(".", ",")
                            pad_2_obj_ranije = pad_2_obj_ranije.Replace(".", ",")
                            pad_t_obj_ranije = pad_t_obj_ranije.Replace(".", ",")
                            pad_uk_obj_ranije = pad_uk_obj_ranije.Replace(".", ",")
                            RBRG_y_obj_ranije = RBRG_y_obj_ranije.Replace(".", ",")
                        End If

                    End If

                    ' The id test runs for every selected entity, after the type check, using the
                    ' values as swapped above.
                    If oib_ob = naziv_objekta Then

                        ' Acceptance also needs item 2 to read REVIZIJSKO OKNO. If several blocks
                        ' pass, the last one in selection order wins, and its item 22 becomes
                        ' dimenzija_kanala.
                        If Rid = "REVIZIJSKO OKNO" Then
                            naziv_objekta_stari = Rid
                            oib_objekta_stari = naziv_objekta
                            ' Item 22 of the shaft block holds its channel name, or several names
                            ' separated by ';'. The value is taken as stored, before the separator
                            ' swap above, so the layer and regapp lookups below see the real name.
                            dimenzija_kanala = kanal_izvorni
                        End If

                    End If

                Next

            End If

            ' Ends the read pass. From here on only the recorded strings are used, and each edit
            ' pass opens its own transaction.
            acTrans.Commit()
            acTrans.Dispose()
        End Using
        'kraj - provjera postojecih kota
        'nastavak:

        If naziv_objekta_stari = "REVIZIJSKO OKNO" And oib_ob = oib_objekta_stari Then
            ' The guard above lets the edits run only when the first pass accepted a block. InStr
            ' returns 0 when there is no ';', so a single name takes this one-transaction path. A
            ' list such as "K1;K2" goes to the Else branch, which repeats the same work once per
            ' name.
            If InStr(1, dimenzija_kanala, ";", vbBinaryCompare) = 0 Then

                Dim acDoc222 As Document = Application.DocumentManager.MdiActiveDocument
                Dim acCurDb222 As Database = acDoc222.Database
                ' All edits for the single name go through this transaction. Each early Return
                ' below disposes it without Commit, which aborts it and discards every change made
                ' through it so far, including moves of earlier markers.
                Using acTrans222 As Transaction = acCurDb222.TransactionManager.StartTransaction()
                    Dim objectIdNames222 As New ObjectIdCollection()

                    ' Three conditions must hold together: block name ESSO_POINTER, xdata under
                    ' ESS_KANAL_<name>_N, and layer ESS_KANAL_<name>. Example: name "K1" needs
                    ' regapp ESS_KANAL_K1_N on layer ESS_KANAL_K1.
                    Dim values222(2) As TypedValue
                    values222.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_POINTER"), 0)
                    values222.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & dimenzija_kanala & "_N"), 1)
                    values222.SetValue(New TypedValue(DxfCode.LayerName, "ESS_KANAL_" & dimenzija_kanala), 2)

                    Dim filtarrt222 As SelectionFilter = New SelectionFilter(values222)
                    Dim docEdpw222 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                    ' If no ESSO_POINTER matches, nothing is moved and the empty transaction is
                    ' committed.
                    Dim acSSPromptg222 As PromptSelectionResult = docEdpw222.SelectAll(filtarrt222)
                    If acSSPromptg222.Status = PromptStatus.OK Then
                        Dim selSetw222 As SelectionSet = acSSPromptg222.Value
                        objectIdNames222 = New ObjectIdCollection(selSetw222.GetObjectIds)
                        ' Each matching ESSO_POINTER runs the whole marker search with novo taken
                        ' from its own Y. With two pointers on the layer, the same markers are
                        ' moved twice, and the second pass compares against the heights the first
                        ' pass left.
                        For Each var222 As Object In objectIdNames222
                            Dim acEnt1w_N As Entity = acTrans222.GetObject(var222, OpenMode.ForWrite)
                            Dim acBlkRef_N As BlockReference = acEnt1w_N
                            'dohvacanje XDATA-e:
                            Dim jedinica_mjere_cijene_stupa_2 As String = "3"
                            ' Item 1 of the pointer record, kept as text and converted implicitly
                            ' wherever it is subtracted. Unlike items 2 and 3, it gets no
                            ' separator swap, so it has to be stored in the local decimal form. It
                            ' is reset to "0" for each pointer.
                            Dim visinska_razlika As String = "0"
                            ' Item counter for the pointer record; position 0 is the
                            ' application-name entry.
                            Dim i_N As Integer = 0
                            Dim i_N_ As Integer = 0
                            ' Reads the record under the same _N regapp that the filter required.
                            Dim rb1w_N As ResultBuffer = acEnt1w_N.GetXDataForApplication("ESS_KANAL_" & dimenzija_kanala & "_N")
                            ' Because of the filter, this record is normally present. If it is
                            ' missing, the transaction is abandoned uncommitted and the call
                            ' returns False.
                            If rb1w_N Is Nothing Then
                                acTrans222.Dispose()
                                Return False
                            End If
                            ' Items 1 to 3 feed the height offset, the run multiplier and the DEBS
                            ' gap used for every marker of this pointer.
                            For Each tv_N As TypedValue In rb1w_N
                                If i_N = 1 Then
                                    visinska_razlika = tv_N.Value.ToString()
                                End If
                                If i_N = 2 Then
                                    ' The scale is brought to the local separator, as item 3 is,
                                    ' before it goes into a Double.
                                    podaci_mjerila_cijevi = Module2.pretvori_separator(tv_N.Value.ToString())
                                End If
                                If i_N = 3 Then
                                    Dim podaci_za_rezervacije_string As String = tv_N.Value.ToString()
                                    ' Resets the probe value before item 3 is brought to the local
                                    ' separator.
                                    pom = 0.6

                                    If Mid(pom.ToString(), 2, 1) = "," Then
                                        podaci_za_rezervacije_string = podaci_za_rezervacije_string.Replace(".", ",")
                                    End If
                                    If Mid(pom.ToString(), 2, 1) = "." Then
                                        podaci_za_rezervacije_string = podaci_za_rezervacije_string.Replace(",", ".")
                                    End If
                                    ' Implicit String-to-Double conversion; a non-numeric item 3
                                    ' throws InvalidCastException here. Example: "0,15" under a
                                    ' dot culture is swapped to "0.15" and stored as 0.15.
                                    visina_novog_unosa = podaci_za_rezervacije_string
                                End If
                                If i_N = 5 Then
                                    jedinica_mjere_cijene_stupa_2 = CDbl(tv_N.Value.ToString())
                                End If

                                i_N = i_N + 1
                            Next

                            'pocetak - pozicija za micanje tocke:
                            vrati_tocku_uzduzni = acBlkRef_N.Position
                            ' Marker block name chosen by id: KT gives ESSO_KT, KN gives ESSO_KI,
                            ' KD gives ESSO_KD and KU gives ESSO_KU. Any other id keeps the
                            ' ESSO_KT default, so an unexpected id still processes ESSO_KT
                            ' markers.
                            Dim pod As String = "ESSO_KT"
                            If id = "KT" Then
                                pod = "ESSO_KT"
                            End If
                            ' The KN id maps to ESSO_KI, not to a block named after KN.
                            If id = "KN" Then
                                pod = "ESSO_KI"
                            End If
                            If id = "KD" Then
                                pod = "ESSO_KD"
                            End If
                            If id = "KU" Then
                                pod = "ESSO_KU"
                            End If

                            Dim objectIdNames As New ObjectIdCollection()

                            ' Markers of that block name on layer ESS_KANAL_<name> that carry the
                            ' _P regapp. The neighbour lookups, the line pass and the text pass
                            ' all read this same _P regapp.
                            Dim values(2) As TypedValue
                            values.SetValue(New TypedValue(DxfCode.BlockName, pod), 0)
                            values.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & dimenzija_kanala & "_P"), 1)
                            values.SetValue(New TypedValue(DxfCode.LayerName, "ESS_KANAL_" & dimenzija_kanala), 2)

                            Dim filtarrt As SelectionFilter = New SelectionFilter(values)
                            Dim docEdpw As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                            ' If there is no marker of that kind, nothing is moved for this
                            ' pointer.
                            Dim acSSPromptg As PromptSelectionResult = docEdpw.SelectAll(filtarrt)
                            If acSSPromptg.Status = PromptStatus.OK Then
                                Dim selSetw As SelectionSet = acSSPromptg.Value
                                objectIdNames = New ObjectIdCollection(selSetw.GetObjectIds)
                                For Each var As Object In objectIdNames
                                    ' Opened for write because its Position is set at the end of
                                    ' the case that applies.
                                    Dim acEnt1w As Entity = acTrans222.GetObject(var, OpenMode.ForWrite)
                                    'dohvacanje XDATA-e:
                                    If TypeOf (acEnt1w) Is BlockReference Then
                                        Dim acBlkRef12w As BlockReference
                                        acBlkRef12w = acEnt1w
                                        ' The REGAPP table is opened for read and upgraded only
                                        ' when a record has to be added.
                                        Dim regAppTableack222 As RegAppTable = acTrans222.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                        ' The name is the marker's layer plus "_P". The filter
                                        ' required layer ESS_KANAL_<name> and regapp
                                        ' ESS_KANAL_<name>_P, so for a selected marker this is the
                                        ' regapp it was selected by.
                                        If regAppTableack222.Has(acBlkRef12w.Layer & "_P") = False Then
                                            regAppTableack222.UpgradeOpen()
                                            Dim regAppTableRecordack As New RegAppTableRecord
                                            regAppTableRecordack.Name = acBlkRef12w.Layer & "_P"
                                            regAppTableack222.Add(regAppTableRecordack)
                                            ' A new record has to be registered with the
                                            ' transaction so that it is saved on Commit and
                                            ' dropped if the transaction is abandoned.
                                            acTrans222.AddNewlyCreatedDBObject(regAppTableRecordack, True)
                                        End If
                                        Dim i_P As Integer = 0

                                        ' Reads the marker's record under the layer-derived
                                        ' regapp; the line and text passes use the same name.
                                        Dim rb1w As ResultBuffer = acEnt1w.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                        ' The REGAPP table object and the transaction are disposed
                                        ' without Commit, so this name's changes are discarded
                                        ' before False is returned.
                                        If rb1w Is Nothing Then
                                            regAppTableack222.Dispose()
                                            acTrans222.Dispose()
                                            Return False
                                        End If
                                        ' Only items 1 to 6 are mapped. naziv_objekta and Rid now
                                        ' hold the marker's values, replacing those from the first
                                        ' pass.
                                        For Each tv As TypedValue In rb1w
                                            If i_P = 1 Then
                                                ' Item 1, which must equal oib_ob for this marker to
                                                ' be moved.
                                                naziv_objekta = tv.Value.ToString()
                                            End If
                                            If i_P = 2 Then
                                                ' Item 2, the case code that selects the KN, KD, KU
                                                ' or KT branch below; the case comes from this item
                                                ' and not from id.
                                                Rid = tv.Value.ToString()
                                            End If
                                            If i_P = 3 Then
                                                plin = tv.Value.ToString()
                                            End If
                                            If i_P = 4 Then
                                                punjenje = tv.Value.ToString()
                                            End If
                                            If i_P = 5 Then
                                                podzem_iznad = tv.Value.ToString()
                                            End If
                                            If i_P = 6 Then
                                                materijal = tv.Value.ToString()
                                            End If
                                            i_P = i_P + 1
                                        Next
                                        ' Here the separator swap also touches naziv_objekta,
                                        ' and oib_ob is brought to the same separator, so an
                                        ' id containing '.' or ',' is compared in one form.
                                        pom = 0.6
                                        If Mid(pom.ToString(), 2, 1) = "." Then
                                            oib_ob = oib_ob.Replace(",", ".")
                                            naziv_objekta = naziv_objekta.Replace(",", ".")
                                            Rid = Rid.Replace(",", ".")
                                            plin = plin.Replace(",", ".")
                                            punjenje = punjenje.Replace(",", ".")
                                            podzem_iznad = podzem_iznad.Replace(",", ".")
                                            materijal = materijal.Replace(",", ".")
                                        End If
                                        If Mid(pom.ToString(), 2, 1) = "," Then
                                            oib_ob = oib_ob.Replace(".", ",")
                                            naziv_objekta = naziv_objekta.Replace(".", ",")
                                            Rid = Rid.Replace(".", ",")
                                            plin = plin.Replace(".", ",")
                                            punjenje = punjenje.Replace(".", ",")
                                            podzem_iznad = podzem_iznad.Replace(".", ",")
                                            materijal = materijal.Replace(".", ",")
                                        End If

                                        ' Markers of other blocks on the same layer are passed
                                        ' over unchanged. Both sides were just swapped to the same
                                        ' separator, so stored ids "12,5" and "12.5" compare
                                        ' equal.
                                        If naziv_objekta = oib_ob Then

                                            Dim objectIdNames_ As New ObjectIdCollection()

                                            ' Finds the ESSO_KT blocks on the marker's layer under
                                            ' the same _P regapp; item 1 of each is compared with
                                            ' naziv_objekta to pick the one tied to this block.
                                            Dim values_(2) As TypedValue
                                            values_.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KT"), 0)
                                            values_.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)
                                            values_.SetValue(New TypedValue(DxfCode.LayerName, acBlkRef12w.Layer), 2)

                                            Dim filtarrt_ As SelectionFilter = New SelectionFilter(values_)
                                            Dim docEdpw_ As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                            ' If there is no ESSO_KT on the layer,
                                            ' pocetna_tocka_tekst keeps its earlier value, which
                                            ' is the origin for the first marker.
                                            Dim acSSPromptg_ As PromptSelectionResult = docEdpw_.SelectAll(filtarrt_)
                                            If acSSPromptg_.Status = PromptStatus.OK Then
                                                Dim selSetw_ As SelectionSet = acSSPromptg_.Value
                                                objectIdNames_ = New ObjectIdCollection(selSetw_.GetObjectIds)
                                                For Each var_ As Object In objectIdNames_
                                                    ' Opened for read; only the position and item 1 are
                                                    ' used.
                                                    Dim acEnt1w_ As Entity = acTrans222.GetObject(var_, OpenMode.ForRead)
                                                    'dohvacanje XDATA-e:
                                                    Dim acBlkRef12w_ As BlockReference = acEnt1w_
                                                    Dim i_ As Integer = 0
                                                    Dim rb1w_ As ResultBuffer = acEnt1w_.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                    ' A missing record ends the whole call with False
                                                    ' and discards the transaction, even though this
                                                    ' marker has not been moved yet.
                                                    If rb1w_ Is Nothing Then
                                                        acTrans222.Dispose()
                                                        Return False
                                                    End If
                                                    Dim sifra_elementa_ As String = ""
                                                    ' Only item 1 is kept; the counter skips the
                                                    ' application-name entry at position 0.
                                                    For Each tv_ As TypedValue In rb1w_
                                                        If i_ = 1 Then
                                                            sifra_elementa_ = tv_.Value.ToString()
                                                        End If
                                                        i_ = i_ + 1
                                                    Next

                                                    ' If several ESSO_KT blocks match, the last one in
                                                    ' selection order wins.
                                                    If sifra_elementa_ = naziv_objekta Then
                                                        pocetna_tocka_tekst = acBlkRef12w_.Position 'VRATI_POCETNU_TOCKU_TEKSTA
                                                    End If
                                                Next
                                            End If

                                            Dim objectIdNames_KU As New ObjectIdCollection()

                                            Dim values_KU(2) As TypedValue
                                            ' The same search for ESSO_KU; a match goes to
                                            ' krajnja_tocka_tekst.
                                            values_KU.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KU"), 0)
                                            values_KU.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)
                                            values_KU.SetValue(New TypedValue(DxfCode.LayerName, acBlkRef12w.Layer), 2)

                                            Dim filtarrt_KU As SelectionFilter = New SelectionFilter(values_KU)
                                            Dim docEdpw_KU As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                            Dim acSSPromptg_KU As PromptSelectionResult = docEdpw_KU.SelectAll(filtarrt_KU)
                                            If acSSPromptg_KU.Status = PromptStatus.OK Then

                                                Dim selSetw_KU As SelectionSet = acSSPromptg_KU.Value
                                                objectIdNames_KU = New ObjectIdCollection(selSetw_KU.GetObjectIds)
                                                For Each var_KU As Object In objectIdNames_KU

                                                    Dim acEnt1w_KU As Entity = acTrans222.GetObject(var_KU, OpenMode.ForRead)
                                                    'dohvacanje XDATA-e:
                                                    Dim acBlkRef12w_KU As BlockReference = acEnt1w_KU
                                                    Dim i_KU As Integer = 0
                                                    Dim rb1w_KU As ResultBuffer = acEnt1w_KU.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                    If rb1w_KU Is Nothing Then
                                                        acTrans222.Dispose()
                                                        Return False
                                                    End If
                                                    Dim sifra_elementa_KU As String = ""
                                                    For Each tv_KU As TypedValue In rb1w_KU
                                                        If i_KU = 1 Then
                                                            sifra_elementa_KU = tv_KU.Value.ToString()
                                                        End If
                                                        i_KU = i_KU + 1
                                                    Next

                                                    ' As with ESSO_KT, the last matching ESSO_KU in
                                                    ' selection order wins, and no match leaves the
                                                    ' earlier value.
                                                    If sifra_elementa_KU = naziv_objekta Then
                                                        krajnja_tocka_tekst = acBlkRef12w_KU.Position 'VRATI_ENDPOINT_UVIJEK
                                                    End If
                                                Next
                                            End If


                                            Dim objectIdNames_KD As New ObjectIdCollection()

                                            Dim values_KD(2) As TypedValue
                                            ' The same search for ESSO_KD; the position found here
                                            ' is what KT-case TDI labels subtract from novo.
                                            values_KD.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KD"), 0)
                                            values_KD.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)
                                            values_KD.SetValue(New TypedValue(DxfCode.LayerName, acBlkRef12w.Layer), 2)

                                            Dim filtarrt_KD As SelectionFilter = New SelectionFilter(values_KD)
                                            Dim docEdpw_KD As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                            Dim acSSPromptg_KD As PromptSelectionResult = docEdpw_KD.SelectAll(filtarrt_KD)
                                            If acSSPromptg_KD.Status = PromptStatus.OK Then

                                                Dim selSetw_KD As SelectionSet = acSSPromptg_KD.Value
                                                objectIdNames_KD = New ObjectIdCollection(selSetw_KD.GetObjectIds)
                                                For Each var_KD As Object In objectIdNames_KD

                                                    Dim acEnt1w_KD As Entity = acTrans222.GetObject(var_KD, OpenMode.ForRead)
                                                    'dohvacanje XDATA-e:
                                                    Dim acBlkRef12w_KD As BlockReference = acEnt1w_KD
                                                    Dim i_KD As Integer = 0
                                                    Dim rb1w_KD As ResultBuffer = acEnt1w_KD.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                    If rb1w_KD Is Nothing Then
                                                        acTrans222.Dispose()
                                                        Return False
                                                    End If
                                                    Dim sifra_elementa_KD As String = ""
                                                    For Each tv_KD As TypedValue In rb1w_KD
                                                        If i_KD = 1 Then
                                                            sifra_elementa_KD = tv_KD.Value.ToString()
                                                        End If
                                                        i_KD = i_KD + 1
                                                    Next

                                                    ' A match overwrites any value from an earlier
                                                    ' marker; no match keeps it.
                                                    If sifra_elementa_KD = naziv_objekta Then
                                                        pocetna_tocka_kota_DOLAZNI = acBlkRef12w_KD.Position 'VRATI_POCETNA_TOCKA_KOTA_DOLAZNI
                                                    End If
                                                Next
                                            End If

                                            Dim objectIdNames_KI As New ObjectIdCollection()

                                            Dim values_KI(2) As TypedValue
                                            ' Fourth lookup, for ESSO_KI. All four lookups run for
                                            ' every matched marker, whatever its case code.
                                            values_KI.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KI"), 0)
                                            values_KI.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)
                                            values_KI.SetValue(New TypedValue(DxfCode.LayerName, acBlkRef12w.Layer), 2)

                                            Dim filtarrt_KI As SelectionFilter = New SelectionFilter(values_KI)
                                            Dim docEdpw_KI As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                            Dim acSSPromptg_KI As PromptSelectionResult = docEdpw_KI.SelectAll(filtarrt_KI)
                                            If acSSPromptg_KI.Status = PromptStatus.OK Then

                                                Dim selSetw_KI As SelectionSet = acSSPromptg_KI.Value
                                                objectIdNames_KI = New ObjectIdCollection(selSetw_KI.GetObjectIds)
                                                For Each var_KI As Object In objectIdNames_KI

                                                    Dim acEnt1w_KI As Entity = acTrans222.GetObject(var_KI, OpenMode.ForRead)
                                                    'dohvacanje XDATA-e:
                                                    Dim acBlkRef12w_KI As BlockReference = acEnt1w_KI
                                                    Dim i_KI As Integer = 0
                                                    Dim rb1w_KI As ResultBuffer = acEnt1w_KI.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                    If rb1w_KI Is Nothing Then
                                                        acTrans222.Dispose()
                                                        Return False
                                                    End If
                                                    Dim sifra_elementa_KI As String = ""
                                                    For Each tv_KI As TypedValue In rb1w_KI
                                                        If i_KI = 1 Then
                                                            sifra_elementa_KI = tv_KI.Value.ToString()
                                                        End If
                                                        i_KI = i_KI + 1
                                                    Next

                                                    If sifra_elementa_KI = naziv_objekta Then
                                                        pocetna_tocka_kota_NIVELETE = acBlkRef12w_KI.Position 'VRATI_POCETNA_TOCKU_KOTA_NIVELETE
                                                    End If
                                                Next
                                            End If

                                            ' podatak_micanje_kota is not declared in this
                                            ' function, so the marker's case code stays available
                                            ' after the call; the If chain below tests this copy.
                                            podatak_micanje_kota = Rid

                                            ' pozicija_micanje_kota likewise outlives the call and
                                            ' receives the marker position before the marker is
                                            ' moved.
                                            pozicija_micanje_kota = acBlkRef12w.Position
                                            ' Reset for each marker, so a gradient from an earlier
                                            ' marker cannot unlock this marker's PC labels.
                                            pad_izracunat = False

                                            ' New Y for the marker. Example: ESSO_POINTER at Y
                                            ' 1000.00, pozicija 105.40 and visinska_razlika "100"
                                            ' give 1005.40. The text in visinska_razlika is
                                            ' converted to Double implicitly by the subtraction.
                                            Dim novo As Double = acBlkRef_N.Position.Y + pozicija - visinska_razlika
                                            ' Target Y for TERP line ends, built the same way from
                                            ' pozicija_post_ter: 1000.00 + 104.80 − 100 = 1004.80.
                                            ' Only the KT case uses it.
                                            Dim razlika As Double = acBlkRef_N.Position.Y + pozicija_post_ter - visinska_razlika

                                            ' KN case. The marker is moved only after the line and
                                            ' text passes, because every line test below compares
                                            ' against its old position; moving it first would
                                            ' leave no line end matching.
                                            If podatak_micanje_kota = "KN" Then

                                                Dim objectIdNames_LINE_KN As New ObjectIdCollection()

                                                ' Every LINE carrying the marker's _P regapp, on any
                                                ' layer. Which lines move is decided by tag and
                                                ' coordinates, not by item 1.
                                                Dim values_LINE_KN(1) As TypedValue
                                                values_LINE_KN.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                                                values_LINE_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                Dim filtarrt_LINE_KN As SelectionFilter = New SelectionFilter(values_LINE_KN)
                                                Dim docEdpw_LINE_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                ' If no such line exists, the text pass and the
                                                ' marker move still run.
                                                Dim acSSPromptg_LINE_KN As PromptSelectionResult = docEdpw_LINE_KN.SelectAll(filtarrt_LINE_KN)
                                                If acSSPromptg_LINE_KN.Status = PromptStatus.OK Then

                                                    Dim selSetw_LINE_KN As SelectionSet = acSSPromptg_LINE_KN.Value
                                                    objectIdNames_LINE_KN = New ObjectIdCollection(selSetw_LINE_KN.GetObjectIds)
                                                    For Each var_LINE_KN As Object In objectIdNames_LINE_KN
                                                        ' Opened for write because an end point may be
                                                        ' reassigned.
                                                        Dim acEnt1w_LINE_KN As Entity = acTrans222.GetObject(var_LINE_KN, OpenMode.ForWrite)
                                                        Dim acBlkRef12w_LINE_KN As Line = acEnt1w_LINE_KN
                                                        'dohvacanje XDATA-e:
                                                        Dim i_KN As Integer = 0
                                                        ' The filter requires this record, so it is normally
                                                        ' present; if it is not, the transaction is
                                                        ' abandoned and False is returned.
                                                        Dim rb1w_KN As ResultBuffer = acEnt1w_LINE_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                        If rb1w_KN Is Nothing Then
                                                            acTrans222.Dispose()
                                                            Return False
                                                        End If
                                                        ' The counter restarts for each line, and items 1 to
                                                        ' 6 overwrite the shared OM_Y_POS strings.
                                                        For Each tv_KN As TypedValue In rb1w_KN
                                                            If i_KN = 1 Then
                                                                oib_objekta_OM_Y_POS = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 2 Then
                                                                naziv_objekta_OM_Y_POS = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 3 Then
                                                                sifra_elementa_OM_Y_POS = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 4 Then
                                                                visinska_zona = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 5 Then
                                                                dimenzija_cijevi_D = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 6 Then
                                                                lejer_OM_Y_POS = tv_KN.Value.ToString()
                                                            End If
                                                            i_KN = i_KN + 1
                                                        Next

                                                        ' The swap lets items 3 and 5 convert under the
                                                        ' current culture when they are multiplied below.
                                                        ' Item 2 is swapped too, but none of the tags tested
                                                        ' below contains a separator.
                                                        pom = 0.6
                                                        If Mid(pom.ToString(), 2, 1) = "." Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                            visinska_zona = visinska_zona.Replace(",", ".")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                        End If

                                                        If Mid(pom.ToString(), 2, 1) = "," Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                            visinska_zona = visinska_zona.Replace(".", ",")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                        End If
                                                        ' DEBS lines. End points are compared after rounding
                                                        ' to two decimals, so a small drift still matches.
                                                        ' Example: with an expected height of 1005.60, ends
                                                        ' at 1005.597 and 1005.603 both round to 1005.60.
                                                        If naziv_objekta_OM_Y_POS = "DEBS" Then
                                                            Dim visinska_zona_cijevi As String = "ID"
                                                            Dim dimenzija_cijevi_mm As String = "0"
                                                            ' Only zones ID and OD take the pipe dimension into
                                                            ' account. Any other zone sets dimenzija_cijevi_mm to 0, so the
                                                            ' line is matched and moved as if it had no
                                                            ' thickness. With zone ID or OD, item 5 must be
                                                            ' numeric, because the multiplication below converts
                                                            ' it implicitly and throws InvalidCastException
                                                            ' otherwise.
                                                            If visinska_zona = "ID" Or visinska_zona = "OD" Then 'visinska zona
                                                                visinska_zona_cijevi = visinska_zona
                                                                dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                            Else
                                                                visinska_zona_cijevi = "ID"
                                                                dimenzija_cijevi_mm = "0"
                                                            End If
                                                            ' The pipe dimension is scaled by 0.001: 300 becomes
                                                            ' 0.30. dimenzija_cijevi_m takes that value only from a line
                                                            ' whose end lies on the marker, and it later feeds
                                                            ' the depth and level labels.

                                                            If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y - visina_novog_unosa - dimenzija_cijevi_mm * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                ' Example: marker at 1006.00, visina_novog_unosa
                                                                ' 0.10 and D "300". The end is expected at 1006.00 −
                                                                ' 0.10 − 0.30 = 1005.60, and with novo 1005.40 it
                                                                ' moves to 1005.00, keeping the same gap.
                                                                dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001 'IZRACUN
                                                                ' X is reset to the marker's X and Z to 0. Only the
                                                                ' end point changes; the start stays where it was.
                                                                acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo - visina_novog_unosa - dimenzija_cijevi_mm * 0.001, 0)
                                                            End If

                                                        End If
                                                        ' DLC lines end at the marker itself. The end
                                                        ' follows the marker to novo, and the gradient is
                                                        ' recomputed against the unchanged start.
                                                        If naziv_objekta_OM_Y_POS = "DLC" Then
                                                            Dim visinska_zona_cijevi As String = "ID"
                                                            Dim dimenzija_cijevi_mm As String = "0"
                                                            If visinska_zona = "ID" Or visinska_zona = "OD" Then 'visinska zona
                                                                visinska_zona_cijevi = visinska_zona
                                                                dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                            Else
                                                                visinska_zona_cijevi = "ID"
                                                                dimenzija_cijevi_mm = "0"
                                                            End If
                                                            If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                ' The dimension is stored even though this end moves
                                                                ' exactly to novo; the label formulas after the line
                                                                ' pass read it.
                                                                dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001 'IZRACUN
                                                                acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo, 0)

                                                                ' Horizontal run from the start to the marker, times
                                                                ' the pointer's multiplier. Math.Abs makes it
                                                                ' positive whichever side the start lies on.
                                                                Dim PadCijevi As Double = Math.Abs((acBlkRef12w.Position.X - acBlkRef12w_LINE_KN.StartPoint.X) * podaci_mjerila_cijevi)
                                                                'ispraviti za split-ove:
                                                                Dim nagib As String = Math.Round(100 * ((novo - acBlkRef12w_LINE_KN.StartPoint.Y) / PadCijevi), 2)

                                                                ' Gradient in percent, rounded to two decimals and
                                                                ' held as text. Example: start (990, 1005.90),
                                                                ' marker X 1000, multiplier 1 and novo 1005.40 give
                                                                ' 100 × (1005.40 − 1005.90) / 10 = −5. A zero run
                                                                ' divides by zero, which for Double yields an
                                                                ' infinite or NaN value rather than an exception.
                                                                vrati_pad_micanje_kota = nagib
                                                                pad_izracunat = True

                                                                ' Item 1 of the line, the new gradient text and the
                                                                ' marker's layer go to promjeni_podatke_CIJEVI. The
                                                                ' next call gets the same id and gradient with the
                                                                ' layer name plus "_T_CIJEVI".
                                                                promjeni_podatke_CIJEVI(oib_objekta_OM_Y_POS, vrati_pad_micanje_kota, acBlkRef12w.Layer)
                                                                promjeni_podatke_tekst_CIJEVI(oib_objekta_OM_Y_POS, vrati_pad_micanje_kota, acBlkRef12w.Layer & "_T_CIJEVI")

                                                            End If

                                                        End If
                                                        ' DLC1 ends sit D × 0.001 below the marker and keep
                                                        ' that gap. Example: D "200", marker at 1006.00 and
                                                        ' novo 1005.40; the end at 1005.80 moves to 1005.20.
                                                        If naziv_objekta_OM_Y_POS = "DLC1" Then
                                                            Dim visinska_zona_cijevi As String = "ID"
                                                            Dim dimenzija_cijevi_mm As String = "0"
                                                            If visinska_zona = "ID" Or visinska_zona = "OD" Then 'visinska zona
                                                                visinska_zona_cijevi = visinska_zona
                                                                dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                            Else
                                                                visinska_zona_cijevi = "ID"
                                                                dimenzija_cijevi_mm = "0"
                                                            End If

                                                            If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y - dimenzija_cijevi_mm * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001 'IZRACUN
                                                                acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo - dimenzija_cijevi_mm * 0.001, 0)
                                                            End If

                                                        End If
                                                        ' GLC ends are matched at either of two heights
                                                        ' above the marker: item 3 × 0.001, or that minus 2
                                                        ' × D × 0.001. And binds tighter than Or, so each
                                                        ' height is paired with its own X test.
                                                        If naziv_objekta_OM_Y_POS = "GLC" Then
                                                            Dim visinska_zona_cijevi As String = "ID"
                                                            Dim dimenzija_cijevi_mm As String = "0"
                                                            If visinska_zona = "ID" Or visinska_zona = "OD" Then 'visinska zona
                                                                visinska_zona_cijevi = visinska_zona
                                                                dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                            Else
                                                                visinska_zona_cijevi = "ID"
                                                                dimenzija_cijevi_mm = "0"
                                                            End If

                                                            'ispitati ili na desnoj ili na lijevoj strani:
                                                            If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + sifra_elementa_OM_Y_POS * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Or Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + (sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001 * 2), 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                ' The zone alone decides the new height. Example:
                                                                ' item 3 "150", D "300" and novo 1005.40; an ID end
                                                                ' goes to 1005.55 and an OD end to 1005.55 − 0.60 =
                                                                ' 1004.95. With a zone other than ID or OD, D counts
                                                                ' as 0 and both heights coincide.
                                                                dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001 'IZRACUN

                                                                If visinska_zona_cijevi = "ID" Then
                                                                    acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo + sifra_elementa_OM_Y_POS * 0.001, 0)
                                                                End If
                                                                If visinska_zona_cijevi = "OD" Then
                                                                    acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo + (sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001 * 2), 0)
                                                                End If

                                                            End If

                                                        End If

                                                        ' GLC1 ends are matched at item 3 × 0.001 plus or
                                                        ' minus D × 0.001 above the marker. Example: item 3
                                                        ' "100", D "250" and a marker at 1006.00 give the
                                                        ' two heights 1006.35 and 1005.85.
                                                        If naziv_objekta_OM_Y_POS = "GLC1" Then
                                                            Dim visinska_zona_cijevi As String = "ID"
                                                            Dim dimenzija_cijevi_mm As String = "0"
                                                            If visinska_zona = "ID" Or visinska_zona = "OD" Then 'visinska zona
                                                                visinska_zona_cijevi = visinska_zona
                                                                dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                            Else
                                                                visinska_zona_cijevi = "ID"
                                                                dimenzija_cijevi_mm = "0"
                                                            End If

                                                            'ispitati ili na desnoj ili na lijevoj strani:
                                                            If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + sifra_elementa_OM_Y_POS * 0.001 + dimenzija_cijevi_mm * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Or Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + (sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001), 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                ' An ID zone moves the end to the upper height and
                                                                ' OD to the lower one, regardless of which height it
                                                                ' matched at.
                                                                dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001 'IZRACUN
                                                                If visinska_zona_cijevi = "ID" Then
                                                                    acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo + sifra_elementa_OM_Y_POS * 0.001 + dimenzija_cijevi_mm * 0.001, 0)
                                                                End If
                                                                If visinska_zona_cijevi = "OD" Then
                                                                    acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo + (sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001), 0)
                                                                End If
                                                            End If

                                                        End If

                                                    Next
                                                End If

                                                'pocetak - za text:

                                                Dim objectIdNames_TEXT_KN As New ObjectIdCollection()

                                                ' Single-line TEXT entities with the marker's _P
                                                ' regapp, on any layer. Each is tied to this marker
                                                ' by item 1 and picked by its tag in item 2.
                                                Dim values_TEXT_KN(1) As TypedValue
                                                values_TEXT_KN.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                                                values_TEXT_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                Dim filtarrt_TEXT_KN As SelectionFilter = New SelectionFilter(values_TEXT_KN)
                                                Dim docEdpw_TEXT_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                ' If there is no such text, the marker is still
                                                ' moved below.
                                                Dim acSSPromptg_TEXT_KN As PromptSelectionResult = docEdpw_TEXT_KN.SelectAll(filtarrt_TEXT_KN)
                                                If acSSPromptg_TEXT_KN.Status = PromptStatus.OK Then

                                                    Dim selSetw_TEXT_KN As SelectionSet = acSSPromptg_TEXT_KN.Value
                                                    objectIdNames_TEXT_KN = New ObjectIdCollection(selSetw_TEXT_KN.GetObjectIds)
                                                    For Each var_TEXT_KN As Object In objectIdNames_TEXT_KN

                                                        ' Opened for write because TextString may be
                                                        ' replaced.
                                                        Dim acEnt1w_TEXT_KN As Entity = acTrans222.GetObject(var_TEXT_KN, OpenMode.ForWrite)
                                                        Dim acBlkRef12w_TEXT_KN As DBText = acEnt1w_TEXT_KN
                                                        'dohvacanje XDATA-e:
                                                        Dim i As Integer = 0
                                                        ' A text without this record ends the call with
                                                        ' False and discards the transaction.
                                                        Dim rb1w_TEXT_KN As ResultBuffer = acEnt1w_TEXT_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                        If rb1w_TEXT_KN Is Nothing Then
                                                            acTrans222.Dispose()
                                                            Return False
                                                        End If
                                                        ' The same six-item mapping as for lines,
                                                        ' overwriting the shared strings again.
                                                        For Each tv_TEXT_KN As TypedValue In rb1w_TEXT_KN
                                                            If i = 1 Then
                                                                oib_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 2 Then
                                                                naziv_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 3 Then
                                                                sifra_elementa_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 4 Then
                                                                visinska_zona = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 5 Then
                                                                dimenzija_cijevi_D = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 6 Then
                                                                lejer_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If

                                                            i = i + 1
                                                        Next

                                                        ' Swapped so that the id in item 1 compares with
                                                        ' naziv_objekta in the same separator form.
                                                        pom = 0.6
                                                        If Mid(pom.ToString(), 2, 1) = "." Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                            visinska_zona = visinska_zona.Replace(",", ".")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                        End If

                                                        If Mid(pom.ToString(), 2, 1) = "," Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                            visinska_zona = visinska_zona.Replace(".", ",")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                        End If


                                                        ' TKN shows pozicija with two decimals. Assigning
                                                        ' the Double stores its text in the current culture,
                                                        ' CDbl parses it back, and Format pads it: 105.4
                                                        ' becomes "105.40".
                                                        If naziv_objekta_OM_Y_POS = "TKN" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                            acBlkRef12w_TEXT_KN.TextString = pozicija
                                                            acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                        End If
                                                        If naziv_objekta_OM_Y_POS = "TDIL" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                            ' This is the depth label. The visinska_razlika and
                                                            ' pozicija_bloka.Y terms cancel, leaving KT.Y − novo
                                                            ' + visina_novog_unosa + dimenzija_cijevi_m. Example: KT
                                                            ' marker at 1008.20, novo 1005.40,
                                                            ' visina_novog_unosa 0.10 and dimenzija_cijevi_m 0.30 give
                                                            ' 3.20. pocetna_tocka_tekst is the KT marker
                                                            ' recorded above; when none carried this id it is
                                                            ' still the origin, and the label then starts from Y
                                                            ' 0. dimenzija_cijevi_m holds the scaled dimension of the last
                                                            ' DEBS, DLC, DLC1, GLC or GLC1 line whose end lay on
                                                            ' the marker.
                                                            acBlkRef12w_TEXT_KN.TextString = pocetna_tocka_tekst.Y - pozicija_bloka.Y + visinska_razlika - (novo - pozicija_bloka.Y + visinska_razlika) + visina_novog_unosa + dimenzija_cijevi_m
                                                            ' CDbl reads back text that was written under the
                                                            ' same culture a moment earlier, so the conversion
                                                            ' succeeds.
                                                            acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                        End If

                                                        If naziv_objekta_OM_Y_POS = "KTDIL" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                            ' odredjivanje razlike u slucaj promjene pozicije po var ReivzijskiOkvir:

                                                            acBlkRef12w_TEXT_KN.TextString = pozicija - visina_novog_unosa - dimenzija_cijevi_m
                                                            ' The value is pozicija minus visina_novog_unosa
                                                            ' minus the scaled pipe dimension in dimenzija_cijevi_m.
                                                            ' Example: 105.40 − 0.10 − 0.30 = 105.00.
                                                            acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                        End If
                                                        ' PC labels take vrati_pad_micanje_kota as it stands
                                                        ' after the line pass, and only when a DLC line of
                                                        ' this marker set it. In this case the label is matched by
                                                        ' item 1, whereas the KU case matches it by item 3.
                                                        If naziv_objekta_OM_Y_POS = "PC" And naziv_objekta = oib_objekta_OM_Y_POS And pad_izracunat Then
                                                            ' The gradient text, for example "-5", becomes
                                                            ' "-5.00" after the Format call.
                                                            acBlkRef12w_TEXT_KN.TextString = vrati_pad_micanje_kota
                                                            acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                        End If
                                                    Next
                                                    Dim nova_kota_tekst As String = (novo - pozicija_bloka.Y + visinska_razlika)
                                                    nova_kota_tekst = Format(CDbl(nova_kota_tekst), "0.00")

                                                End If

                                                'kraj - za text:

                                                acBlkRef12w.Position = New Point3d(acBlkRef12w.Position.X, novo, 0)

                                            End If

                                            ' KD case: only LLS and DLS lines whose start sits 0.1
                                            ' to the left or right of the marker at its height are
                                            ' moved. TDI labels are rewritten next, and the marker
                                            ' moves last.
                                            If podatak_micanje_kota = "KD" Then

                                                Dim objectIdNames_LINE_KN As New ObjectIdCollection()

                                                Dim values_LINE_KN(1) As TypedValue
                                                ' All LINE entities with the marker's _P regapp.
                                                ' Tags other than LLS and DLS are read but left
                                                ' alone in this case.
                                                values_LINE_KN.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                                                values_LINE_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                Dim filtarrt_LINE_KN As SelectionFilter = New SelectionFilter(values_LINE_KN)
                                                Dim docEdpw_LINE_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim acSSPromptg_LINE_KN As PromptSelectionResult = docEdpw_LINE_KN.SelectAll(filtarrt_LINE_KN)
                                                If acSSPromptg_LINE_KN.Status = PromptStatus.OK Then

                                                    Dim selSetw_LINE_KN As SelectionSet = acSSPromptg_LINE_KN.Value
                                                    objectIdNames_LINE_KN = New ObjectIdCollection(selSetw_LINE_KN.GetObjectIds)
                                                    For Each var_LINE_KN As Object In objectIdNames_LINE_KN
                                                        ' Opened for write because a start point may be
                                                        ' reassigned.
                                                        Dim acEnt1w_LINE_KN As Entity = acTrans222.GetObject(var_LINE_KN, OpenMode.ForWrite)
                                                        Dim acBlkRef12w_LINE_KN As Line = acEnt1w_LINE_KN

                                                        'dohvacanje XDATA-e:
                                                        Dim i_KN As Integer = 0
                                                        Dim rb1w_KN As ResultBuffer = acEnt1w_LINE_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                        If rb1w_KN Is Nothing Then
                                                            acTrans222.Dispose()
                                                            Return False
                                                        End If
                                                        For Each tv_KN As TypedValue In rb1w_KN
                                                            If i_KN = 1 Then
                                                                oib_objekta_OM_Y_POS = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 2 Then
                                                                naziv_objekta_OM_Y_POS = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 3 Then
                                                                sifra_elementa_OM_Y_POS = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 4 Then
                                                                visinska_zona = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 5 Then
                                                                dimenzija_cijevi_D = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 6 Then
                                                                lejer_OM_Y_POS = tv_KN.Value.ToString()
                                                            End If
                                                            i_KN = i_KN + 1
                                                        Next

                                                        ' The same swap as in the other passes; in this case
                                                        ' only item 2 is used afterwards.
                                                        pom = 0.6
                                                        If Mid(pom.ToString(), 2, 1) = "." Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                            visinska_zona = visinska_zona.Replace(",", ".")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                        End If

                                                        If Mid(pom.ToString(), 2, 1) = "," Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                            visinska_zona = visinska_zona.Replace(".", ",")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                        End If
                                                        'pocetak - za ODVOD:
                                                        If naziv_objekta_OM_Y_POS = "LLS" Then
                                                            ' LLS starts sit 0.1 left of the marker, keep that X
                                                            ' offset and take novo as their Y. Example: with the
                                                            ' marker at (500.00, 1006.00), a start at (499.90,
                                                            ' 1006.00) moves to (499.90, 1005.40).
                                                            If Math.Round(acBlkRef12w_LINE_KN.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KN.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X - 0.1, 2) Then
                                                                acBlkRef12w_LINE_KN.StartPoint = New Point3d(acBlkRef12w.Position.X - 0.1, novo, 0)
                                                            End If
                                                        End If

                                                        If naziv_objekta_OM_Y_POS = "DLS" Then
                                                            ' Mirror of LLS at 0.1 to the right: a start at
                                                            ' (500.10, 1006.00) moves to (500.10, 1005.40).
                                                            If Math.Round(acBlkRef12w_LINE_KN.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KN.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X + 0.1, 2) Then
                                                                acBlkRef12w_LINE_KN.StartPoint = New Point3d(acBlkRef12w.Position.X + 0.1, novo, 0)
                                                            End If
                                                        End If

                                                    Next
                                                End If

                                                'pocetak - za text:

                                                Dim objectIdNames_TEXT_KN As New ObjectIdCollection()

                                                ' Text pass for the KD case; only TDI labels tied to
                                                ' this marker change.
                                                Dim values_TEXT_KN(1) As TypedValue
                                                values_TEXT_KN.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                                                values_TEXT_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                Dim filtarrt_TEXT_KN As SelectionFilter = New SelectionFilter(values_TEXT_KN)
                                                Dim docEdpw_TEXT_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim acSSPromptg_TEXT_KN As PromptSelectionResult = docEdpw_TEXT_KN.SelectAll(filtarrt_TEXT_KN)
                                                If acSSPromptg_TEXT_KN.Status = PromptStatus.OK Then

                                                    Dim selSetw_TEXT_KN As SelectionSet = acSSPromptg_TEXT_KN.Value
                                                    objectIdNames_TEXT_KN = New ObjectIdCollection(selSetw_TEXT_KN.GetObjectIds)
                                                    For Each var_TEXT_KN As Object In objectIdNames_TEXT_KN

                                                        Dim acEnt1w_TEXT_KN As Entity = acTrans222.GetObject(var_TEXT_KN, OpenMode.ForWrite)
                                                        Dim acBlkRef12w_TEXT_KN As DBText = acEnt1w_TEXT_KN
                                                        'dohvacanje XDATA-e:
                                                        Dim i As Integer = 0
                                                        Dim rb1w_TEXT_KN As ResultBuffer = acEnt1w_TEXT_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                        If rb1w_TEXT_KN Is Nothing Then
                                                            acTrans222.Dispose()
                                                            Return False
                                                        End If
                                                        For Each tv_TEXT_KN As TypedValue In rb1w_TEXT_KN
                                                            If i = 1 Then
                                                                oib_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 2 Then
                                                                naziv_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 3 Then
                                                                sifra_elementa_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 4 Then
                                                                visinska_zona = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 5 Then
                                                                dimenzija_cijevi_D = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 6 Then
                                                                lejer_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If

                                                            i = i + 1
                                                        Next

                                                        pom = 0.6
                                                        If Mid(pom.ToString(), 2, 1) = "." Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                            visinska_zona = visinska_zona.Replace(",", ".")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                        End If

                                                        If Mid(pom.ToString(), 2, 1) = "," Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                            visinska_zona = visinska_zona.Replace(".", ",")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                        End If


                                                        ' KD-case TDI: the visinska_razlika and
                                                        ' pozicija_bloka terms cancel, leaving the ESSO_KT Y
                                                        ' minus novo. Example: KT at 1008.20 and novo
                                                        ' 1005.40 give 2.80. While no ESSO_KT has matched,
                                                        ' the result is 0 − novo.
                                                        If naziv_objekta_OM_Y_POS = "TDI" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                            ' visinska_razlika is text and converts implicitly
                                                            ' at both places, so it must hold a number in the
                                                            ' local format.
                                                            acBlkRef12w_TEXT_KN.TextString = pocetna_tocka_tekst.Y - pozicija_bloka.Y + visinska_razlika - (novo - pozicija_bloka.Y + visinska_razlika)
                                                            acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                        End If

                                                    Next
                                                    Dim nova_kota_tekst As String = (novo - pozicija_bloka.Y + visinska_razlika)
                                                    nova_kota_tekst = Format(CDbl(nova_kota_tekst), "0.00")

                                                End If

                                                'kraj - za text:
                                                acBlkRef12w.Position = New Point3d(acBlkRef12w.Position.X, novo, 0)

                                            End If

                                            ' KU case: the same tags as in the KN case, but lines
                                            ' are matched and moved by their start point, and the
                                            ' gradient runs from the new start to the fixed end.
                                            If podatak_micanje_kota = "KU" Then

                                                Dim objectIdNames_LINE_KU As New ObjectIdCollection()

                                                Dim values_LINE_KU(1) As TypedValue
                                                ' All LINE entities carrying the marker's _P regapp,
                                                ' on any layer.
                                                values_LINE_KU.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                                                values_LINE_KU.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                Dim filtarrt_LINE_KU As SelectionFilter = New SelectionFilter(values_LINE_KU)
                                                Dim docEdpw_LINE_KU As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim acSSPromptg_LINE_KU As PromptSelectionResult = docEdpw_LINE_KU.SelectAll(filtarrt_LINE_KU)
                                                If acSSPromptg_LINE_KU.Status = PromptStatus.OK Then

                                                    Dim selSetw_LINE_KU As SelectionSet = acSSPromptg_LINE_KU.Value
                                                    objectIdNames_LINE_KU = New ObjectIdCollection(selSetw_LINE_KU.GetObjectIds)
                                                    For Each var_LINE_KU As Object In objectIdNames_LINE_KU
                                                        ' Opened for write because a start point may be
                                                        ' reassigned.
                                                        Dim acEnt1w_LINE_KU As Entity = acTrans222.GetObject(var_LINE_KU, OpenMode.ForWrite)
                                                        Dim acBlkRef12w_LINE_KU As Line = acEnt1w_LINE_KU
                                                        'dohvacanje XDATA-e:
                                                        Dim i_KU As Integer = 0
                                                        Dim rb1w_KU As ResultBuffer = acEnt1w_LINE_KU.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                        If rb1w_KU Is Nothing Then
                                                            acTrans222.Dispose()
                                                            Return False
                                                        End If
                                                        For Each tv_KU As TypedValue In rb1w_KU
                                                            If i_KU = 1 Then
                                                                oib_objekta_OM_Y_POS = tv_KU.Value.ToString()
                                                            End If
                                                            If i_KU = 2 Then
                                                                naziv_objekta_OM_Y_POS = tv_KU.Value.ToString()
                                                            End If
                                                            If i_KU = 3 Then
                                                                sifra_elementa_OM_Y_POS = tv_KU.Value.ToString()
                                                            End If
                                                            If i_KU = 4 Then
                                                                visinska_zona = tv_KU.Value.ToString()
                                                            End If
                                                            If i_KU = 5 Then
                                                                dimenzija_cijevi_D = tv_KU.Value.ToString()
                                                            End If
                                                            If i_KU = 6 Then
                                                                lejer_OM_Y_POS = tv_KU.Value.ToString()
                                                            End If
                                                            i_KU = i_KU + 1
                                                        Next

                                                        ' Swap, so that items 3 and 5 convert in the
                                                        ' multiplications below.
                                                        pom = 0.6
                                                        If Mid(pom.ToString(), 2, 1) = "." Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                            visinska_zona = visinska_zona.Replace(",", ".")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                        End If

                                                        If Mid(pom.ToString(), 2, 1) = "," Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                            visinska_zona = visinska_zona.Replace(".", ",")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                        End If
                                                        'pocetak - za ODVOD:
                                                        If naziv_objekta_OM_Y_POS = "DEBS" Then
                                                            ' DEBS starts lie visina_novog_unosa plus D × 0.001
                                                            ' below the marker and keep that gap after the move.
                                                            Dim visinska_zona_cijevi As String = "ID"
                                                            Dim dimenzija_cijevi_mm As String = "0"
                                                            If visinska_zona = "ID" Or visinska_zona = "OD" Then
                                                                visinska_zona_cijevi = visinska_zona
                                                                dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                            Else
                                                                visinska_zona_cijevi = "ID"
                                                                dimenzija_cijevi_mm = "0"
                                                            End If

                                                            If Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y - visina_novog_unosa - dimenzija_cijevi_mm * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                ' Example: marker at 1006.00, visina_novog_unosa
                                                                ' 0.10 and D "300"; a start at 1005.60 moves to
                                                                ' 1005.40 − 0.40 = 1005.00.
                                                                dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001
                                                                acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo - visina_novog_unosa - dimenzija_cijevi_mm * 0.001, 0)
                                                            End If
                                                        End If

                                                        'krajnja tocka:
                                                        If naziv_objekta_OM_Y_POS = "DLC" Then
                                                            ' DLC lines start at the marker. The start follows
                                                            ' the marker to novo, and the gradient is recomputed
                                                            ' against the unchanged end.
                                                            Dim visinska_zona_cijevi As String = "ID"
                                                            Dim dimenzija_cijevi_mm As String = "0"
                                                            If visinska_zona = "ID" Or visinska_zona = "OD" Then
                                                                visinska_zona_cijevi = visinska_zona
                                                                dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                            Else
                                                                visinska_zona_cijevi = "ID"
                                                                dimenzija_cijevi_mm = "0"
                                                            End If

                                                            If Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001

                                                                acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo, 0)
                                                                ' Run from the marker to the fixed end, scaled as in
                                                                ' the KN case.
                                                                Dim PadCijevi As Double = Math.Abs((acBlkRef12w.Position.X - acBlkRef12w_LINE_KU.EndPoint.X) * podaci_mjerila_cijevi)
                                                                'ispraviti za split-ove:
                                                                Dim nagib As String = Math.Round(100 * ((acBlkRef12w_LINE_KU.EndPoint.Y - novo) / PadCijevi), 2)
                                                                ' Example: end (1010, 1004.90), marker X 1000,
                                                                ' multiplier 1 and novo 1005.40 give 100 × (1004.90
                                                                ' − 1005.40) / 10 = −5. In both cases the sign is
                                                                ' end height minus start height.
                                                                vrati_pad_micanje_kota = nagib
                                                                pad_izracunat = True

                                                                ' The same two calls as in the KN case, with item 1
                                                                ' of this line.
                                                                promjeni_podatke_CIJEVI(oib_objekta_OM_Y_POS, vrati_pad_micanje_kota, acBlkRef12w.Layer)
                                                                promjeni_podatke_tekst_CIJEVI(oib_objekta_OM_Y_POS, vrati_pad_micanje_kota, acBlkRef12w.Layer & "_T_CIJEVI")
                                                            End If
                                                        End If
                                                        ' DLC1 starts sit D × 0.001 below the marker.
                                                        ' Example: D "200", marker at 1006.00 and novo
                                                        ' 1005.40; a start at 1005.80 moves to 1005.20.
                                                        If naziv_objekta_OM_Y_POS = "DLC1" Then
                                                            Dim visinska_zona_cijevi As String = "ID"
                                                            Dim dimenzija_cijevi_mm As String = "0"
                                                            If visinska_zona = "ID" Or visinska_zona = "OD" Then
                                                                visinska_zona_cijevi = visinska_zona
                                                                dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                            Else
                                                                visinska_zona_cijevi = "ID"
                                                                dimenzija_cijevi_mm = "0"
                                                            End If

                                                            If Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y - dimenzija_cijevi_mm * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001
                                                                acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo - dimenzija_cijevi_mm * 0.001, 0)
                                                            End If
                                                        End If

                                                        'odvodni krak 1:
                                                        If naziv_objekta_OM_Y_POS = "GLC" Then
                                                            Dim visinska_zona_cijevi As String = "ID"
                                                            Dim dimenzija_cijevi_mm As String = "0"

                                                            If visinska_zona = "ID" Or visinska_zona = "OD" Then
                                                                visinska_zona_cijevi = visinska_zona
                                                                dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                            Else
                                                                visinska_zona_cijevi = "ID"
                                                                dimenzija_cijevi_mm = "0"
                                                            End If

                                                            ' dimenzija_cijevi_m is set here only when the start matches,
                                                            ' so the TDID and KTDID labels below use the
                                                            ' dimension of a line that starts at the marker.
                                                            'ispitati ili na desnoj ili na lijevoj strani:
                                                            If Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001 * 2, 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Or Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + sifra_elementa_OM_Y_POS * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                ' Example: item 3 "150", D "300" and marker at
                                                                ' 1006.00; starts at 1006.15 and at 1005.55 both
                                                                ' match. After the move, an ID start sits at novo +
                                                                ' 0.15 and an OD start at novo − 0.45.
                                                                dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001
                                                                If visinska_zona_cijevi = "ID" Then
                                                                    acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo + sifra_elementa_OM_Y_POS * 0.001, 0)
                                                                End If
                                                                If visinska_zona_cijevi = "OD" Then
                                                                    acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo + sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001 * 2, 0)
                                                                End If
                                                            End If
                                                        End If

                                                        If naziv_objekta_OM_Y_POS = "GLC1" Then
                                                            Dim visinska_zona_cijevi As String = "ID"
                                                            Dim dimenzija_cijevi_mm As String = "0"
                                                            If visinska_zona = "ID" Or visinska_zona = "OD" Then
                                                                visinska_zona_cijevi = visinska_zona
                                                                dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                            Else
                                                                visinska_zona_cijevi = "ID"
                                                                dimenzija_cijevi_mm = "0"
                                                            End If
                                                            ' Example: item 3 = 150, D 300 and novo 1005.40 move
                                                            ' an ID start to 1005.85 and an OD start to 1005.25.
                                                            'ispitati ili na desnoj ili na lijevoj strani:
                                                            If Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + (sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001), 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Or Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + sifra_elementa_OM_Y_POS * 0.001 + dimenzija_cijevi_mm * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                ' As with GLC, the zone decides rather than the
                                                                ' matched height, so an ID start found at the lower
                                                                ' height moves to the upper one.
                                                                dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001
                                                                If visinska_zona_cijevi = "ID" Then
                                                                    acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo + (sifra_elementa_OM_Y_POS * 0.001 + dimenzija_cijevi_mm * 0.001), 0)
                                                                End If
                                                                If visinska_zona_cijevi = "OD" Then
                                                                    acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo + (sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001), 0)
                                                                End If
                                                            End If
                                                        End If

                                                    Next
                                                End If

                                                'pocetak - za text:

                                                Dim objectIdNames_TEXT_KN As New ObjectIdCollection()

                                                ' Text pass for the KU case; TKU, TDID, KTDID and PC
                                                ' labels tied to this marker change.
                                                Dim values_TEXT_KN(1) As TypedValue
                                                values_TEXT_KN.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                                                values_TEXT_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                Dim filtarrt_TEXT_KN As SelectionFilter = New SelectionFilter(values_TEXT_KN)
                                                Dim docEdpw_TEXT_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim acSSPromptg_TEXT_KN As PromptSelectionResult = docEdpw_TEXT_KN.SelectAll(filtarrt_TEXT_KN)
                                                If acSSPromptg_TEXT_KN.Status = PromptStatus.OK Then

                                                    Dim selSetw_TEXT_KN As SelectionSet = acSSPromptg_TEXT_KN.Value
                                                    objectIdNames_TEXT_KN = New ObjectIdCollection(selSetw_TEXT_KN.GetObjectIds)
                                                    For Each var_TEXT_KN As Object In objectIdNames_TEXT_KN

                                                        Dim acEnt1w_TEXT_KN As Entity = acTrans222.GetObject(var_TEXT_KN, OpenMode.ForWrite)
                                                        Dim acBlkRef12w_TEXT_KN As DBText = acEnt1w_TEXT_KN
                                                        'dohvacanje XDATA-e:
                                                        Dim i As Integer = 0
                                                        Dim rb1w_TEXT_KN As ResultBuffer = acEnt1w_TEXT_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                        If rb1w_TEXT_KN Is Nothing Then
                                                            acTrans222.Dispose()
                                                            Return False
                                                        End If
                                                        For Each tv_TEXT_KN As TypedValue In rb1w_TEXT_KN
                                                            If i = 1 Then
                                                                oib_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 2 Then
                                                                naziv_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 3 Then
                                                                sifra_elementa_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 4 Then
                                                                visinska_zona = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 5 Then
                                                                dimenzija_cijevi_D = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 6 Then
                                                                lejer_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If

                                                            i = i + 1
                                                        Next

                                                        pom = 0.6
                                                        If Mid(pom.ToString(), 2, 1) = "." Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                            visinska_zona = visinska_zona.Replace(",", ".")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                        End If

                                                        If Mid(pom.ToString(), 2, 1) = "," Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                            visinska_zona = visinska_zona.Replace(".", ",")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                        End If
                                                        ' TKU shows pozicija with two decimals, as TKN does
                                                        ' in the KN case.
                                                        If naziv_objekta_OM_Y_POS = "TKU" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                            acBlkRef12w_TEXT_KN.TextString = pozicija
                                                            acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                        End If

                                                        ' TDID in this case is computed like TDIL in the KN
                                                        ' case: KT.Y − novo + visina_novog_unosa + dimenzija_cijevi_m.
                                                        If naziv_objekta_OM_Y_POS = "TDID" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                            ' Example: KT at 1008.20, novo 1005.40,
                                                            ' visina_novog_unosa 0.10 and dimenzija_cijevi_m 0.30 give
                                                            ' 3.20.
                                                            acBlkRef12w_TEXT_KN.TextString = pocetna_tocka_tekst.Y - pozicija_bloka.Y + visinska_razlika - (novo - pozicija_bloka.Y + visinska_razlika) + visina_novog_unosa + dimenzija_cijevi_m
                                                            acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                        End If
                                                        ' KTDID labels get pozicija − visina_novog_unosa −
                                                        ' dimenzija_cijevi_m, e.g. 105.40 − 0.10 − 0.30 = 105.00.
                                                        If naziv_objekta_OM_Y_POS = "KTDID" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                            acBlkRef12w_TEXT_KN.TextString = pozicija - visina_novog_unosa - dimenzija_cijevi_m
                                                            acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                        End If

                                                        ' The PC label keeps its previous text when no DLC
                                                        ' start matched this marker, because pad_izracunat
                                                        ' then stays False.
                                                        If naziv_objekta_OM_Y_POS = "PC" And naziv_objekta = sifra_elementa_OM_Y_POS And pad_izracunat Then
                                                            acBlkRef12w_TEXT_KN.TextString = vrati_pad_micanje_kota
                                                            acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                        End If

                                                    Next
                                                    Dim nova_kota_tekst As String = (novo - pozicija_bloka.Y + visinska_razlika)
                                                    nova_kota_tekst = Format(CDbl(nova_kota_tekst), "0.00")

                                                End If
                                                'kraj - za text:

                                                acBlkRef12w.Position = New Point3d(acBlkRef12w.Position.X, novo, 0)

                                            End If


                                            'pocetak - pozicija za micanje tocke:

                                            If podatak_micanje_kota = "KT" Then

                                                ' KT case: LLS, DLS and SLS ends, TER ends at the
                                                ' marker and TERP ends near it are moved. The TKT,
                                                ' TDI and TDID labels follow, and the marker moves
                                                ' last.
                                                Dim objectIdNames_LINE_KN As New ObjectIdCollection()

                                                Dim values_LINE_KN(1) As TypedValue
                                                ' All LINE entities with the marker's _P regapp, on
                                                ' any layer.
                                                values_LINE_KN.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                                                values_LINE_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                Dim filtarrt_LINE_KN As SelectionFilter = New SelectionFilter(values_LINE_KN)
                                                Dim docEdpw_LINE_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim acSSPromptg_LINE_KN As PromptSelectionResult = docEdpw_LINE_KN.SelectAll(filtarrt_LINE_KN)
                                                If acSSPromptg_LINE_KN.Status = PromptStatus.OK Then

                                                    Dim selSetw_LINE_KN As SelectionSet = acSSPromptg_LINE_KN.Value
                                                    objectIdNames_LINE_KN = New ObjectIdCollection(selSetw_LINE_KN.GetObjectIds)
                                                    For Each var_LINE_KN As Object In objectIdNames_LINE_KN
                                                        ' Opened for write because either end point may be
                                                        ' reassigned.
                                                        Dim acEnt1w_LINE_KN As Entity = acTrans222.GetObject(var_LINE_KN, OpenMode.ForWrite)
                                                        Dim acBlkRef12w_LINE_KN As Line = acEnt1w_LINE_KN

                                                        'dohvacanje XDATA-e:
                                                        Dim i_KN As Integer = 0
                                                        Dim rb1w_KN As ResultBuffer = acEnt1w_LINE_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                        If rb1w_KN Is Nothing Then
                                                            acTrans222.Dispose()
                                                            Return False
                                                        End If
                                                        For Each tv_KN As TypedValue In rb1w_KN
                                                            If i_KN = 1 Then
                                                                oib_objekta_OM_Y_POS = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 2 Then
                                                                naziv_objekta_OM_Y_POS = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 3 Then
                                                                sifra_elementa_OM_Y_POS = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 4 Then
                                                                visinska_zona = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 5 Then
                                                                dimenzija_cijevi_D = tv_KN.Value.ToString()
                                                            End If
                                                            If i_KN = 6 Then
                                                                lejer_OM_Y_POS = tv_KN.Value.ToString()
                                                            End If
                                                            i_KN = i_KN + 1
                                                        Next

                                                        ' The same swap; the KT tests below use only item 2
                                                        ' and coordinates.
                                                        pom = 0.6
                                                        If Mid(pom.ToString(), 2, 1) = "." Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                            visinska_zona = visinska_zona.Replace(",", ".")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                        End If

                                                        If Mid(pom.ToString(), 2, 1) = "," Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                            visinska_zona = visinska_zona.Replace(".", ",")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                        End If
                                                        'pocetak - za DOVOD:
                                                        If naziv_objekta_OM_Y_POS = "LLS" Then
                                                            ' LLS ends sit 0.1 left of and 0.15 below the marker
                                                            ' and keep both offsets. Example: marker at (500.00,
                                                            ' 1006.00) and novo 1005.40; an end at (499.90,
                                                            ' 1005.85) moves to (499.90, 1005.25).
                                                            If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y - 0.15, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X - 0.1, 2) Then
                                                                acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X - 0.1, novo - 0.15, 0)
                                                            End If
                                                        End If

                                                        If naziv_objekta_OM_Y_POS = "DLS" Then
                                                            ' Mirror of LLS at 0.1 to the right: (500.10,
                                                            ' 1005.85) moves to (500.10, 1005.25).
                                                            If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y - 0.15, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X + 0.1, 2) Then
                                                                acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X + 0.1, novo - 0.15, 0)
                                                            End If
                                                        End If

                                                        'pocetak - za ODVOD:
                                                        If naziv_objekta_OM_Y_POS = "SLS" Then
                                                            ' SLS ends lying exactly on the marker follow it to
                                                            ' novo.
                                                            If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo, 0)
                                                            End If
                                                        End If

                                                        If naziv_objekta_OM_Y_POS = "TER" Then
                                                            ' TER lines are tested at both ends separately, so a
                                                            ' line with both ends at the marker has both moved.
                                                            If Math.Round(acBlkRef12w_LINE_KN.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KN.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                acBlkRef12w_LINE_KN.StartPoint = New Point3d(acBlkRef12w.Position.X, novo, 0)
                                                            End If
                                                            If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo, 0)
                                                            End If
                                                        End If
                                                        If naziv_objekta_OM_Y_POS = "TERP" Then

                                                            ' TERP ends need only the marker's X. A rounded Y
                                                            ' strictly within 7 of the marker's rounded Y is
                                                            ' enough, and the end then moves to razlika.
                                                            ' Example: with the marker at 1006.00, an end at
                                                            ' 1002.50 moves to 1004.80; an end at 1013.00 is not
                                                            ' below 1013.00 and stays.
                                                            If Math.Round(acBlkRef12w_LINE_KN.StartPoint.Y, 2) < Math.Round(acBlkRef12w.Position.Y, 2) + 7 And Math.Round(acBlkRef12w_LINE_KN.StartPoint.Y, 2) > Math.Round(acBlkRef12w.Position.Y, 2) - 7 Then

                                                                If Math.Round(acBlkRef12w_LINE_KN.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    acBlkRef12w_LINE_KN.StartPoint = New Point3d(acBlkRef12w.Position.X, razlika, 0)
                                                                End If
                                                            End If


                                                            ' The same window applies to the end point, tested
                                                            ' independently of the start.
                                                            If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) < Math.Round(acBlkRef12w.Position.Y, 2) + 7 And Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) > Math.Round(acBlkRef12w.Position.Y, 2) - 7 Then

                                                                If Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, razlika, 0)
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                End If


                                                'pocetak - za text:

                                                Dim objectIdNames_TEXT_KN As New ObjectIdCollection()

                                                ' Text pass for the KT case; TKT, TDI and TDID
                                                ' labels tied to this marker change.
                                                Dim values_TEXT_KN(1) As TypedValue
                                                values_TEXT_KN.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                                                values_TEXT_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                Dim filtarrt_TEXT_KN As SelectionFilter = New SelectionFilter(values_TEXT_KN)
                                                Dim docEdpw_TEXT_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim acSSPromptg_TEXT_KN As PromptSelectionResult = docEdpw_TEXT_KN.SelectAll(filtarrt_TEXT_KN)
                                                If acSSPromptg_TEXT_KN.Status = PromptStatus.OK Then

                                                    Dim selSetw_TEXT_KN As SelectionSet = acSSPromptg_TEXT_KN.Value
                                                    objectIdNames_TEXT_KN = New ObjectIdCollection(selSetw_TEXT_KN.GetObjectIds)
                                                    For Each var_TEXT_KN As Object In objectIdNames_TEXT_KN

                                                        Dim acEnt1w_TEXT_KN As Entity = acTrans222.GetObject(var_TEXT_KN, OpenMode.ForWrite)
                                                        Dim acBlkRef12w_TEXT_KN As DBText = acEnt1w_TEXT_KN
                                                        'dohvacanje XDATA-e:
                                                        Dim i As Integer = 0
                                                        Dim rb1w_TEXT_KN As ResultBuffer = acEnt1w_TEXT_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                        If rb1w_TEXT_KN Is Nothing Then
                                                            acTrans222.Dispose()
                                                            Return False
                                                        End If
                                                        For Each tv_TEXT_KN As TypedValue In rb1w_TEXT_KN
                                                            If i = 1 Then
                                                                oib_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 2 Then
                                                                naziv_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 3 Then
                                                                sifra_elementa_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 4 Then
                                                                visinska_zona = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 5 Then
                                                                dimenzija_cijevi_D = tv_TEXT_KN.Value.ToString()
                                                            End If
                                                            If i = 6 Then
                                                                lejer_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                            End If

                                                            i = i + 1
                                                        Next

                                                        pom = 0.6
                                                        If Mid(pom.ToString(), 2, 1) = "." Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                            visinska_zona = visinska_zona.Replace(",", ".")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                        End If

                                                        If Mid(pom.ToString(), 2, 1) = "," Then
                                                            oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                            naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                            sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                            visinska_zona = visinska_zona.Replace(".", ",")
                                                            dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                            lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                        End If


                                                        ' TKT shows pozicija with two decimals.
                                                        If naziv_objekta_OM_Y_POS = "TKT" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                            acBlkRef12w_TEXT_KN.TextString = pozicija
                                                            acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                        End If
                                                        ' KT-case TDI is novo minus the ESSO_KD Y. Example:
                                                        ' novo 1005.40 and KD at 1005.10 give 0.30. While no
                                                        ' ESSO_KD has matched, the label shows novo itself.
                                                        If naziv_objekta_OM_Y_POS = "TDI" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                            acBlkRef12w_TEXT_KN.TextString = novo - pozicija_bloka.Y + visinska_razlika - (pocetna_tocka_kota_DOLAZNI.Y - pozicija_bloka.Y + visinska_razlika)
                                                            acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                        End If

                                                        ' TDID changes relative to its current text: the
                                                        ' text is read, swapped to the local separator,
                                                        ' reduced by Module1.KT_RAZLIKA and reformatted.
                                                        ' Non-numeric text makes CDbl throw
                                                        ' InvalidCastException.
                                                        If naziv_objekta_OM_Y_POS = "TDID" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                            Dim tekst_TDID As String = acBlkRef12w_TEXT_KN.TextString
                                                            If Mid(pom.ToString(), 2, 1) = "," Then
                                                                tekst_TDID = tekst_TDID.Replace(".", ",")
                                                            End If
                                                            If Mid(pom.ToString(), 2, 1) = "." Then
                                                                tekst_TDID = tekst_TDID.Replace(",", ".")
                                                            End If
                                                            ' Example: text "3.20" and Module1.KT_RAZLIKA 0.25
                                                            ' give "2.95". Each run subtracts again, so calling
                                                            ' twice for the same marker lowers the label twice.
                                                            acBlkRef12w_TEXT_KN.TextString = CDbl(tekst_TDID) - Module1.KT_RAZLIKA
                                                            acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                        End If

                                                    Next
                                                    Dim nova_kota_tekst As String = (novo - pozicija_bloka.Y + visinska_razlika)
                                                    nova_kota_tekst = Format(CDbl(nova_kota_tekst), "0.00")

                                                End If
                                                'kraj - za text
                                                acBlkRef12w.Position = New Point3d(acBlkRef12w.Position.X, novo, 0)
                                            End If

                                        End If
                                    End If
                                Next
                            End If
                            'kraj - pozicija za micanje tocke
                        Next
                    End If

                    ' Commit runs only after every ESSO_POINTER of the name has been handled;
                    ' after an early Return above, nothing from this transaction is saved.
                    acTrans222.Commit()
                    acTrans222.Dispose()
                End Using
            Else

                ' Split on ';' keeps the order of the list. Example: "K1;K2" yields two names and
                ' two passes, over layers ESS_KANAL_K1 and ESS_KANAL_K2.
                Dim rezultat_podjele_ukupnog_naziva() As String = dimenzija_kanala.Split(";"c)

                ' UBound gives the last index, so every name is visited. Each pass commits its own
                ' transaction, so a Return False during a later name leaves the edits of earlier
                ' names saved.
                For neznan1 As Integer = 0 To UBound(rezultat_podjele_ukupnog_naziva)

                    Dim acDoc22 As Document = Application.DocumentManager.MdiActiveDocument
                    Dim acCurDb22 As Database = acDoc22.Database
                    ' Separate transaction per name; the edits of one name are committed before
                    ' the next name is searched.
                    Using acTrans22 As Transaction = acCurDb22.TransactionManager.StartTransaction()
                        Dim objectIdNames22 As New ObjectIdCollection()

                        Dim values22(2) As TypedValue
                        ' The same three-part filter as in the single-name path, with the current
                        ' name in place of the whole list.
                        values22.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_POINTER"), 0)
                        values22.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & rezultat_podjele_ukupnog_naziva(neznan1) & "_N"), 1)
                        values22.SetValue(New TypedValue(DxfCode.LayerName, "ESS_KANAL_" & rezultat_podjele_ukupnog_naziva(neznan1)), 2)

                        Dim filtarrt22 As SelectionFilter = New SelectionFilter(values22)
                        Dim docEdpw22 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                        Dim acSSPromptg22 As PromptSelectionResult = docEdpw22.SelectAll(filtarrt22)
                        ' A name without a matching ESSO_POINTER commits an empty transaction, and
                        ' the loop moves on.
                        If acSSPromptg22.Status = PromptStatus.OK Then
                            Dim selSetw22 As SelectionSet = acSSPromptg22.Value
                            objectIdNames22 = New ObjectIdCollection(selSetw22.GetObjectIds)
                            For Each var22 As Object In objectIdNames22
                                ' Opened for read in this branch; only its position and xdata are
                                ' used.
                                Dim acEnt1w_N As Entity = acTrans22.GetObject(var22, OpenMode.ForRead)
                                Dim acBlkRef_N As BlockReference = acEnt1w_N
                                'dohvacanje XDATA-e:
                                Dim jedinica_mjere_cijene_stupa_2 As String = "3"
                                ' Reset to "0" for each pointer, whereas visina_novog_unosa and
                                ' the multiplier keep their last values across names.
                                Dim visinska_razlika As String = "0"
                                Dim i_N As Integer = 0
                                Dim i_N_ As Integer = 0
                                ' Reads the record under this name's _N regapp.
                                Dim rb1w_N As ResultBuffer = acEnt1w_N.GetXDataForApplication("ESS_KANAL_" & rezultat_podjele_ukupnog_naziva(neznan1) & "_N")
                                ' Returning here abandons only this name's transaction; earlier
                                ' names are already committed.
                                If rb1w_N Is Nothing Then
                                    acTrans22.Dispose()
                                    Return False
                                End If
                                ' Items 1 to 3 set visinska_razlika, the run multiplier and
                                ' visina_novog_unosa for this name.
                                For Each tv_N As TypedValue In rb1w_N
                                    If i_N = 1 Then
                                        visinska_razlika = tv_N.Value.ToString()
                                    End If
                                    If i_N = 2 Then
                                        ' The scale is brought to the local separator before the
                                        ' conversion. Its value carries over into the next
                                        ' channel if that channel's pointer has no item 2.
                                        podaci_mjerila_cijevi = Module2.pretvori_separator(tv_N.Value.ToString())
                                    End If
                                    If i_N = 3 Then
                                        Dim podaci_za_rezervacije_string As String = tv_N.Value.ToString()
                                        ' Item 3 is likewise swapped to the local separator before it
                                        ' becomes visina_novog_unosa.
                                        pom = 0.6

                                        If Mid(pom.ToString(), 2, 1) = "," Then
                                            podaci_za_rezervacije_string = podaci_za_rezervacije_string.Replace(".", ",")
                                        End If
                                        If Mid(pom.ToString(), 2, 1) = "." Then
                                            podaci_za_rezervacije_string = podaci_za_rezervacije_string.Replace(",", ".")
                                        End If
                                        ' Example: "0,20" under a dot culture becomes "0.20" and
                                        ' is stored as 0.2. A pointer without item 3 keeps the
                                        ' value from the previous pointer or name.
                                        visina_novog_unosa = podaci_za_rezervacije_string
                                    End If
                                    If i_N = 5 Then
                                        jedinica_mjere_cijene_stupa_2 = CDbl(tv_N.Value.ToString())
                                    End If

                                    i_N = i_N + 1
                                Next

                                'pocetak - pozicija za micanje tocke:
                                vrati_tocku_uzduzni = acBlkRef_N.Position
                                ' The same id-to-block mapping as in the single-name path,
                                ' repeated per name so that the filter below can pair it with this
                                ' name's regapp.
                                Dim pod As String = "ESSO_KT"
                                If id = "KT" Then
                                    pod = "ESSO_KT"
                                End If
                                If id = "KN" Then
                                    pod = "ESSO_KI"
                                End If
                                If id = "KD" Then
                                    pod = "ESSO_KD"
                                End If
                                If id = "KU" Then
                                    pod = "ESSO_KU"
                                End If

                                Dim objectIdNames As New ObjectIdCollection()

                                Dim values(2) As TypedValue
                                ' Markers of the chosen block name on this name's layer that carry
                                ' its _P regapp.
                                values.SetValue(New TypedValue(DxfCode.BlockName, pod), 0)
                                values.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & rezultat_podjele_ukupnog_naziva(neznan1) & "_P"), 1)
                                values.SetValue(New TypedValue(DxfCode.LayerName, "ESS_KANAL_" & rezultat_podjele_ukupnog_naziva(neznan1)), 2)

                                Dim filtarrt As SelectionFilter = New SelectionFilter(values)
                                Dim docEdpw As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                Dim acSSPromptg As PromptSelectionResult = docEdpw.SelectAll(filtarrt)
                                ' If there is no marker for this name, the pointer's layer is left
                                ' untouched.
                                If acSSPromptg.Status = PromptStatus.OK Then
                                    Dim selSetw As SelectionSet = acSSPromptg.Value
                                    objectIdNames = New ObjectIdCollection(selSetw.GetObjectIds)
                                    For Each var As Object In objectIdNames
                                        ' Opened for write because its Position is set when a case
                                        ' applies.
                                        Dim acEnt1w As Entity = acTrans22.GetObject(var, OpenMode.ForWrite)
                                        'dohvacanje XDATA-e:
                                        If TypeOf (acEnt1w) Is BlockReference Then
                                            Dim acBlkRef12w As BlockReference
                                            acBlkRef12w = acEnt1w
                                            ' The table is opened for read and upgraded only if a
                                            ' record must be added.
                                            Dim regAppTableack22 As RegAppTable = acTrans22.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                            ' Marker layer plus "_P"; given the filter, this
                                            ' equals this name's _P regapp.
                                            If regAppTableack22.Has(acBlkRef12w.Layer & "_P") = False Then
                                                regAppTableack22.UpgradeOpen()
                                                Dim regAppTableRecordack As New RegAppTableRecord
                                                regAppTableRecordack.Name = acBlkRef12w.Layer & "_P"
                                                regAppTableack22.Add(regAppTableRecordack)
                                                ' Registering the new record with the transaction
                                                ' ties it to this name's Commit.
                                                acTrans22.AddNewlyCreatedDBObject(regAppTableRecordack, True)
                                            End If
                                            Dim i_P As Integer = 0

                                            ' Reads the marker's own record under that regapp.
                                            Dim rb1w As ResultBuffer = acEnt1w.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                            If rb1w Is Nothing Then
                                                regAppTableack22.Dispose()
                                                acTrans22.Dispose()
                                                Return False
                                            End If
                                            ' Items 1 to 6 replace the values left by the previous
                                            ' marker or name.
                                            For Each tv As TypedValue In rb1w
                                                If i_P = 1 Then
                                                    naziv_objekta = tv.Value.ToString()
                                                End If
                                                If i_P = 2 Then
                                                    Rid = tv.Value.ToString()
                                                End If
                                                If i_P = 3 Then
                                                    plin = tv.Value.ToString()
                                                End If
                                                If i_P = 4 Then
                                                    punjenje = tv.Value.ToString()
                                                End If
                                                If i_P = 5 Then
                                                    podzem_iznad = tv.Value.ToString()
                                                End If
                                                If i_P = 6 Then
                                                    materijal = tv.Value.ToString()
                                                End If
                                                i_P = i_P + 1
                                            Next
                                            ' naziv_objekta and oib_ob are both swapped to the
                                            ' local separator here.
                                            pom = 0.6
                                            ' oib_ob is rewritten in place. Repeating the swap for
                                            ' later markers and names leaves it unchanged, so the
                                            ' comparison stays stable.
                                            If Mid(pom.ToString(), 2, 1) = "." Then
                                                oib_ob = oib_ob.Replace(",", ".")
                                                naziv_objekta = naziv_objekta.Replace(",", ".")
                                                Rid = Rid.Replace(",", ".")
                                                plin = plin.Replace(",", ".")
                                                punjenje = punjenje.Replace(",", ".")
                                                podzem_iznad = podzem_iznad.Replace(",", ".")
                                                materijal = materijal.Replace(",", ".")
                                            End If
                                            If Mid(pom.ToString(), 2, 1) = "," Then
                                                oib_ob = oib_ob.Replace(".", ",")
                                                naziv_objekta = naziv_objekta.Replace(".", ",")
                                                Rid = Rid.Replace(".", ",")
                                                plin = plin.Replace(".", ",")
                                                punjenje = punjenje.Replace(".", ",")
                                                podzem_iznad = podzem_iznad.Replace(".", ",")
                                                materijal = materijal.Replace(".", ",")
                                            End If

                                            ' Only markers whose item 1 equals oib_ob after the
                                            ' swap continue.
                                            If naziv_objekta = oib_ob Then

                                                Dim objectIdNames_ As New ObjectIdCollection()

                                                Dim values_(2) As TypedValue
                                                ' ESSO_KT lookup as in the single-name path,
                                                ' restricted to this marker's layer.
                                                values_.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KT"), 0)
                                                values_.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)
                                                values_.SetValue(New TypedValue(DxfCode.LayerName, acBlkRef12w.Layer), 2)

                                                Dim filtarrt_ As SelectionFilter = New SelectionFilter(values_)
                                                Dim docEdpw_ As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim acSSPromptg_ As PromptSelectionResult = docEdpw_.SelectAll(filtarrt_)
                                                If acSSPromptg_.Status = PromptStatus.OK Then
                                                    Dim selSetw_ As SelectionSet = acSSPromptg_.Value
                                                    objectIdNames_ = New ObjectIdCollection(selSetw_.GetObjectIds)
                                                    For Each var_ As Object In objectIdNames_
                                                        Dim acEnt1w_ As Entity = acTrans22.GetObject(var_, OpenMode.ForRead)
                                                        'dohvacanje XDATA-e:
                                                        Dim acBlkRef12w_ As BlockReference = acEnt1w_
                                                        Dim i_ As Integer = 0
                                                        Dim rb1w_ As ResultBuffer = acEnt1w_.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                        If rb1w_ Is Nothing Then
                                                            acTrans22.Dispose()
                                                            Return False
                                                        End If
                                                        Dim sifra_elementa_ As String = ""
                                                        For Each tv_ As TypedValue In rb1w_
                                                            If i_ = 1 Then
                                                                sifra_elementa_ = tv_.Value.ToString()
                                                            End If
                                                            i_ = i_ + 1
                                                        Next

                                                        ' The last matching ESSO_KT wins; a name without one
                                                        ' keeps the point found for an earlier name.
                                                        If sifra_elementa_ = naziv_objekta Then
                                                            pocetna_tocka_tekst = acBlkRef12w_.Position 'VRATI_POCETNU_TOCKU_TEKSTA
                                                        End If
                                                    Next
                                                End If

                                                Dim objectIdNames_KU As New ObjectIdCollection()

                                                Dim values_KU(2) As TypedValue
                                                ' ESSO_KU lookup on the same layer under the same
                                                ' regapp.
                                                values_KU.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KU"), 0)
                                                values_KU.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)
                                                values_KU.SetValue(New TypedValue(DxfCode.LayerName, acBlkRef12w.Layer), 2)

                                                Dim filtarrt_KU As SelectionFilter = New SelectionFilter(values_KU)
                                                Dim docEdpw_KU As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim acSSPromptg_KU As PromptSelectionResult = docEdpw_KU.SelectAll(filtarrt_KU)
                                                If acSSPromptg_KU.Status = PromptStatus.OK Then

                                                    Dim selSetw_KU As SelectionSet = acSSPromptg_KU.Value
                                                    objectIdNames_KU = New ObjectIdCollection(selSetw_KU.GetObjectIds)
                                                    For Each var_KU As Object In objectIdNames_KU
                                                        Dim acEnt1w_KU As Entity = acTrans22.GetObject(var_KU, OpenMode.ForRead)
                                                        'dohvacanje XDATA-e:
                                                        Dim acBlkRef12w_KU As BlockReference = acEnt1w_KU
                                                        Dim i_KU As Integer = 0
                                                        Dim rb1w_KU As ResultBuffer = acEnt1w_KU.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                        If rb1w_KU Is Nothing Then
                                                            acTrans22.Dispose()
                                                            Return False
                                                        End If
                                                        Dim sifra_elementa_KU As String = ""
                                                        For Each tv_KU As TypedValue In rb1w_KU
                                                            If i_KU = 1 Then
                                                                sifra_elementa_KU = tv_KU.Value.ToString()
                                                            End If
                                                            i_KU = i_KU + 1
                                                        Next

                                                        If sifra_elementa_KU = naziv_objekta Then
                                                            krajnja_tocka_tekst = acBlkRef12w_KU.Position 'VRATI_ENDPOINT_UVIJEK
                                                        End If
                                                    Next
                                                End If


                                                Dim objectIdNames_KD As New ObjectIdCollection()

                                                Dim values_KD(2) As TypedValue
                                                ' ESSO_KD lookup; its position feeds KT-case TDI
                                                ' labels for this name.
                                                values_KD.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KD"), 0)
                                                values_KD.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)
                                                values_KD.SetValue(New TypedValue(DxfCode.LayerName, acBlkRef12w.Layer), 2)

                                                Dim filtarrt_KD As SelectionFilter = New SelectionFilter(values_KD)
                                                Dim docEdpw_KD As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim acSSPromptg_KD As PromptSelectionResult = docEdpw_KD.SelectAll(filtarrt_KD)
                                                If acSSPromptg_KD.Status = PromptStatus.OK Then

                                                    Dim selSetw_KD As SelectionSet = acSSPromptg_KD.Value
                                                    objectIdNames_KD = New ObjectIdCollection(selSetw_KD.GetObjectIds)
                                                    For Each var_KD As Object In objectIdNames_KD
                                                        Dim acEnt1w_KD As Entity = acTrans22.GetObject(var_KD, OpenMode.ForRead)
                                                        'dohvacanje XDATA-e:
                                                        Dim acBlkRef12w_KD As BlockReference = acEnt1w_KD
                                                        Dim i_KD As Integer = 0
                                                        Dim rb1w_KD As ResultBuffer = acEnt1w_KD.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                        If rb1w_KD Is Nothing Then
                                                            acTrans22.Dispose()
                                                            Return False
                                                        End If
                                                        Dim sifra_elementa_KD As String = ""
                                                        For Each tv_KD As TypedValue In rb1w_KD
                                                            If i_KD = 1 Then
                                                                sifra_elementa_KD = tv_KD.Value.ToString()
                                                            End If
                                                            i_KD = i_KD + 1
                                                        Next

                                                        If sifra_elementa_KD = naziv_objekta Then
                                                            pocetna_tocka_kota_DOLAZNI = acBlkRef12w_KD.Position 'VRATI_POCETNA_TOCKA_KOTA_DOLAZNI
                                                        End If
                                                    Next
                                                End If

                                                Dim objectIdNames_KI As New ObjectIdCollection()

                                                Dim values_KI(2) As TypedValue
                                                ' ESSO_KI lookup, run whatever the case code.
                                                values_KI.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KI"), 0)
                                                values_KI.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)
                                                values_KI.SetValue(New TypedValue(DxfCode.LayerName, acBlkRef12w.Layer), 2)

                                                Dim filtarrt_KI As SelectionFilter = New SelectionFilter(values_KI)
                                                Dim docEdpw_KI As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim acSSPromptg_KI As PromptSelectionResult = docEdpw_KI.SelectAll(filtarrt_KI)
                                                If acSSPromptg_KI.Status = PromptStatus.OK Then

                                                    Dim selSetw_KI As SelectionSet = acSSPromptg_KI.Value
                                                    objectIdNames_KI = New ObjectIdCollection(selSetw_KI.GetObjectIds)
                                                    For Each var_KI As Object In objectIdNames_KI
                                                        Dim acEnt1w_KI As Entity = acTrans22.GetObject(var_KI, OpenMode.ForRead)
                                                        'dohvacanje XDATA-e:
                                                        Dim acBlkRef12w_KI As BlockReference = acEnt1w_KI
                                                        Dim i_KI As Integer = 0
                                                        Dim rb1w_KI As ResultBuffer = acEnt1w_KI.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                        If rb1w_KI Is Nothing Then
                                                            acTrans22.Dispose()
                                                            Return False
                                                        End If
                                                        Dim sifra_elementa_KI As String = ""
                                                        For Each tv_KI As TypedValue In rb1w_KI
                                                            If i_KI = 1 Then
                                                                sifra_elementa_KI = tv_KI.Value.ToString()
                                                            End If
                                                            i_KI = i_KI + 1
                                                        Next

                                                        If sifra_elementa_KI = naziv_objekta Then
                                                            pocetna_tocka_kota_NIVELETE = acBlkRef12w_KI.Position 'VRATI_POCETNA_TOCKU_KOTA_NIVELETE
                                                        End If
                                                    Next
                                                End If

                                                ' Case code for this marker, stored in the variable
                                                ' that outlives the call.
                                                podatak_micanje_kota = Rid
                                                pozicija_micanje_kota = acBlkRef12w.Position
                                                ' Reset, so that only a DLC line of this marker
                                                ' enables PC labels.
                                                pad_izracunat = False

                                                ' Example: pointer at Y 2000.00, pozicija 98.75 and
                                                ' visinska_razlika "95" give 2003.75. Each name uses
                                                ' its own pointer's Y and item 1.
                                                Dim novo As Double = acBlkRef_N.Position.Y + pozicija - visinska_razlika
                                                ' Example: pozicija_post_ter 98.10 gives 2000.00 +
                                                ' 98.10 − 95 = 2003.10 for TERP ends.
                                                Dim razlika As Double = acBlkRef_N.Position.Y + pozicija_post_ter - visinska_razlika

                                                ' KN case for this name. As in the single-name path,
                                                ' the marker moves only after the line and text
                                                ' passes.
                                                If podatak_micanje_kota = "KN" Then

                                                    Dim objectIdNames_LINE_KN As New ObjectIdCollection()

                                                    Dim values_LINE_KN(1) As TypedValue
                                                    ' All lines with this marker's _P regapp, on any
                                                    ' layer.
                                                    values_LINE_KN.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                                                    values_LINE_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                    Dim filtarrt_LINE_KN As SelectionFilter = New SelectionFilter(values_LINE_KN)
                                                    Dim docEdpw_LINE_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                    Dim acSSPromptg_LINE_KN As PromptSelectionResult = docEdpw_LINE_KN.SelectAll(filtarrt_LINE_KN)
                                                    If acSSPromptg_LINE_KN.Status = PromptStatus.OK Then

                                                        Dim selSetw_LINE_KN As SelectionSet = acSSPromptg_LINE_KN.Value
                                                        objectIdNames_LINE_KN = New ObjectIdCollection(selSetw_LINE_KN.GetObjectIds)
                                                        For Each var_LINE_KN As Object In objectIdNames_LINE_KN
                                                            ' Opened for write for a possible end point change.
                                                            Dim acEnt1w_LINE_KN As Entity = acTrans22.GetObject(var_LINE_KN, OpenMode.ForWrite)
                                                            Dim acBlkRef12w_LINE_KN As Line = acEnt1w_LINE_KN
                                                            'dohvacanje XDATA-e:
                                                            Dim i_KN As Integer = 0
                                                            Dim rb1w_KN As ResultBuffer = acEnt1w_LINE_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                            If rb1w_KN Is Nothing Then
                                                                acTrans22.Dispose()
                                                                Return False
                                                            End If
                                                            ' Items 1 to 6 of this line replace the previous
                                                            ' line's values.
                                                            For Each tv_KN As TypedValue In rb1w_KN
                                                                If i_KN = 1 Then
                                                                    oib_objekta_OM_Y_POS = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 2 Then
                                                                    naziv_objekta_OM_Y_POS = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 3 Then
                                                                    sifra_elementa_OM_Y_POS = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 4 Then
                                                                    visinska_zona = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 5 Then
                                                                    dimenzija_cijevi_D = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 6 Then
                                                                    lejer_OM_Y_POS = tv_KN.Value.ToString()
                                                                End If
                                                                i_KN = i_KN + 1
                                                            Next

                                                            ' The swap prepares items 3 and 5 for the
                                                            ' multiplications below.
                                                            pom = 0.6
                                                            If Mid(pom.ToString(), 2, 1) = "." Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                                visinska_zona = visinska_zona.Replace(",", ".")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                            End If

                                                            If Mid(pom.ToString(), 2, 1) = "," Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                                visinska_zona = visinska_zona.Replace(".", ",")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                            End If
                                                            ' DEBS for this name. The gap below the marker uses
                                                            ' visina_novog_unosa from this name's pointer, or
                                                            ' the earlier value if that pointer had no item 3.
                                                            If naziv_objekta_OM_Y_POS = "DEBS" Then
                                                                Dim visinska_zona_cijevi As String = "ID"
                                                                Dim dimenzija_cijevi_mm As String = "0"
                                                                If visinska_zona = "ID" Or visinska_zona = "OD" Then 'visinska zona
                                                                    visinska_zona_cijevi = visinska_zona
                                                                    dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                                Else
                                                                    visinska_zona_cijevi = "ID"
                                                                    dimenzija_cijevi_mm = "0"
                                                                End If
                                                                ' dimenzija_cijevi_m takes the scaled dimension of a line
                                                                ' whose end matches, for the labels below.

                                                                If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y - visina_novog_unosa - dimenzija_cijevi_mm * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    ' Example: marker at 2004.00, visina_novog_unosa
                                                                    ' 0.10 and D "400"; the end is expected at 2003.50
                                                                    ' and moves to 2003.75 − 0.50 = 2003.25.
                                                                    dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001 'IZRACUN
                                                                    acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo - visina_novog_unosa - dimenzija_cijevi_mm * 0.001, 0)
                                                                End If

                                                            End If
                                                            ' DLC ends at the marker follow it to novo, and a
                                                            ' new gradient is computed.
                                                            If naziv_objekta_OM_Y_POS = "DLC" Then
                                                                Dim visinska_zona_cijevi As String = "ID"
                                                                Dim dimenzija_cijevi_mm As String = "0"
                                                                If visinska_zona = "ID" Or visinska_zona = "OD" Then 'visinska zona
                                                                    visinska_zona_cijevi = visinska_zona
                                                                    dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                                Else
                                                                    visinska_zona_cijevi = "ID"
                                                                    dimenzija_cijevi_mm = "0"
                                                                End If
                                                                If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001 'IZRACUN
                                                                    acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo, 0)

                                                                    ' Run from the start to the marker, scaled by the
                                                                    ' multiplier in force for this name.
                                                                    Dim PadCijevi As Double = Math.Abs((acBlkRef12w.Position.X - acBlkRef12w_LINE_KN.StartPoint.X) * podaci_mjerila_cijevi)
                                                                    'ispraviti za split-ove:
                                                                    Dim nagib As String = Math.Round(100 * ((novo - acBlkRef12w_LINE_KN.StartPoint.Y) / PadCijevi), 2)

                                                                    ' Example: start (1980, 2004.25), marker X 2000 and
                                                                    ' multiplier 2 give a run of 40, so 100 × (2003.75 −
                                                                    ' 2004.25) / 40 = −1.25.
                                                                    vrati_pad_micanje_kota = nagib
                                                                    pad_izracunat = True

                                                                    ' The same two calls as in the single-name path,
                                                                    ' with this marker's layer.
                                                                    promjeni_podatke_CIJEVI(oib_objekta_OM_Y_POS, vrati_pad_micanje_kota, acBlkRef12w.Layer)
                                                                    promjeni_podatke_tekst_CIJEVI(oib_objekta_OM_Y_POS, vrati_pad_micanje_kota, acBlkRef12w.Layer & "_T_CIJEVI")

                                                                End If

                                                            End If
                                                            ' Example for DLC1: D "100", marker at 2004.00 and
                                                            ' novo 2003.75; an end at 2003.90 moves to 2003.65.
                                                            If naziv_objekta_OM_Y_POS = "DLC1" Then
                                                                Dim visinska_zona_cijevi As String = "ID"
                                                                Dim dimenzija_cijevi_mm As String = "0"
                                                                If visinska_zona = "ID" Or visinska_zona = "OD" Then 'visinska zona
                                                                    visinska_zona_cijevi = visinska_zona
                                                                    dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                                Else
                                                                    visinska_zona_cijevi = "ID"
                                                                    dimenzija_cijevi_mm = "0"
                                                                End If
                                                                If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y - dimenzija_cijevi_mm * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001 'IZRACUN
                                                                    acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo - dimenzija_cijevi_mm * 0.001, 0)
                                                                End If

                                                            End If
                                                            ' GLC ends are matched at either of the two heights
                                                            ' above the marker, as in the single-name path.
                                                            If naziv_objekta_OM_Y_POS = "GLC" Then
                                                                Dim visinska_zona_cijevi As String = "ID"
                                                                Dim dimenzija_cijevi_mm As String = "0"
                                                                If visinska_zona = "ID" Or visinska_zona = "OD" Then 'visinska zona
                                                                    visinska_zona_cijevi = visinska_zona
                                                                    dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                                Else
                                                                    visinska_zona_cijevi = "ID"
                                                                    dimenzija_cijevi_mm = "0"
                                                                End If

                                                                'ispitati ili na desnoj ili na lijevoj strani:
                                                                If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + sifra_elementa_OM_Y_POS * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Or Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + (sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001 * 2), 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    ' Example: item 3 "200", D "150" and novo 2003.75;
                                                                    ' an ID end goes to 2003.95 and an OD end to 2003.95
                                                                    ' − 0.30 = 2003.65.
                                                                    dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001 'IZRACUN

                                                                    If visinska_zona_cijevi = "ID" Then
                                                                        acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo + sifra_elementa_OM_Y_POS * 0.001, 0)
                                                                    End If
                                                                    If visinska_zona_cijevi = "OD" Then
                                                                        acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo + (sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001 * 2), 0)
                                                                    End If

                                                                End If

                                                            End If

                                                            ' GLC1 ends are matched at item 3 plus or minus D,
                                                            ' both scaled by 0.001.
                                                            If naziv_objekta_OM_Y_POS = "GLC1" Then
                                                                Dim visinska_zona_cijevi As String = "ID"
                                                                Dim dimenzija_cijevi_mm As String = "0"
                                                                If visinska_zona = "ID" Or visinska_zona = "OD" Then 'visinska zona
                                                                    visinska_zona_cijevi = visinska_zona
                                                                    dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                                Else
                                                                    visinska_zona_cijevi = "ID"
                                                                    dimenzija_cijevi_mm = "0"
                                                                End If
                                                                'ispitati ili na desnoj ili na lijevoj strani:
                                                                If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + sifra_elementa_OM_Y_POS * 0.001 + dimenzija_cijevi_mm * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Or Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + (sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001), 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    ' Example: item 3 "200", D "150" and novo 2003.75;
                                                                    ' an ID end goes to 2004.10 and an OD end to
                                                                    ' 2003.80.
                                                                    dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001 'IZRACUN
                                                                    If visinska_zona_cijevi = "ID" Then
                                                                        acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo + sifra_elementa_OM_Y_POS * 0.001 + dimenzija_cijevi_mm * 0.001, 0)
                                                                    End If
                                                                    If visinska_zona_cijevi = "OD" Then
                                                                        acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo + (sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001), 0)
                                                                    End If
                                                                End If

                                                            End If

                                                        Next
                                                    End If

                                                    'pocetak - za text:

                                                    Dim objectIdNames_TEXT_KN As New ObjectIdCollection()

                                                    ' Text pass for this name's KN case.
                                                    Dim values_TEXT_KN(1) As TypedValue
                                                    values_TEXT_KN.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                                                    values_TEXT_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                    Dim filtarrt_TEXT_KN As SelectionFilter = New SelectionFilter(values_TEXT_KN)
                                                    Dim docEdpw_TEXT_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                    Dim acSSPromptg_TEXT_KN As PromptSelectionResult = docEdpw_TEXT_KN.SelectAll(filtarrt_TEXT_KN)
                                                    If acSSPromptg_TEXT_KN.Status = PromptStatus.OK Then

                                                        Dim selSetw_TEXT_KN As SelectionSet = acSSPromptg_TEXT_KN.Value
                                                        objectIdNames_TEXT_KN = New ObjectIdCollection(selSetw_TEXT_KN.GetObjectIds)
                                                        For Each var_TEXT_KN As Object In objectIdNames_TEXT_KN

                                                            ' Opened for write because TextString may be
                                                            ' replaced.
                                                            Dim acEnt1w_TEXT_KN As Entity = acTrans22.GetObject(var_TEXT_KN, OpenMode.ForWrite)
                                                            Dim acBlkRef12w_TEXT_KN As DBText = acEnt1w_TEXT_KN
                                                            'dohvacanje XDATA-e:
                                                            Dim i As Integer = 0
                                                            Dim rb1w_TEXT_KN As ResultBuffer = acEnt1w_TEXT_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                            If rb1w_TEXT_KN Is Nothing Then
                                                                acTrans22.Dispose()
                                                                Return False
                                                            End If
                                                            For Each tv_TEXT_KN As TypedValue In rb1w_TEXT_KN
                                                                If i = 1 Then
                                                                    oib_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 2 Then
                                                                    naziv_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 3 Then
                                                                    sifra_elementa_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 4 Then
                                                                    visinska_zona = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 5 Then
                                                                    dimenzija_cijevi_D = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 6 Then
                                                                    lejer_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If

                                                                i = i + 1
                                                            Next

                                                            ' Swapped so that item 1 compares with naziv_objekta
                                                            ' in the same form.
                                                            pom = 0.6
                                                            If Mid(pom.ToString(), 2, 1) = "." Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                                visinska_zona = visinska_zona.Replace(",", ".")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                            End If

                                                            If Mid(pom.ToString(), 2, 1) = "," Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                                visinska_zona = visinska_zona.Replace(".", ",")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                            End If


                                                            ' TKN shows pozicija: 98.75 is written as "98.75".
                                                            If naziv_objekta_OM_Y_POS = "TKN" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                                acBlkRef12w_TEXT_KN.TextString = pozicija
                                                                acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                            End If
                                                            ' TDIL labels get KT.Y − novo + visina_novog_unosa +
                                                            ' dimenzija_cijevi_m.
                                                            If naziv_objekta_OM_Y_POS = "TDIL" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                                ' Example: ESSO_KT at 2007.00, novo 2003.75,
                                                                ' visina_novog_unosa 0.10 and dimension 0.40 give
                                                                ' 3.25 + 0.50 = 3.75.
                                                                acBlkRef12w_TEXT_KN.TextString = pocetna_tocka_tekst.Y - pozicija_bloka.Y + visinska_razlika - (novo - pozicija_bloka.Y + visinska_razlika) + visina_novog_unosa + dimenzija_cijevi_m
                                                                acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                            End If

                                                            ' KTDIL labels get pozicija − visina_novog_unosa −
                                                            ' dimenzija_cijevi_m.
                                                            If naziv_objekta_OM_Y_POS = "KTDIL" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                                ' odredjivanje razlike u slucaj promjene pozicije po var ReivzijskiOkvir:

                                                                acBlkRef12w_TEXT_KN.TextString = pozicija - visina_novog_unosa - dimenzija_cijevi_m
                                                                ' Example: 98.75 − 0.10 − 0.40 = 98.25.
                                                                acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                            End If
                                                            ' PC labels get the slope stored in
                                                            ' vrati_pad_micanje_kota, and only when a DLC line
                                                            ' of this marker set it.
                                                            If naziv_objekta_OM_Y_POS = "PC" And naziv_objekta = oib_objekta_OM_Y_POS And pad_izracunat Then
                                                                ' A gradient of "-1.25" from this marker's DLC line
                                                                ' is written as "-1.25".
                                                                acBlkRef12w_TEXT_KN.TextString = vrati_pad_micanje_kota
                                                                acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                            End If
                                                        Next
                                                        Dim nova_kota_tekst As String = (novo - pozicija_bloka.Y + visinska_razlika)
                                                        nova_kota_tekst = Format(CDbl(nova_kota_tekst), "0.00")

                                                    End If

                                                    'kraj - za text:

                                                    acBlkRef12w.Position = New Point3d(acBlkRef12w.Position.X, novo, 0)

                                                End If

                                                ' KD case for this name: LLS and DLS starts beside
                                                ' the marker, then TDI labels, then the marker
                                                ' itself.
                                                If podatak_micanje_kota = "KD" Then

                                                    Dim objectIdNames_LINE_KN As New ObjectIdCollection()

                                                    Dim values_LINE_KN(1) As TypedValue
                                                    ' All LINE entities with the marker's _P regapp.
                                                    values_LINE_KN.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                                                    values_LINE_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                    Dim filtarrt_LINE_KN As SelectionFilter = New SelectionFilter(values_LINE_KN)
                                                    Dim docEdpw_LINE_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                    Dim acSSPromptg_LINE_KN As PromptSelectionResult = docEdpw_LINE_KN.SelectAll(filtarrt_LINE_KN)
                                                    If acSSPromptg_LINE_KN.Status = PromptStatus.OK Then

                                                        Dim selSetw_LINE_KN As SelectionSet = acSSPromptg_LINE_KN.Value
                                                        objectIdNames_LINE_KN = New ObjectIdCollection(selSetw_LINE_KN.GetObjectIds)
                                                        For Each var_LINE_KN As Object In objectIdNames_LINE_KN
                                                            ' Opened for write because a start point may be
                                                            ' reassigned.
                                                            Dim acEnt1w_LINE_KN As Entity = acTrans22.GetObject(var_LINE_KN, OpenMode.ForWrite)
                                                            Dim acBlkRef12w_LINE_KN As Line = acEnt1w_LINE_KN

                                                            'dohvacanje XDATA-e:
                                                            Dim i_KN As Integer = 0
                                                            Dim rb1w_KN As ResultBuffer = acEnt1w_LINE_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                            If rb1w_KN Is Nothing Then
                                                                acTrans22.Dispose()
                                                                Return False
                                                            End If
                                                            For Each tv_KN As TypedValue In rb1w_KN
                                                                If i_KN = 1 Then
                                                                    oib_objekta_OM_Y_POS = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 2 Then
                                                                    naziv_objekta_OM_Y_POS = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 3 Then
                                                                    sifra_elementa_OM_Y_POS = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 4 Then
                                                                    visinska_zona = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 5 Then
                                                                    dimenzija_cijevi_D = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 6 Then
                                                                    lejer_OM_Y_POS = tv_KN.Value.ToString()
                                                                End If
                                                                i_KN = i_KN + 1
                                                            Next

                                                            ' The same swap; only item 2 is tested afterwards in
                                                            ' this case.
                                                            pom = 0.6
                                                            If Mid(pom.ToString(), 2, 1) = "." Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                                visinska_zona = visinska_zona.Replace(",", ".")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                            End If

                                                            If Mid(pom.ToString(), 2, 1) = "," Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                                visinska_zona = visinska_zona.Replace(".", ",")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                            End If
                                                            'pocetak - za ODVOD:
                                                            If naziv_objekta_OM_Y_POS = "LLS" Then
                                                                ' Example: with the marker at (800.00, 2004.00) and
                                                                ' novo 2003.75, a start at (799.90, 2004.00) moves
                                                                ' to (799.90, 2003.75).
                                                                If Math.Round(acBlkRef12w_LINE_KN.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KN.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X - 0.1, 2) Then
                                                                    acBlkRef12w_LINE_KN.StartPoint = New Point3d(acBlkRef12w.Position.X - 0.1, novo, 0)
                                                                End If
                                                            End If

                                                            If naziv_objekta_OM_Y_POS = "DLS" Then
                                                                ' Mirror case: (800.10, 2004.00) moves to (800.10,
                                                                ' 2003.75).
                                                                If Math.Round(acBlkRef12w_LINE_KN.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KN.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X + 0.1, 2) Then
                                                                    acBlkRef12w_LINE_KN.StartPoint = New Point3d(acBlkRef12w.Position.X + 0.1, novo, 0)
                                                                End If
                                                            End If

                                                        Next
                                                    End If

                                                    'pocetak - za text:

                                                    Dim objectIdNames_TEXT_KN As New ObjectIdCollection()

                                                    ' Text pass for this name's KD case.
                                                    Dim values_TEXT_KN(1) As TypedValue
                                                    values_TEXT_KN.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                                                    values_TEXT_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                    Dim filtarrt_TEXT_KN As SelectionFilter = New SelectionFilter(values_TEXT_KN)
                                                    Dim docEdpw_TEXT_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                    Dim acSSPromptg_TEXT_KN As PromptSelectionResult = docEdpw_TEXT_KN.SelectAll(filtarrt_TEXT_KN)
                                                    If acSSPromptg_TEXT_KN.Status = PromptStatus.OK Then

                                                        Dim selSetw_TEXT_KN As SelectionSet = acSSPromptg_TEXT_KN.Value
                                                        objectIdNames_TEXT_KN = New ObjectIdCollection(selSetw_TEXT_KN.GetObjectIds)
                                                        For Each var_TEXT_KN As Object In objectIdNames_TEXT_KN

                                                            Dim acEnt1w_TEXT_KN As Entity = acTrans22.GetObject(var_TEXT_KN, OpenMode.ForWrite)
                                                            Dim acBlkRef12w_TEXT_KN As DBText = acEnt1w_TEXT_KN
                                                            'dohvacanje XDATA-e:
                                                            Dim i As Integer = 0
                                                            Dim rb1w_TEXT_KN As ResultBuffer = acEnt1w_TEXT_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                            If rb1w_TEXT_KN Is Nothing Then
                                                                acTrans22.Dispose()
                                                                Return False
                                                            End If
                                                            For Each tv_TEXT_KN As TypedValue In rb1w_TEXT_KN
                                                                If i = 1 Then
                                                                    oib_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 2 Then
                                                                    naziv_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 3 Then
                                                                    sifra_elementa_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 4 Then
                                                                    visinska_zona = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 5 Then
                                                                    dimenzija_cijevi_D = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 6 Then
                                                                    lejer_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If

                                                                i = i + 1
                                                            Next

                                                            pom = 0.6
                                                            If Mid(pom.ToString(), 2, 1) = "." Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                                visinska_zona = visinska_zona.Replace(",", ".")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                            End If

                                                            If Mid(pom.ToString(), 2, 1) = "," Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                                visinska_zona = visinska_zona.Replace(".", ",")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                            End If


                                                            ' Example: ESSO_KT at 2007.00 and novo 2003.75 give
                                                            ' 3.25.
                                                            If naziv_objekta_OM_Y_POS = "TDI" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                                acBlkRef12w_TEXT_KN.TextString = pocetna_tocka_tekst.Y - pozicija_bloka.Y + visinska_razlika - (novo - pozicija_bloka.Y + visinska_razlika)
                                                                acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                            End If

                                                        Next
                                                        Dim nova_kota_tekst As String = (novo - pozicija_bloka.Y + visinska_razlika)
                                                        nova_kota_tekst = Format(CDbl(nova_kota_tekst), "0.00")

                                                    End If

                                                    'kraj - za text:
                                                    acBlkRef12w.Position = New Point3d(acBlkRef12w.Position.X, novo, 0)

                                                End If

                                                ' KU case for this name, with matching and moving by
                                                ' start point.
                                                If podatak_micanje_kota = "KU" Then

                                                    Dim objectIdNames_LINE_KU As New ObjectIdCollection()

                                                    Dim values_LINE_KU(1) As TypedValue
                                                    ' All LINE entities with the marker's _P regapp.
                                                    values_LINE_KU.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                                                    values_LINE_KU.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                    Dim filtarrt_LINE_KU As SelectionFilter = New SelectionFilter(values_LINE_KU)
                                                    Dim docEdpw_LINE_KU As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                    Dim acSSPromptg_LINE_KU As PromptSelectionResult = docEdpw_LINE_KU.SelectAll(filtarrt_LINE_KU)
                                                    If acSSPromptg_LINE_KU.Status = PromptStatus.OK Then

                                                        Dim selSetw_LINE_KU As SelectionSet = acSSPromptg_LINE_KU.Value
                                                        objectIdNames_LINE_KU = New ObjectIdCollection(selSetw_LINE_KU.GetObjectIds)
                                                        For Each var_LINE_KU As Object In objectIdNames_LINE_KU
                                                            ' Opened for write because a start point may be
                                                            ' reassigned.
                                                            Dim acEnt1w_LINE_KU As Entity = acTrans22.GetObject(var_LINE_KU, OpenMode.ForWrite)
                                                            Dim acBlkRef12w_LINE_KU As Line = acEnt1w_LINE_KU
                                                            'dohvacanje XDATA-e:
                                                            Dim i_KU As Integer = 0
                                                            Dim rb1w_KU As ResultBuffer = acEnt1w_LINE_KU.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                            If rb1w_KU Is Nothing Then
                                                                acTrans22.Dispose()
                                                                Return False
                                                            End If
                                                            For Each tv_KU As TypedValue In rb1w_KU
                                                                If i_KU = 1 Then
                                                                    oib_objekta_OM_Y_POS = tv_KU.Value.ToString()
                                                                End If
                                                                If i_KU = 2 Then
                                                                    naziv_objekta_OM_Y_POS = tv_KU.Value.ToString()
                                                                End If
                                                                If i_KU = 3 Then
                                                                    sifra_elementa_OM_Y_POS = tv_KU.Value.ToString()
                                                                End If
                                                                If i_KU = 4 Then
                                                                    visinska_zona = tv_KU.Value.ToString()
                                                                End If
                                                                If i_KU = 5 Then
                                                                    dimenzija_cijevi_D = tv_KU.Value.ToString()
                                                                End If
                                                                If i_KU = 6 Then
                                                                    lejer_OM_Y_POS = tv_KU.Value.ToString()
                                                                End If
                                                                i_KU = i_KU + 1
                                                            Next

                                                            ' The swap prepares items 3 and 5 for the
                                                            ' multiplications below.
                                                            pom = 0.6
                                                            If Mid(pom.ToString(), 2, 1) = "." Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                                visinska_zona = visinska_zona.Replace(",", ".")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                            End If

                                                            If Mid(pom.ToString(), 2, 1) = "," Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                                visinska_zona = visinska_zona.Replace(".", ",")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                            End If
                                                            'pocetak - za ODVOD:
                                                            If naziv_objekta_OM_Y_POS = "DEBS" Then
                                                                ' DEBS starts below the marker keep their gap after
                                                                ' the move.
                                                                Dim visinska_zona_cijevi As String = "ID"
                                                                Dim dimenzija_cijevi_mm As String = "0"
                                                                If visinska_zona = "ID" Or visinska_zona = "OD" Then
                                                                    visinska_zona_cijevi = visinska_zona
                                                                    dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                                Else
                                                                    visinska_zona_cijevi = "ID"
                                                                    dimenzija_cijevi_mm = "0"
                                                                End If
                                                                ' dimenzija_cijevi_m is set only by a tagged line whose start
                                                                ' matches, and the labels use that value.

                                                                If Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y - visina_novog_unosa - dimenzija_cijevi_mm * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    ' Example: marker at 2004.00, visina_novog_unosa
                                                                    ' 0.10 and D "400"; a start at 2003.50 moves to
                                                                    ' 2003.25.
                                                                    dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001
                                                                    acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo - visina_novog_unosa - dimenzija_cijevi_mm * 0.001, 0)
                                                                End If
                                                            End If

                                                            'krajnja tocka:
                                                            If naziv_objekta_OM_Y_POS = "DLC" Then
                                                                ' DLC starts at the marker follow it to novo, and
                                                                ' the gradient toward the fixed end is recomputed.
                                                                Dim visinska_zona_cijevi As String = "ID"
                                                                Dim dimenzija_cijevi_mm As String = "0"
                                                                If visinska_zona = "ID" Or visinska_zona = "OD" Then
                                                                    visinska_zona_cijevi = visinska_zona
                                                                    dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                                Else
                                                                    visinska_zona_cijevi = "ID"
                                                                    dimenzija_cijevi_mm = "0"
                                                                End If

                                                                If Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001

                                                                    acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo, 0)
                                                                    ' Run from the marker to the fixed end, times the
                                                                    ' multiplier for this name.
                                                                    Dim PadCijevi As Double = Math.Abs((acBlkRef12w.Position.X - acBlkRef12w_LINE_KU.EndPoint.X) * podaci_mjerila_cijevi)
                                                                    'ispraviti za split-ove:
                                                                    Dim nagib As String = Math.Round(100 * ((acBlkRef12w_LINE_KU.EndPoint.Y - novo) / PadCijevi), 2)
                                                                    ' Example: end (2020, 2003.25), marker X 2000 and
                                                                    ' multiplier 2 give a run of 40; 100 × (2003.25 −
                                                                    ' 2003.75) / 40 = −1.25.
                                                                    vrati_pad_micanje_kota = nagib
                                                                    pad_izracunat = True

                                                                    ' The same two calls, with item 1 of this line and
                                                                    ' this marker's layer.
                                                                    promjeni_podatke_CIJEVI(oib_objekta_OM_Y_POS, vrati_pad_micanje_kota, acBlkRef12w.Layer)
                                                                    promjeni_podatke_tekst_CIJEVI(oib_objekta_OM_Y_POS, vrati_pad_micanje_kota, acBlkRef12w.Layer & "_T_CIJEVI")
                                                                End If
                                                            End If
                                                            ' DLC1 starts sit D × 0.001 below the marker and
                                                            ' keep that gap.
                                                            If naziv_objekta_OM_Y_POS = "DLC1" Then
                                                                Dim visinska_zona_cijevi As String = "ID"
                                                                Dim dimenzija_cijevi_mm As String = "0"
                                                                If visinska_zona = "ID" Or visinska_zona = "OD" Then
                                                                    visinska_zona_cijevi = visinska_zona
                                                                    dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                                Else
                                                                    visinska_zona_cijevi = "ID"
                                                                    dimenzija_cijevi_mm = "0"
                                                                End If

                                                                If Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y - dimenzija_cijevi_mm * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001
                                                                    acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo - dimenzija_cijevi_mm * 0.001, 0)
                                                                End If
                                                            End If

                                                            'odvodni krak 1:
                                                            If naziv_objekta_OM_Y_POS = "GLC" Then
                                                                ' GLC starts are matched at either of the two
                                                                ' heights above the marker.
                                                                Dim visinska_zona_cijevi As String = "ID"
                                                                Dim dimenzija_cijevi_mm As String = "0"

                                                                If visinska_zona = "ID" Or visinska_zona = "OD" Then
                                                                    visinska_zona_cijevi = visinska_zona
                                                                    dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                                Else
                                                                    visinska_zona_cijevi = "ID"
                                                                    dimenzija_cijevi_mm = "0"
                                                                End If

                                                                ' Item 3 must be numeric here, since it is
                                                                ' multiplied by 0.001 through an implicit
                                                                ' conversion.
                                                                'ispitati ili na desnoj ili na lijevoj strani:
                                                                If Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001 * 2, 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Or Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + sifra_elementa_OM_Y_POS * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    ' Example: item 3 "200", D "150" and marker at
                                                                    ' 2004.00; starts at 2003.90 and at 2004.20 both
                                                                    ' match. An ID start moves to novo + 0.20 and an OD
                                                                    ' start to novo − 0.10.
                                                                    dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001
                                                                    If visinska_zona_cijevi = "ID" Then
                                                                        acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo + sifra_elementa_OM_Y_POS * 0.001, 0)
                                                                    End If
                                                                    If visinska_zona_cijevi = "OD" Then
                                                                        acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo + sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001 * 2, 0)
                                                                    End If
                                                                End If
                                                            End If

                                                            ' GLC1 starts are matched at item 3 plus or minus D
                                                            ' above the marker.
                                                            If naziv_objekta_OM_Y_POS = "GLC1" Then
                                                                Dim visinska_zona_cijevi As String = "ID"
                                                                Dim dimenzija_cijevi_mm As String = "0"
                                                                If visinska_zona = "ID" Or visinska_zona = "OD" Then
                                                                    visinska_zona_cijevi = visinska_zona
                                                                    dimenzija_cijevi_mm = dimenzija_cijevi_D
                                                                Else
                                                                    visinska_zona_cijevi = "ID"
                                                                    dimenzija_cijevi_mm = "0"
                                                                End If
                                                                'ispitati ili na desnoj ili na lijevoj strani:
                                                                If Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + (sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001), 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Or Math.Round(acBlkRef12w_LINE_KU.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y + sifra_elementa_OM_Y_POS * 0.001 + dimenzija_cijevi_mm * 0.001, 2) And Math.Round(acBlkRef12w_LINE_KU.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    ' Example: item 3 "200", D "150" and marker at
                                                                    ' 2004.00; starts at 2004.05 and at 2004.35 both
                                                                    ' match. An ID start moves to novo + 0.35 and an OD
                                                                    ' start to novo + 0.05.
                                                                    dimenzija_cijevi_m = dimenzija_cijevi_mm * 0.001
                                                                    If visinska_zona_cijevi = "ID" Then
                                                                        acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo + (sifra_elementa_OM_Y_POS * 0.001 + dimenzija_cijevi_mm * 0.001), 0)
                                                                    End If
                                                                    If visinska_zona_cijevi = "OD" Then
                                                                        acBlkRef12w_LINE_KU.StartPoint = New Point3d(acBlkRef12w.Position.X, novo + (sifra_elementa_OM_Y_POS * 0.001 - dimenzija_cijevi_mm * 0.001), 0)
                                                                    End If
                                                                End If
                                                            End If

                                                        Next
                                                    End If

                                                    'pocetak - za text:

                                                    Dim objectIdNames_TEXT_KN As New ObjectIdCollection()

                                                    ' Text pass for this name's KU case.
                                                    Dim values_TEXT_KN(1) As TypedValue
                                                    values_TEXT_KN.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                                                    values_TEXT_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                    Dim filtarrt_TEXT_KN As SelectionFilter = New SelectionFilter(values_TEXT_KN)
                                                    Dim docEdpw_TEXT_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                    Dim acSSPromptg_TEXT_KN As PromptSelectionResult = docEdpw_TEXT_KN.SelectAll(filtarrt_TEXT_KN)
                                                    If acSSPromptg_TEXT_KN.Status = PromptStatus.OK Then

                                                        Dim selSetw_TEXT_KN As SelectionSet = acSSPromptg_TEXT_KN.Value
                                                        objectIdNames_TEXT_KN = New ObjectIdCollection(selSetw_TEXT_KN.GetObjectIds)
                                                        For Each var_TEXT_KN As Object In objectIdNames_TEXT_KN

                                                            ' Opened for write because TextString may be
                                                            ' replaced.
                                                            Dim acEnt1w_TEXT_KN As Entity = acTrans22.GetObject(var_TEXT_KN, OpenMode.ForWrite)
                                                            Dim acBlkRef12w_TEXT_KN As DBText = acEnt1w_TEXT_KN
                                                            'dohvacanje XDATA-e:
                                                            Dim i As Integer = 0
                                                            Dim rb1w_TEXT_KN As ResultBuffer = acEnt1w_TEXT_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                            If rb1w_TEXT_KN Is Nothing Then
                                                                acTrans22.Dispose()
                                                                Return False
                                                            End If
                                                            For Each tv_TEXT_KN As TypedValue In rb1w_TEXT_KN
                                                                If i = 1 Then
                                                                    oib_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 2 Then
                                                                    naziv_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 3 Then
                                                                    sifra_elementa_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 4 Then
                                                                    visinska_zona = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 5 Then
                                                                    dimenzija_cijevi_D = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 6 Then
                                                                    lejer_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If

                                                                i = i + 1
                                                            Next

                                                            ' Swapped so that items 1 and 3 compare with
                                                            ' naziv_objekta in the same form.
                                                            pom = 0.6
                                                            If Mid(pom.ToString(), 2, 1) = "." Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                                visinska_zona = visinska_zona.Replace(",", ".")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                            End If

                                                            If Mid(pom.ToString(), 2, 1) = "," Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                                visinska_zona = visinska_zona.Replace(".", ",")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                            End If
                                                            ' TKU shows pozicija with two decimals.
                                                            If naziv_objekta_OM_Y_POS = "TKU" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                                acBlkRef12w_TEXT_KN.TextString = pozicija
                                                                acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                            End If

                                                            ' TDID is computed like TDIL: KT.Y − novo +
                                                            ' visina_novog_unosa + dimenzija_cijevi_m.
                                                            If naziv_objekta_OM_Y_POS = "TDID" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                                ' Example: ESSO_KT at 2007.00, novo 2003.75,
                                                                ' visina_novog_unosa 0.10 and dimension 0.40 give
                                                                ' 3.75.
                                                                acBlkRef12w_TEXT_KN.TextString = pocetna_tocka_tekst.Y - pozicija_bloka.Y + visinska_razlika - (novo - pozicija_bloka.Y + visinska_razlika) + visina_novog_unosa + dimenzija_cijevi_m
                                                                acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                            End If
                                                            ' KTDID is pozicija − visina_novog_unosa − dimenzija_cijevi_m.
                                                            If naziv_objekta_OM_Y_POS = "KTDID" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                                ' Example: 98.75 − 0.10 − 0.40 = 98.25.
                                                                acBlkRef12w_TEXT_KN.TextString = pozicija - visina_novog_unosa - dimenzija_cijevi_m
                                                                acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                            End If

                                                            ' In the KU case the PC label is tied by item 3; a
                                                            ' gradient of "-1.25" is written as "-1.25".
                                                            If naziv_objekta_OM_Y_POS = "PC" And naziv_objekta = sifra_elementa_OM_Y_POS And pad_izracunat Then
                                                                acBlkRef12w_TEXT_KN.TextString = vrati_pad_micanje_kota
                                                                acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                            End If

                                                        Next
                                                        Dim nova_kota_tekst As String = (novo - pozicija_bloka.Y + visinska_razlika)
                                                        nova_kota_tekst = Format(CDbl(nova_kota_tekst), "0.00")

                                                    End If
                                                    'kraj - za text:

                                                    acBlkRef12w.Position = New Point3d(acBlkRef12w.Position.X, novo, 0)

                                                End If


                                                'pocetak - pozicija za micanje tocke:

                                                If podatak_micanje_kota = "KT" Then

                                                    ' KT case for this name: LLS, DLS, SLS, TER and TERP
                                                    ' line ends, then the TKT, TDI and TDID labels, then
                                                    ' the marker.
                                                    Dim objectIdNames_LINE_KN As New ObjectIdCollection()

                                                    Dim values_LINE_KN(1) As TypedValue
                                                    ' All LINE entities with the marker's _P regapp.
                                                    values_LINE_KN.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                                                    values_LINE_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)

                                                    Dim filtarrt_LINE_KN As SelectionFilter = New SelectionFilter(values_LINE_KN)
                                                    Dim docEdpw_LINE_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                    Dim acSSPromptg_LINE_KN As PromptSelectionResult = docEdpw_LINE_KN.SelectAll(filtarrt_LINE_KN)
                                                    If acSSPromptg_LINE_KN.Status = PromptStatus.OK Then

                                                        Dim selSetw_LINE_KN As SelectionSet = acSSPromptg_LINE_KN.Value
                                                        objectIdNames_LINE_KN = New ObjectIdCollection(selSetw_LINE_KN.GetObjectIds)
                                                        For Each var_LINE_KN As Object In objectIdNames_LINE_KN
                                                            ' Opened for write because either end may be
                                                            ' reassigned.
                                                            Dim acEnt1w_LINE_KN As Entity = acTrans22.GetObject(var_LINE_KN, OpenMode.ForWrite)
                                                            Dim acBlkRef12w_LINE_KN As Line = acEnt1w_LINE_KN

                                                            'dohvacanje XDATA-e:
                                                            Dim i_KN As Integer = 0
                                                            Dim rb1w_KN As ResultBuffer = acEnt1w_LINE_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                            If rb1w_KN Is Nothing Then
                                                                acTrans22.Dispose()
                                                                Return False
                                                            End If
                                                            For Each tv_KN As TypedValue In rb1w_KN
                                                                If i_KN = 1 Then
                                                                    oib_objekta_OM_Y_POS = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 2 Then
                                                                    naziv_objekta_OM_Y_POS = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 3 Then
                                                                    sifra_elementa_OM_Y_POS = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 4 Then
                                                                    visinska_zona = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 5 Then
                                                                    dimenzija_cijevi_D = tv_KN.Value.ToString()
                                                                End If
                                                                If i_KN = 6 Then
                                                                    lejer_OM_Y_POS = tv_KN.Value.ToString()
                                                                End If
                                                                i_KN = i_KN + 1
                                                            Next

                                                            ' The same swap; the tests below use only item 2 and
                                                            ' coordinates.
                                                            pom = 0.6
                                                            If Mid(pom.ToString(), 2, 1) = "." Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                                visinska_zona = visinska_zona.Replace(",", ".")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                            End If

                                                            If Mid(pom.ToString(), 2, 1) = "," Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                                visinska_zona = visinska_zona.Replace(".", ",")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                            End If
                                                            'pocetak - za DOVOD:
                                                            If naziv_objekta_OM_Y_POS = "LLS" Then
                                                                ' Example: with the marker at (800.00, 2004.00) and
                                                                ' novo 2003.75, an end at (799.90, 2003.85) moves to
                                                                ' (799.90, 2003.60).
                                                                If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y - 0.15, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X - 0.1, 2) Then
                                                                    acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X - 0.1, novo - 0.15, 0)
                                                                End If
                                                            End If

                                                            If naziv_objekta_OM_Y_POS = "DLS" Then
                                                                ' Mirror case at 0.1 to the right: (800.10, 2003.85)
                                                                ' moves to (800.10, 2003.60).
                                                                If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y - 0.15, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X + 0.1, 2) Then
                                                                    acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X + 0.1, novo - 0.15, 0)
                                                                End If
                                                            End If

                                                            'pocetak - za ODVOD:
                                                            If naziv_objekta_OM_Y_POS = "SLS" Then
                                                                ' SLS ends lying exactly on the marker follow it to
                                                                ' novo.
                                                                If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo, 0)
                                                                End If
                                                            End If

                                                            If naziv_objekta_OM_Y_POS = "TER" Then
                                                                ' Each TER end on the marker is moved separately.
                                                                If Math.Round(acBlkRef12w_LINE_KN.StartPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KN.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    acBlkRef12w_LINE_KN.StartPoint = New Point3d(acBlkRef12w.Position.X, novo, 0)
                                                                End If
                                                                If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) = Math.Round(acBlkRef12w.Position.Y, 2) And Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                    acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, novo, 0)
                                                                End If
                                                            End If
                                                            If naziv_objekta_OM_Y_POS = "TERP" Then

                                                                ' Example: marker at 2004.00 and razlika 2003.10; a
                                                                ' start at 2010.50 lies inside the window and moves
                                                                ' to 2003.10, while one at 1996.80 is not above
                                                                ' 1997.00 and stays.
                                                                If Math.Round(acBlkRef12w_LINE_KN.StartPoint.Y, 2) < Math.Round(acBlkRef12w.Position.Y, 2) + 7 And Math.Round(acBlkRef12w_LINE_KN.StartPoint.Y, 2) > Math.Round(acBlkRef12w.Position.Y, 2) - 7 Then

                                                                    If Math.Round(acBlkRef12w_LINE_KN.StartPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                        acBlkRef12w_LINE_KN.StartPoint = New Point3d(acBlkRef12w.Position.X, razlika, 0)
                                                                    End If
                                                                End If


                                                                ' The same window is applied to the end point
                                                                ' independently.
                                                                If Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) < Math.Round(acBlkRef12w.Position.Y, 2) + 7 And Math.Round(acBlkRef12w_LINE_KN.EndPoint.Y, 2) > Math.Round(acBlkRef12w.Position.Y, 2) - 7 Then

                                                                    If Math.Round(acBlkRef12w_LINE_KN.EndPoint.X, 2) = Math.Round(acBlkRef12w.Position.X, 2) Then
                                                                        acBlkRef12w_LINE_KN.EndPoint = New Point3d(acBlkRef12w.Position.X, razlika, 0)
                                                                    End If
                                                                End If
                                                            End If
                                                        Next
                                                    End If


                                                    'pocetak - za text:

                                                    Dim objectIdNames_TEXT_KN As New ObjectIdCollection()

                                                    ' Text pass for this name's KT case.
                                                    Dim values_TEXT_KN(1) As TypedValue
                                                    values_TEXT_KN.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                                                    values_TEXT_KN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, acBlkRef12w.Layer & "_P"), 1)
                                                    Dim filtarrt_TEXT_KN As SelectionFilter = New SelectionFilter(values_TEXT_KN)
                                                    Dim docEdpw_TEXT_KN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                    Dim acSSPromptg_TEXT_KN As PromptSelectionResult = docEdpw_TEXT_KN.SelectAll(filtarrt_TEXT_KN)
                                                    If acSSPromptg_TEXT_KN.Status = PromptStatus.OK Then

                                                        Dim selSetw_TEXT_KN As SelectionSet = acSSPromptg_TEXT_KN.Value
                                                        objectIdNames_TEXT_KN = New ObjectIdCollection(selSetw_TEXT_KN.GetObjectIds)
                                                        For Each var_TEXT_KN As Object In objectIdNames_TEXT_KN

                                                            ' Opened for write because TextString may be
                                                            ' replaced.
                                                            Dim acEnt1w_TEXT_KN As Entity = acTrans22.GetObject(var_TEXT_KN, OpenMode.ForWrite)
                                                            Dim acBlkRef12w_TEXT_KN As DBText = acEnt1w_TEXT_KN
                                                            'dohvacanje XDATA-e:
                                                            Dim i As Integer = 0
                                                            Dim rb1w_TEXT_KN As ResultBuffer = acEnt1w_TEXT_KN.GetXDataForApplication(acBlkRef12w.Layer & "_P")
                                                            If rb1w_TEXT_KN Is Nothing Then
                                                                acTrans22.Dispose()
                                                                Return False
                                                            End If
                                                            For Each tv_TEXT_KN As TypedValue In rb1w_TEXT_KN
                                                                If i = 1 Then
                                                                    oib_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 2 Then
                                                                    naziv_objekta_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 3 Then
                                                                    sifra_elementa_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 4 Then
                                                                    visinska_zona = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 5 Then
                                                                    dimenzija_cijevi_D = tv_TEXT_KN.Value.ToString()
                                                                End If
                                                                If i = 6 Then
                                                                    lejer_OM_Y_POS = tv_TEXT_KN.Value.ToString()
                                                                End If

                                                                i = i + 1
                                                            Next

                                                            ' Swapped so that item 1 compares with naziv_objekta
                                                            ' in the same form.
                                                            pom = 0.6
                                                            If Mid(pom.ToString(), 2, 1) = "." Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(",", ".")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(",", ".")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(",", ".")
                                                                visinska_zona = visinska_zona.Replace(",", ".")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(",", ".")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(",", ".")
                                                            End If

                                                            If Mid(pom.ToString(), 2, 1) = "," Then
                                                                oib_objekta_OM_Y_POS = oib_objekta_OM_Y_POS.Replace(".", ",")
                                                                naziv_objekta_OM_Y_POS = naziv_objekta_OM_Y_POS.Replace(".", ",")
                                                                sifra_elementa_OM_Y_POS = sifra_elementa_OM_Y_POS.Replace(".", ",")
                                                                visinska_zona = visinska_zona.Replace(".", ",")
                                                                dimenzija_cijevi_D = dimenzija_cijevi_D.Replace(".", ",")
                                                                lejer_OM_Y_POS = lejer_OM_Y_POS.Replace(".", ",")
                                                            End If


                                                            ' TKT shows pozicija with two decimals.
                                                            If naziv_objekta_OM_Y_POS = "TKT" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                                acBlkRef12w_TEXT_KN.TextString = pozicija
                                                                acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                            End If
                                                            If naziv_objekta_OM_Y_POS = "TDI" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                                ' Example: novo 2003.75 and ESSO_KD at 2003.40 give
                                                                ' 0.35.
                                                                acBlkRef12w_TEXT_KN.TextString = novo - pozicija_bloka.Y + visinska_razlika - (pocetna_tocka_kota_DOLAZNI.Y - pozicija_bloka.Y + visinska_razlika)
                                                                acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                            End If

                                                            ' Adjusted relative to its current text, as in the
                                                            ' single-name path.
                                                            If naziv_objekta_OM_Y_POS = "TDID" And naziv_objekta = oib_objekta_OM_Y_POS Then
                                                                Dim tekst_TDID As String = acBlkRef12w_TEXT_KN.TextString
                                                                If Mid(pom.ToString(), 2, 1) = "," Then
                                                                    tekst_TDID = tekst_TDID.Replace(".", ",")
                                                                End If
                                                                If Mid(pom.ToString(), 2, 1) = "." Then
                                                                    tekst_TDID = tekst_TDID.Replace(",", ".")
                                                                End If
                                                                ' Example: text "1.00" and Module1.KT_RAZLIKA 0.25
                                                                ' give "0.75"; each call subtracts once more.
                                                                acBlkRef12w_TEXT_KN.TextString = CDbl(tekst_TDID) - Module1.KT_RAZLIKA
                                                                acBlkRef12w_TEXT_KN.TextString = Format(CDbl(acBlkRef12w_TEXT_KN.TextString), "0.00")
                                                            End If

                                                        Next
                                                        Dim nova_kota_tekst As String = (novo - pozicija_bloka.Y + visinska_razlika)
                                                        nova_kota_tekst = Format(CDbl(nova_kota_tekst), "0.00")

                                                    End If
                                                    'kraj - za text
                                                    acBlkRef12w.Position = New Point3d(acBlkRef12w.Position.X, novo, 0)
                                                End If

                                            End If
                                        End If
                                    Next
                                End If
                                'kraj - pozicija za micanje tocke
                            Next
                        End If

                        ' Commits this name's edits before the next name starts its own
                        ' transaction.
                        acTrans22.Commit()
                        acTrans22.Dispose()
                    End Using
                Next

            End If
        End If
        ' Reached after all the work, or at once when the first pass accepted no REVIZIJSKO OKNO
        ' block; like every other exit, it returns False.
        Return False

    End Function

End Module
