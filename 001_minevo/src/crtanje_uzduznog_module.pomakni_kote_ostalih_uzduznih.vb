Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports System.Reflection
Partial Module crtanje_uzduznog_module
    ''' <summary>
    ''' This copies a new level of manhole oib_ob to every other longitudinal profile named in its
    ''' t_oib list. lej_stari is the layer of the profile the change came from, id picks the marker
    ''' block (KT, KN, KD or KU), and pozicija is the new level. It works on the active document. No
    ''' return type is declared, so the result is an Object.
    ''' </summary>
    Function pomakni_kote_ostalih_uzduznih(oib_ob As String, lej_stari As String, id As String, pozicija As Double)
        ' These string holders start as "0" and are filled by position from xdata buffers. The
        ' same variables are reused for every block the loop visits, so an item missing from a
        ' shorter buffer keeps the value the previous block left, not "0".
        Dim t_lin As String = "0"
        Dim naziv_oib As String = "0"
        ' Receives the Position of the ESSO_KT marker whose _P item 1 equals the name on the
        ' marker being moved. The TDI, TDIL and TDID labels and the promjeni_podatke_ro calls read
        ' its Y. If no KT marker qualifies on a profile, it keeps the value from an earlier
        ' profile or the Point3d default.
        Dim lej_ob_pozicija As Point3d
        ' Item 22 of the manhole's ESScad data, a list of channel names separated by ';'. It is
        ' copied to naziv_ob_tekst once a block proves to be a REVIZIJSKO OKNO named oib_ob, and
        ' that copy decides which profiles are visited.
        Dim t_oib As String = "0"
        ' Position of the qualifying ESSO_KD marker on the current profile. The KT branch reads it
        ' for its TDI label, so that label uses the KD level as it stood before the current marker
        ' moved.
        Dim lej_ob_pozicija_ostali As Point3d
        ' Position of the qualifying ESSO_KI marker on the current profile, gathered together with
        ' the other three marker positions on every marker pass.
        Dim lej_ob_pozicija_ki As Point3d
        ' Position of the qualifying ESSO_KU marker on the current profile, gathered on every
        ' marker pass.
        Dim lej_ob_pozicija_ku As Point3d
        ' slj1 to slj10 take ESScad items 11 to 20 in order and pass through the separator rewrite
        ' with the other fields.
        Dim slj1 As String = "0"
        Dim slj2 As String = "0"
        Dim slj3 As String = "0"
        Dim slj4 As String = "0"
        Dim slj5 As String = "0"
        Dim slj6 As String = "0"
        Dim slj7 As String = "0"
        Dim slj8 As String = "0"
        Dim slj9 As String = "0"
        Dim slj10 As String = "0"
        ' linija to vrsta_objekta take ESScad items 3 to 10. The marker pass reuses linija, grana,
        ' stacionaza and lijevo_dea for _P items 3 to 6, so after the first marker their
        ' first-pass values are gone.
        Dim linija As String = "0"
        Dim grana As String = "0"
        Dim stacionaza As String = "0"
        Dim lijevo_dea As String = "0"
        Dim desno_dea As String = "0"
        Dim kanal As String = "0"
        Dim tip_objekta As String = "0"
        Dim vrsta_objekta As String = "0"
        ' These four take items 1 to 4 of each line's or label's _P data. The line and label loops
        ' share them, so an entity with a shorter buffer inherits the values of the last entity
        ' read, which may be a line read before a label.
        Dim linija_mjere As String = "0"
        Dim vrsta_mjere As String = "0"
        Dim konektor_mjere As String = "0"
        Dim tip_mjere As String = "0"
        ' pomak_id is item 5 of a line's or label's _P data and is read as thousandths, since
        ' every use multiplies it by 0.001. pomak_id_tekst is item 6.
        Dim pomak_id As String = "0"
        Dim pomak_id_tekst As String = "0"
        ' Offset of the last line handled, in drawing units: pomak_id times 0.001, or 0 when that
        ' line's tip_mjere is neither ID nor OD. It stays 0 until a KN or KU line loop runs, and
        ' then carries over to later markers and profiles in the same call.
        Dim pomak_id_m As Double = 0
        ' This default holds until an origin block supplies item 3.
        Dim dubina_osi As Double = 0.1
        ' konektor_lijevo1 to konektor_desno4 take ESScad items 23 to 30 in order and pass through
        ' the separator rewrite.
        Dim konektor_lijevo1 As String = "0"
        Dim konektor_desno1 As String = "0"
        Dim konektor_lijevo2 As String = "0"
        Dim konektor_desno2 As String = "0"
        Dim konektor_lijevo3 As String = "0"
        Dim konektor_desno3 As String = "0"
        Dim konektor_lijevo4 As String = "0"
        Dim konektor_desno4 As String = "0"
        Dim text_visina As String = "0"
        Dim dubina_min As String = "0"
        ' These four are declared without a value. The assignments just below give them empty
        ' strings before any comparison reads them.
        Dim nazivoib_tekst As String
        Dim naziv_ob_visina As String
        Dim naziv_ob_linija As String
        Dim naziv_ob_tekst As String
        ' Slope in percent, written only by the DLC branches. It is passed to the two CIJEVI
        ' helpers and shown by the PC labels.
        Dim povrsina As Double
        ' jedinica starts at 1, so slopes use the raw horizontal run until an origin supplies item
        ' 2.
        Dim jedinica As Double = 1
        ' No statement in this function assigns it, so it keeps the Point3d default. In the TDI,
        ' TDIL and TDID label formulas its Y appears twice with opposite signs, so its value drops
        ' out of those labels.
        Dim lej_ob_pozicija_kote As Point3d

        ' Kind field. In the first pass it holds ESScad item 2 of each scanned block, which is
        ' tested against REVIZIJSKO OKNO. In the marker pass it holds _P item 2 of each marker,
        ' which selects the KN, KD, KU or KT branch.
        Dim naziv_oib_vrsta As String = "0"
        ' With these cleared, the REVIZIJSKO OKNO test after the first transaction fails unless a
        ' matching block was found in the scan.
        naziv_ob_visina = ""
        naziv_ob_tekst = ""
        naziv_ob_linija = ""
        nazivoib_tekst = ""
        ' This drops the first ten characters, the length of the ESS_KANAL_ prefix, and leaves the
        ' channel name of the profile the edit came from. Example: ESS_KANAL_K1 gives K1. That
        ' name is compared with each entry of the list below so the source profile is skipped. A
        ' lej_stari shorter than ten characters makes Right throw.
        nazivoib_tekst = Right(lej_stari, lej_stari.Length - 10)
        ' Everything this call reads or writes goes through the document that is active at this
        ' moment: its database for the transactions and its editor for the SelectAll searches.
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument


        ' The first transaction only reads ESScad data from blocks, to find the manhole and its
        ' list of profiles.
        Dim acCurDb As Database = acDoc.Database
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim ico As New ObjectIdCollection
            ' Eight filter entries, indices 0 to 7, all applied to each entity in the drawing.
            Dim atb(7) As TypedValue
            ' This selects every entity that is neither a Line nor a Text and carries xdata under
            ' both ESScad and the regapp named by oib_ob. Filter entries outside the not groups
            ' are ANDed.
            atb.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
            ' Each <not and not> pair wraps a single type test, so the pair excludes that entity
            ' type instead of requiring it.
            atb.SetValue(New TypedValue(DxfCode.Operator, "<not"), 1)
            atb.SetValue(New TypedValue(DxfCode.Start, "Line,"), 2)
            atb.SetValue(New TypedValue(DxfCode.Operator, "not>"), 3)
            atb.SetValue(New TypedValue(DxfCode.Operator, "<not"), 4)
            atb.SetValue(New TypedValue(DxfCode.Start, "Text,"), 5)
            atb.SetValue(New TypedValue(DxfCode.Operator, "not>"), 6)
            ' Only entities that also carry xdata under the oib_ob regapp pass, which narrows the
            ' scan to objects linked to this manhole name before any xdata is read.
            atb.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_ob), 7)

            Dim sfa As New SelectionFilter(atb)
            ' The editor of the active document runs the search; SelectAll does not prompt the
            ' user.
            Dim edb As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            ' SelectAll searches the whole drawing, not the user's selection. A non-OK status
            ' leaves naziv_ob_visina empty, and the call then changes nothing and returns False.
            Dim pmsp As PromptSelectionResult = edb.SelectAll(sfa)
            If pmsp.Status = PromptStatus.OK Then
                Dim sse As SelectionSet = pmsp.Value
                ' The selected ids are copied into a collection for the loop to walk.
                ico = New ObjectIdCollection(sse.GetObjectIds())
                ' br is typed Object. The boxed ObjectId is converted implicitly when it is passed
                ' to GetObject.
                For Each br As Object In ico
                    ' This pass only reads xdata from the opened entity. Entities that passed the
                    ' filter but are not block references are skipped by the type test below.
                    Dim br_obj As Entity = acTrans.GetObject(br, OpenMode.ForWrite)
                    ' Only block references have their data read. The oib_ob test after this block
                    ' still runs for other entities, using whatever values the last block left.
                    If TypeOf br_obj Is BlockReference Then
                        Dim br_ref As BlockReference = br_obj
                        Dim i As Integer = 0
                        ' GetXDataForApplication puts the application name at item 0, so data
                        ' values start at index 1. A block without ESScad data ends the whole call
                        ' with False before anything is written.
                        Dim rb0 As ResultBuffer = br_obj.GetXDataForApplication("ESScad")
                        If rb0 Is Nothing Then
                            ' Disposing here ends the read-only transaction without a commit. The
                            ' Using block disposes it again on the way out.
                            acTrans.Dispose()
                            Return False
                        End If
                        ' Items are matched by position only, so the stored data must keep this
                        ' fixed order. Entries past item 30 are ignored, and a buffer shorter than
                        ' that leaves the later variables at their earlier values.
                        For Each rb_obj As TypedValue In rb0
                            ' Item 1 is the object's name. It is compared with oib_ob to pick the
                            ' manhole among the selected blocks.
                            If i = 1 Then naziv_oib = rb_obj.Value.ToString
                            ' Item 2 is the object kind, tested against REVIZIJSKO OKNO below.
                            If i = 2 Then naziv_oib_vrsta = rb_obj.Value.ToString
                            If i = 3 Then linija = rb_obj.Value.ToString
                            If i = 4 Then grana = rb_obj.Value.ToString
                            If i = 5 Then stacionaza = rb_obj.Value.ToString
                            If i = 6 Then lijevo_dea = rb_obj.Value.ToString
                            If i = 7 Then desno_dea = rb_obj.Value.ToString
                            If i = 8 Then kanal = rb_obj.Value.ToString
                            If i = 9 Then tip_objekta = rb_obj.Value.ToString
                            If i = 10 Then vrsta_objekta = rb_obj.Value.ToString
                            If i = 11 Then slj1 = rb_obj.Value.ToString
                            If i = 12 Then slj2 = rb_obj.Value.ToString
                            If i = 13 Then slj3 = rb_obj.Value.ToString
                            If i = 14 Then slj4 = rb_obj.Value.ToString
                            If i = 15 Then slj5 = rb_obj.Value.ToString
                            If i = 16 Then slj6 = rb_obj.Value.ToString
                            If i = 17 Then slj7 = rb_obj.Value.ToString
                            If i = 18 Then slj8 = rb_obj.Value.ToString
                            If i = 19 Then slj9 = rb_obj.Value.ToString
                            If i = 20 Then slj10 = rb_obj.Value.ToString
                            If i = 21 Then t_lin = rb_obj.Value.ToString
                            ' Item 22 is the list of channel names, separated by ';', that is
                            ' copied out when the block matches.
                            If i = 22 Then t_oib = rb_obj.Value.ToString
                            If i = 23 Then konektor_lijevo1 = rb_obj.Value.ToString
                            If i = 24 Then konektor_desno1 = rb_obj.Value.ToString
                            If i = 25 Then konektor_lijevo2 = rb_obj.Value.ToString
                            If i = 26 Then konektor_desno2 = rb_obj.Value.ToString
                            If i = 27 Then konektor_lijevo3 = rb_obj.Value.ToString
                            If i = 28 Then konektor_desno3 = rb_obj.Value.ToString
                            If i = 29 Then konektor_lijevo4 = rb_obj.Value.ToString
                            If i = 30 Then konektor_desno4 = rb_obj.Value.ToString
                            i = i + 1
                        Next

                        ' Formatting 0.6 in the current culture puts the decimal separator in
                        ' second place, so this finds the separator CDbl will parse with. Each
                        ' stored string is then rewritten to use that separator. Example: a stored
                        ' 0.25 becomes 0,25 under a comma culture so it parses as intended. The
                        ' replacement runs on name and kind fields too, so any dot or comma in
                        ' those changes as well. A culture whose separator is neither character
                        ' leaves every field untouched.
                        Dim broj As Double = 0.6
                        If Mid(broj.ToString, 2, 1) = "." Then
                            naziv_oib_vrsta = naziv_oib_vrsta.Replace(",", ".")
                            linija = linija.Replace(",", ".")
                            grana = grana.Replace(",", ".")
                            stacionaza = stacionaza.Replace(",", ".")
                            lijevo_dea = lijevo_dea.Replace(",", ".")
                            desno_dea = desno_dea.Replace(",", ".")
                            kanal = kanal.Replace(",", ".")
                            tip_objekta = tip_objekta.Replace(",", ".")
                            vrsta_objekta = vrsta_objekta.Replace(",", ".")
                            slj1 = slj1.Replace(",", ".")
                            slj2 = slj2.Replace(",", ".")
                            slj3 = slj3.Replace(",", ".")
                            slj4 = slj4.Replace(",", ".")
                            slj5 = slj5.Replace(",", ".")
                            slj6 = slj6.Replace(",", ".")
                            slj7 = slj7.Replace(",", ".")
                            slj8 = slj8.Replace(",", ".")
                            slj9 = slj9.Replace(",", ".")
                            slj10 = slj10.Replace(",", ".")
                            t_lin = t_lin.Replace(",", ".")
                            t_oib = t_oib.Replace(",", ".")
                            konektor_lijevo1 = konektor_lijevo1.Replace(",", ".")
                            konektor_desno1 = konektor_desno1.Replace(",", ".")
                            konektor_lijevo2 = konektor_lijevo2.Replace(",", ".")
                            konektor_desno2 = konektor_desno2.Replace(",", ".")
                            konektor_lijevo3 = konektor_lijevo3.Replace(",", ".")
                            konektor_desno3 = konektor_desno3.Replace(",", ".")
                            konektor_lijevo4 = konektor_lijevo4.Replace(",", ".")
                            konektor_desno4 = konektor_desno4.Replace(",", ".")
                        End If
                        If Mid(broj.ToString, 2, 1) = "," Then
                            naziv_oib_vrsta = naziv_oib_vrsta.Replace(".", ",")
                            linija = linija.Replace(".", ",")
                            grana = grana.Replace(".", ",")
                            stacionaza = stacionaza.Replace(".", ",")
                            lijevo_dea = lijevo_dea.Replace(".", ",")
                            desno_dea = desno_dea.Replace(".", ",")
                            kanal = kanal.Replace(".", ",")
                            tip_objekta = tip_objekta.Replace(".", ",")
                            vrsta_objekta = vrsta_objekta.Replace(".", ",")
                            slj1 = slj1.Replace(".", ",")
                            slj2 = slj2.Replace(".", ",")
                            slj3 = slj3.Replace(".", ",")
                            slj4 = slj4.Replace(".", ",")
                            slj5 = slj5.Replace(".", ",")
                            slj6 = slj6.Replace(".", ",")
                            slj7 = slj7.Replace(".", ",")
                            slj8 = slj8.Replace(".", ",")
                            slj9 = slj9.Replace(".", ",")
                            slj10 = slj10.Replace(".", ",")
                            t_lin = t_lin.Replace(".", ",")
                            t_oib = t_oib.Replace(".", ",")
                            konektor_lijevo1 = konektor_lijevo1.Replace(".", ",")
                            konektor_desno1 = konektor_desno1.Replace(".", ",")
                            konektor_lijevo2 = konektor_lijevo2.Replace(".", ",")
                            konektor_desno2 = konektor_desno2.Replace(".", ",")
                            konektor_lijevo3 = konektor_lijevo3.Replace(".", ",")
                            konektor_desno3 = konektor_desno3.Replace(".", ",")
                            konektor_lijevo4 = konektor_lijevo4.Replace(".", ",")
                            konektor_desno4 = konektor_desno4.Replace(".", ",")
                        End If
                    End If
                    ' When several blocks match, each match overwrites naziv_ob_tekst, so the last
                    ' REVIZIJSKO OKNO block read supplies the profile list.
                    If oib_ob = naziv_oib Then

                        ' Only blocks of kind REVIZIJSKO OKNO are followed further. For any other
                        ' kind naziv_ob_visina stays empty and nothing is changed.
                        If naziv_oib_vrsta = "REVIZIJSKO OKNO" Then
                            ' naziv_ob_visina serves as the found flag. It holds REVIZIJSKO OKNO
                            ' only after a matching block, and the test after the transaction
                            ' checks it.
                            naziv_ob_visina = naziv_oib_vrsta
                            naziv_ob_linija = naziv_oib
                            ' The channel list is copied out of the shared t_oib in the same step
                            ' that records the match.
                            naziv_ob_tekst = t_oib

                        End If
                    End If
                Next

            End If
            ' This first transaction sets no property, so committing it writes nothing. All edits
            ' happen in the per-profile transactions below.
            acTrans.Commit()
            acTrans.Dispose()
        End Using


        ' The second condition holds whenever the first does, because both variables are set
        ' together inside the oib_ob match. VB's And evaluates both sides.
        If naziv_ob_visina = "REVIZIJSKO OKNO" And oib_ob = naziv_ob_linija Then
            ' t_oib is read as a ;-separated list of channel names. Without a ';' there is no
            ' second entry, and the call ends without touching any profile.
            If InStr(1, naziv_ob_tekst, ";", CompareMethod.Binary) = 0 Then
            Else
                Dim nazivi_kanala() As String

                ' Split breaks the list at every ';'. Example: K1;K2;K3 gives three entries at
                ' indices 0 to 2. Entries are not trimmed, so a space next to a ';' stays part of
                ' the name and is used in the layer and regapp names built from it.
                nazivi_kanala = naziv_ob_tekst.Split(";")

                ' Each entry names a channel whose layer is ESS_KANAL_ followed by that name. The
                ' entry equal to the source profile is skipped, so only the other profiles are
                ' rewritten.
                For n As Integer = 0 To UBound(nazivi_kanala)
                    ' The entry for the source profile leads to the empty branch. Example:
                    ' lej_stari ESS_KANAL_K1 with the list K1;K2;K3 rewrites K2 and K3 only. An
                    ' entry that matches no layer selects nothing, and that profile's transaction
                    ' commits with no changes.
                    If nazivoib_tekst = nazivi_kanala(n) Then
                    Else
                        ' The active document is fetched again for each profile, and its database
                        ' hosts this profile's transaction.
                        Dim acDoc1 As Document = Application.DocumentManager.MdiActiveDocument
                        Dim acCurDb1 As Database = acDoc1.Database
                        ' Each other profile gets its own transaction, committed at the end of
                        ' that profile. An early Return False disposes the current one
                        ' uncommitted, which discards only this profile's edits. Profiles handled
                        ' before it stay committed.
                        Using acTrans1 As Transaction = acCurDb1.TransactionManager.StartTransaction
                            Dim ico As New ObjectIdCollection
                            ' Three filter entries, all required together: the block name, the _N
                            ' regapp and the layer.
                            Dim atb(2) As TypedValue
                            ' The ESSO_POINTER block on the profile's layer, with that profile's
                            ' _N xdata, is the origin. Its Y and xdata turn a level into drawing Y
                            ' for this profile.
                            atb.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_POINTER"), 0)
                            ' The _N regapp is the channel layer name followed by _N. Example:
                            ' channel K2 gives ESS_KANAL_K2_N.
                            atb.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & nazivi_kanala(n) & "_N"), 1)
                            ' The layer entry keeps out origins of other profiles, even if one of
                            ' them carries the same regapp.
                            atb.SetValue(New TypedValue(DxfCode.LayerName, "ESS_KANAL_" & nazivi_kanala(n)), 2)
                            Dim sfa As New SelectionFilter(atb)
                            Dim edb As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                            ' If no origin is found, the status is not OK and this profile's
                            ' transaction is committed with no changes.
                            Dim pmsp As PromptSelectionResult = edb.SelectAll(sfa)
                            If pmsp.Status = PromptStatus.OK Then
                                Dim sse As SelectionSet = pmsp.Value
                                ico = New ObjectIdCollection(sse.GetObjectIds())
                                ' Everything below runs once for each matching origin block on
                                ' this profile.
                                For Each br As Object In ico
                                    ' The origin is only read. The next line converts the Entity
                                    ' to BlockReference implicitly, which relies on the block-name
                                    ' filter to guarantee the type.
                                    Dim br_obj As Entity = acTrans1.GetObject(br, OpenMode.ForRead)
                                    Dim poligon_pocetak As BlockReference = br_obj
                                    ' These locals are fresh for each origin. dub starts as "0",
                                    ' so an origin whose buffer has no item 1 behaves as if its Y
                                    ' stood for level 0 in the axis formula.
                                    Dim i As String = "3"
                                    Dim dub As String = "0"
                                    Dim k1 As Integer = 0
                                    Dim k2 As Integer = 0


                                    Dim rb0 As ResultBuffer = br_obj.GetXDataForApplication("ESS_KANAL_" & nazivi_kanala(n) & "_N")
                                    ' A pointer without _N data ends the whole call with False.
                                    ' This profile's transaction is discarded, but profiles
                                    ' already committed keep their changes.
                                    If rb0 Is Nothing Then
                                        acTrans1.Dispose()
                                        Return False
                                    End If
                                    ' Origin items: 1 is dub, the level its Y stands for; 2 is
                                    ' jedinica, the horizontal factor for slopes; 3 is dubina_osi.
                                    For Each rb_obj As TypedValue In rb0
                                        ' dub stays a string here. CDbl reads it later when the
                                        ' axis Y is computed and in the label formulas.
                                        If k1 = 1 Then dub = rb_obj.Value.ToString

                                        ' jedinica is a Double, so this string is converted in the
                                        ' current culture, without the separator rewrite used for
                                        ' dubina_osi.
                                        If k1 = 2 Then jedinica = rb_obj.Value.ToString

                                        If k1 = 3 Then
                                            ' Item 3 is rewritten to the current decimal separator
                                            ' before it goes into the Double dubina_osi. Example:
                                            ' a stored 0,15 becomes 0.15 under a dot culture and
                                            ' then converts to 0.15.
                                            Dim dub_osi As String = rb_obj.Value.ToString
                                            Dim broj As Double = 0.6
                                            If Mid(broj.ToString, 2, 1) = "," Then
                                                dub_osi = dub_osi.Replace(".", ",")
                                            End If
                                            If Mid(broj.ToString, 2, 1) = "." Then
                                                dub_osi = dub_osi.Replace(",", ".")
                                            End If
                                            ' dubina_osi starts at 0.1 and is overwritten only
                                            ' when the origin has an item 3. Once set, it carries
                                            ' over to later profiles.
                                            dubina_osi = dub_osi
                                        End If
                                        ' Item 5 is converted with CDbl and stored back into the
                                        ' string i. CDbl throws if the item is not numeric in the
                                        ' current culture.
                                        If k1 = 5 Then
                                            i = CDbl(rb_obj.Value.ToString)
                                        End If
                                        ' k1 counts buffer entries from 0, which is the
                                        ' application name, so data items start at 1.
                                        k1 = k1 + 1
                                    Next
                                    ' vrati_tocku_uzduzni is not declared in this function, so
                                    ' after the call it holds the last origin position processed.
                                    vrati_tocku_uzduzni = poligon_pocetak.Position

                                    Dim naziv_oib_poz As String = "ESSO_KT"

                                    ' id only chooses which marker block is selected, and KN maps
                                    ' to the ESSO_KI block name. Any other id falls back to
                                    ' ESSO_KT. The branch taken further down is chosen by the kind
                                    ' stored in the marker's own xdata, not by id.
                                    If id = "KT" Then
                                        naziv_oib_poz = "ESSO_KT"
                                    End If
                                    If id = "KN" Then
                                        naziv_oib_poz = "ESSO_KI"
                                    End If
                                    If id = "KD" Then
                                        naziv_oib_poz = "ESSO_KD"
                                    End If
                                    If id = "KU" Then
                                        naziv_oib_poz = "ESSO_KU"
                                    End If

                                    Dim ico_poz As New ObjectIdCollection
                                    ' Four filter entries: the marker block name, the _P regapp,
                                    ' the layer and the oib_ob regapp.
                                    Dim atb_poz(3) As TypedValue
                                    atb_poz.SetValue(New TypedValue(DxfCode.BlockName, naziv_oib_poz), 0)
                                    ' The _P regapp is the channel layer name followed by _P.
                                    ' Example: channel K2 gives ESS_KANAL_K2_P.
                                    atb_poz.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & nazivi_kanala(n) & "_P"), 1)
                                    atb_poz.SetValue(New TypedValue(DxfCode.LayerName, "ESS_KANAL_" & nazivi_kanala(n)), 2)
                                    ' Requiring the oib_ob regapp limits the set to markers tied
                                    ' to this manhole on this profile's layer.
                                    atb_poz.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_ob), 3)

                                    Dim sfa_poz As New SelectionFilter(atb_poz)
                                    Dim edb_poz As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                    ' A non-OK status means this manhole has no marker of the
                                    ' chosen block name on this profile, so nothing on the profile
                                    ' changes.
                                    Dim pmsp_poz As PromptSelectionResult = edb_poz.SelectAll(sfa_poz)
                                    If pmsp_poz.Status = PromptStatus.OK Then
                                        Dim sse_poz As SelectionSet = pmsp_poz.Value
                                        ico_poz = New ObjectIdCollection(sse_poz.GetObjectIds())
                                        ' Each selected marker is handled in turn, and every one
                                        ' is moved toward the same pozicija_os_y.
                                        For Each br_p As Object In ico_poz
                                            ' The marker is opened for write because its branch
                                            ' moves it at the end.
                                            Dim br_obj_poz As Entity = acTrans1.GetObject(br_p, OpenMode.ForWrite)
                                            ' Entities that are not block references are skipped
                                            ' without being read.
                                            If TypeOf br_obj_poz Is BlockReference Then

                                                Dim br_ref As BlockReference = br_obj_poz
                                                Dim acRegAppTbl As RegAppTable
                                                ' acCurDb is the active database opened at the
                                                ' start. The marker's layer is ESS_KANAL_<name>, so
                                                ' the name checked here is the same _P regapp the
                                                ' filter already required; it is added only if
                                                ' absent.
                                                acRegAppTbl = acTrans1.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                ' Has checks the table by name. UpgradeOpen switches
                                                ' the table to write only when a record has to be
                                                ' added.
                                                If (Not acRegAppTbl.Has(br_ref.Layer & "_P")) Then
                                                    acRegAppTbl.UpgradeOpen()
                                                    ' The new record is added to the table and then to
                                                    ' the transaction, so it is stored with this
                                                    ' profile's commit or dropped with its disposal.
                                                    Dim acRegAppTblRec As New RegAppTableRecord
                                                    acRegAppTblRec.Name = br_ref.Layer & "_P"
                                                    acRegAppTbl.Add(acRegAppTblRec)
                                                    acTrans1.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                                                End If
                                                ' i1 counts the marker's _P entries from 0.
                                                Dim i1 As Integer = 0
                                                ' The marker's data is read under its own layer name
                                                ' followed by _P. For a marker found by the layer
                                                ' filter, that is the same name the filter used.
                                                Dim rb0_poz As ResultBuffer = br_obj_poz.GetXDataForApplication(br_ref.Layer & "_P")
                                                ' A marker without _P data ends the call with False
                                                ' and drops this profile's uncommitted edits.
                                                If rb0_poz Is Nothing Then
                                                    ' The regapp table object is disposed together with
                                                    ' the transaction before the early return.
                                                    acRegAppTbl.Dispose()
                                                    acTrans1.Dispose()
                                                    Return False
                                                End If
                                                ' These reads reuse the variables filled in the
                                                ' first pass. naziv_oib_vrsta now holds the marker's
                                                ' kind (KN, KD, KU or KT), not the object kind, and
                                                ' naziv_oib is overwritten as well. The first pass
                                                ' copied what it still needs into the naziv_ob_*
                                                ' variables before this point.
                                                For Each rb_obj As TypedValue In rb0_poz
                                                    ' Item 1 of the marker's _P data names the object
                                                    ' the marker belongs to.
                                                    If i1 = 1 Then naziv_oib = rb_obj.Value.ToString
                                                    ' Item 2 is the marker kind that selects the branch
                                                    ' further down.
                                                    If i1 = 2 Then naziv_oib_vrsta = rb_obj.Value.ToString
                                                    If i1 = 3 Then linija = rb_obj.Value.ToString
                                                    If i1 = 4 Then grana = rb_obj.Value.ToString
                                                    If i1 = 5 Then stacionaza = rb_obj.Value.ToString
                                                    If i1 = 6 Then lijevo_dea = rb_obj.Value.ToString
                                                    i1 = i1 + 1
                                                Next
                                                ' Here the separator rewrite also applies to
                                                ' naziv_oib, so a name that contains a dot or a
                                                ' comma is compared with oib_ob only after the
                                                ' rewrite.
                                                Dim broj As Double = 0.6
                                                If Mid(broj.ToString, 2, 1) = "." Then
                                                    naziv_oib = naziv_oib.Replace(",", ".")
                                                    naziv_oib_vrsta = naziv_oib_vrsta.Replace(",", ".")
                                                    linija = linija.Replace(",", ".")
                                                    grana = grana.Replace(",", ".")
                                                    stacionaza = stacionaza.Replace(",", ".")
                                                    lijevo_dea = lijevo_dea.Replace(",", ".")
                                                End If
                                                If Mid(broj.ToString, 2, 1) = "," Then
                                                    naziv_oib = naziv_oib.Replace(".", ",")
                                                    naziv_oib_vrsta = naziv_oib_vrsta.Replace(".", ",")
                                                    linija = linija.Replace(".", ",")
                                                    grana = grana.Replace(".", ",")
                                                    stacionaza = stacionaza.Replace(".", ",")
                                                    lijevo_dea = lijevo_dea.Replace(".", ",")
                                                End If
                                                ' This skips markers that carry the oib_ob regapp
                                                ' but whose item 1 names another object.
                                                If naziv_oib = oib_ob Then

                                                    ' This collects the current positions of this
                                                    ' manhole's four markers on this profile. KT goes to
                                                    ' lej_ob_pozicija, KU to lej_ob_pozicija_ku, KD to
                                                    ' lej_ob_pozicija_ostali and KI to
                                                    ' lej_ob_pozicija_ki. A marker counts only if its
                                                    ' xdata item 1 equals naziv_oib. When several
                                                    ' qualify, the last one read wins.
                                                    Dim ico_kote As New ObjectIdCollection
                                                    Dim atb_kote(3) As TypedValue
                                                    ' The KT marker of this object on this layer is
                                                    ' searched first.
                                                    atb_kote.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KT"), 0)
                                                    atb_kote.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, br_ref.Layer & "_P"), 1)
                                                    atb_kote.SetValue(New TypedValue(DxfCode.LayerName, br_ref.Layer), 2)
                                                    atb_kote.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_ob), 3)
                                                    Dim sfa_kote As New SelectionFilter(atb_kote)
                                                    Dim edb_kote As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                    Dim pmsp_kote As PromptSelectionResult = edb_kote.SelectAll(sfa_kote)
                                                    If pmsp_kote.Status = PromptStatus.OK Then
                                                        Dim sse_kt As SelectionSet = pmsp_kote.Value
                                                        ico_kote = New ObjectIdCollection(sse_kt.GetObjectIds())
                                                        ' Each KT candidate is only read, and its position
                                                        ' is taken only if its item 1 matches.
                                                        For Each br2 As Object In ico_kote
                                                            Dim br_obj2 As Entity = acTrans1.GetObject(br2, OpenMode.ForRead)
                                                            Dim poligon_kt As BlockReference = br_obj2


                                                            Dim i3 As Integer = 0
                                                            Dim rb03 As ResultBuffer = br_obj2.GetXDataForApplication(br_ref.Layer & "_P")
                                                            If rb03 Is Nothing Then
                                                                acTrans1.Dispose()
                                                                Return False
                                                            End If
                                                            ' provjera1 receives item 1, the object name, which
                                                            ' has to equal the name on the marker being moved.
                                                            Dim provjera1 As String = ""
                                                            For Each rb_obj3 As TypedValue In rb03
                                                                If i3 = 1 Then provjera1 = rb_obj3.Value.ToString

                                                                i3 = i3 + 1
                                                            Next
                                                            If provjera1 = naziv_oib Then
                                                                ' This is the KT position that the TDI, TDIL and
                                                                ' TDID labels read.
                                                                lej_ob_pozicija = poligon_kt.Position
                                                            End If
                                                        Next
                                                    End If
                                                    ' The same filter array is reused. Only the block
                                                    ' name really changes; the other three entries are
                                                    ' rewritten with identical values.
                                                    atb_kote.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KU"), 0)
                                                    atb_kote.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, br_ref.Layer & "_P"), 1)
                                                    atb_kote.SetValue(New TypedValue(DxfCode.LayerName, br_ref.Layer), 2)
                                                    atb_kote.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_ob), 3)
                                                    ' A new filter is built from the updated array, and
                                                    ' the search runs again, this time for KU.
                                                    sfa_kote = New SelectionFilter(atb_kote)
                                                    edb_kote = Application.DocumentManager.MdiActiveDocument.Editor
                                                    pmsp_kote = edb_kote.SelectAll(sfa_kote)
                                                    If pmsp_kote.Status = PromptStatus.OK Then
                                                        Dim sse2 As SelectionSet = pmsp_kote.Value
                                                        ico_kote = New ObjectIdCollection(sse2.GetObjectIds())
                                                        For Each br2 As Object In ico_kote
                                                            Dim br_obj2 As Entity = acTrans1.GetObject(br2, OpenMode.ForRead)
                                                            Dim poligon_ku As BlockReference = br_obj2


                                                            Dim i3 As Integer = 0
                                                            Dim rb03 As ResultBuffer = br_obj2.GetXDataForApplication(br_ref.Layer & "_P")
                                                            If rb03 Is Nothing Then
                                                                acTrans1.Dispose()
                                                                Return False
                                                            End If
                                                            Dim provjera1 As String = ""
                                                            For Each rb_obj3 As TypedValue In rb03
                                                                If i3 = 1 Then provjera1 = rb_obj3.Value.ToString

                                                                i3 = i3 + 1
                                                            Next
                                                            If provjera1 = naziv_oib Then
                                                                lej_ob_pozicija_ku = poligon_ku.Position
                                                            End If
                                                        Next
                                                    End If
                                                    ' The KD marker comes next. Its position feeds the
                                                    ' KT branch's TDI label.
                                                    atb_kote.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KD"), 0)
                                                    atb_kote.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, br_ref.Layer & "_P"), 1)
                                                    atb_kote.SetValue(New TypedValue(DxfCode.LayerName, br_ref.Layer), 2)
                                                    atb_kote.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_ob), 3)
                                                    sfa_kote = New SelectionFilter(atb_kote)
                                                    edb_kote = Application.DocumentManager.MdiActiveDocument.Editor
                                                    pmsp_kote = edb_kote.SelectAll(sfa_kote)
                                                    If pmsp_kote.Status = PromptStatus.OK Then
                                                        Dim sse3 As SelectionSet = pmsp_kote.Value
                                                        ico_kote = New ObjectIdCollection(sse3.GetObjectIds())
                                                        For Each br2 As Object In ico_kote
                                                            Dim br_obj2 As Entity = acTrans1.GetObject(br2, OpenMode.ForRead)
                                                            Dim poligon_kd As BlockReference = br_obj2


                                                            Dim i3 As Integer = 0
                                                            Dim rb03 As ResultBuffer = br_obj2.GetXDataForApplication(br_ref.Layer & "_P")
                                                            If rb03 Is Nothing Then
                                                                acTrans1.Dispose()
                                                                Return False
                                                            End If
                                                            Dim provjera1 As String = ""
                                                            For Each rb_obj3 As TypedValue In rb03
                                                                If i3 = 1 Then provjera1 = rb_obj3.Value.ToString

                                                                i3 = i3 + 1
                                                            Next
                                                            If provjera1 = naziv_oib Then
                                                                lej_ob_pozicija_ostali = poligon_kd.Position
                                                            End If
                                                        Next
                                                    End If
                                                    ' The KI marker is searched last. Its block name
                                                    ' ESSO_KI is the one that an id of KN selects.
                                                    atb_kote.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KI"), 0)
                                                    atb_kote.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, br_ref.Layer & "_P"), 1)
                                                    atb_kote.SetValue(New TypedValue(DxfCode.LayerName, br_ref.Layer), 2)
                                                    atb_kote.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_ob), 3)
                                                    sfa_kote = New SelectionFilter(atb_kote)
                                                    edb_kote = Application.DocumentManager.MdiActiveDocument.Editor
                                                    pmsp_kote = edb_kote.SelectAll(sfa_kote)
                                                    If pmsp_kote.Status = PromptStatus.OK Then
                                                        Dim sse4 As SelectionSet = pmsp_kote.Value
                                                        ico_kote = New ObjectIdCollection(sse4.GetObjectIds())
                                                        For Each br2 As Object In ico_kote
                                                            Dim br_obj2 As Entity = acTrans1.GetObject(br2, OpenMode.ForRead)
                                                            Dim poligon_ki As BlockReference = br_obj2


                                                            Dim i3 As Integer = 0
                                                            Dim rb03 As ResultBuffer = br_obj2.GetXDataForApplication(br_ref.Layer & "_P")
                                                            If rb03 Is Nothing Then
                                                                acTrans1.Dispose()
                                                                Return False
                                                            End If
                                                            Dim provjera1 As String = ""
                                                            For Each rb_obj3 As TypedValue In rb03
                                                                If i3 = 1 Then provjera1 = rb_obj3.Value.ToString

                                                                i3 = i3 + 1
                                                            Next
                                                            If provjera1 = naziv_oib Then
                                                                lej_ob_pozicija_ki = poligon_ki.Position
                                                            End If
                                                        Next
                                                    End If
                                                    ' podatak_micanje_kota and pozicija_micanje_kota are
                                                    ' not declared here. They keep the kind and pre-move
                                                    ' position of the last marker handled after the call
                                                    ' returns.
                                                    podatak_micanje_kota = naziv_oib_vrsta
                                                    ' The branch tests below read podatak_micanje_kota,
                                                    ' which is a copy of the marker's kind.
                                                    pozicija_micanje_kota = br_ref.Position
                                                    Dim lok_br As Point3d
                                                    ' lok_br is the origin block's position. Only its Y
                                                    ' enters the axis formula.
                                                    lok_br = poligon_pocetak.Position
                                                    Dim pozicija_os_y As Double
                                                    ' This is the drawing Y of the new level on this
                                                    ' profile: origin Y plus pozicija minus the origin's
                                                    ' dub. When pozicija equals dub, the result is the
                                                    ' origin's own Y. Example: origin Y 1000.00, dub
                                                    ' 150.00 and pozicija 152.35 give 1002.35. No
                                                    ' vertical scale factor is applied, so one drawing
                                                    ' unit stands for one level unit. CDbl reads dub
                                                    ' with the current culture and throws if it is not
                                                    ' numeric.
                                                    pozicija_os_y = lok_br.Y + pozicija - CDbl(dub)

                                                    ' KN: lines arriving at the marker end there, so
                                                    ' their EndPoint is tested and moved. The line
                                                    ' filter carries no oib_ob entry, so every line with
                                                    ' the profile's _P xdata is scanned. Only the
                                                    ' rounded coordinate tests pick out this marker's
                                                    ' lines.
                                                    If podatak_micanje_kota = "KN" Then
                                                        ' Two filter entries: the LINE type and the
                                                        ' profile's _P regapp.
                                                        Dim ico_lin As New ObjectIdCollection
                                                        Dim atb1(1) As TypedValue
                                                        atb1.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                                                        atb1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, br_ref.Layer & "_P"), 1)
                                                        Dim sfa2 As New SelectionFilter(atb1)
                                                        Dim edb2 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                        ' If the profile has no such lines, the line step is
                                                        ' skipped, but the label step and the marker move
                                                        ' still run.
                                                        Dim pmsp2 As PromptSelectionResult = edb2.SelectAll(sfa2)
                                                        If pmsp2.Status = PromptStatus.OK Then
                                                            Dim sse2 As SelectionSet = pmsp2.Value
                                                            ico_lin = New ObjectIdCollection(sse2.GetObjectIds())
                                                            ' Each line is opened for write so that its endpoint
                                                            ' can be moved. The implicit conversion to Line
                                                            ' relies on the type filter.
                                                            For Each br2 As Object In ico_lin
                                                                Dim br_obj2 As Entity = acTrans1.GetObject(br2, OpenMode.ForWrite)
                                                                Dim br_ref2 As Line = br_obj2

                                                                Dim i2 As Integer = 0
                                                                Dim rb02 As ResultBuffer = br_obj2.GetXDataForApplication(br_ref.Layer & "_P")
                                                                If rb02 Is Nothing Then
                                                                    acTrans1.Dispose()
                                                                    Return False
                                                                End If
                                                                ' Line _P items: 1 linija_mjere, 2 the kind code
                                                                ' tested below, 3 konektor_mjere, 4 tip_mjere, 5
                                                                ' pomak_id, 6 pomak_id_tekst. Values missing from a
                                                                ' shorter buffer keep what the previous entity left.
                                                                For Each rb_obj2 As TypedValue In rb02
                                                                    If i2 = 1 Then linija_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 2 Then vrsta_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 3 Then konektor_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 4 Then tip_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 5 Then pomak_id = rb_obj2.Value.ToString
                                                                    If i2 = 6 Then pomak_id_tekst = rb_obj2.Value.ToString

                                                                    i2 = i2 + 1
                                                                Next
                                                                ' This is the same separator rewrite as in the first
                                                                ' pass, so numeric fields such as konektor_mjere and
                                                                ' pomak_id parse with CDbl in the current culture.
                                                                ' Example: 250,0 becomes 250.0 under a dot culture.
                                                                Dim broj1 As Double = 0.6
                                                                If Mid(broj1.ToString, 2, 1) = "." Then
                                                                    linija_mjere = linija_mjere.Replace(",", ".")
                                                                    vrsta_mjere = vrsta_mjere.Replace(",", ".")
                                                                    konektor_mjere = konektor_mjere.Replace(",", ".")
                                                                    tip_mjere = tip_mjere.Replace(",", ".")
                                                                    pomak_id = pomak_id.Replace(",", ".")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(",", ".")
                                                                End If
                                                                If Mid(broj1.ToString, 2, 1) = "," Then
                                                                    linija_mjere = linija_mjere.Replace(".", ",")
                                                                    vrsta_mjere = vrsta_mjere.Replace(".", ",")
                                                                    konektor_mjere = konektor_mjere.Replace(".", ",")
                                                                    tip_mjere = tip_mjere.Replace(".", ",")
                                                                    pomak_id = pomak_id.Replace(".", ",")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(".", ",")
                                                                End If
                                                                ' Only ID and OD take pomak_id as an offset. Any
                                                                ' other tip_mjere is treated as ID with no offset.
                                                                ' The offset is scaled by 0.001, so 250 becomes
                                                                ' 0.25. CDbl throws here if an ID or OD line carries
                                                                ' a non-numeric pomak_id.
                                                                Dim mjesto As String = "ID"
                                                                Dim pomak_sj As String = "0"
                                                                If tip_mjere = "ID" Or tip_mjere = "OD" Then
                                                                    mjesto = tip_mjere
                                                                    pomak_sj = pomak_id
                                                                Else
                                                                    mjesto = "ID"
                                                                    pomak_sj = "0"
                                                                End If
                                                                ' pomak_id_m keeps the value of the last line
                                                                ' handled in this loop. The TDIL, KTDIL, TDID and
                                                                ' KTDID label formulas below read that value, so the
                                                                ' order of the line loop matters for them.
                                                                pomak_id_m = CDbl(pomak_sj) * 0.001
                                                                If vrsta_mjere = "DEBS" Then
                                                                    ' Every match in these branches compares X and Y
                                                                    ' after Math.Round to two places. An endpoint about
                                                                    ' 0.005 or more away from the expected point is not
                                                                    ' recognized and stays where it is. A DEBS end sits
                                                                    ' dubina_osi plus the offset below the marker and
                                                                    ' keeps that gap. Example: marker 1002.00,
                                                                    ' dubina_osi 0.1 and offset 0.25 give an old end of
                                                                    ' 1001.65; a new axis of 1002.35 puts it at 1002.00.
                                                                    If Math.Round(br_ref2.EndPoint.Y, 2) = Math.Round(br_ref.Position.Y - dubina_osi - CDbl(pomak_sj) * 0.001, 2) And Math.Round(br_ref2.EndPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        ' The new end takes the marker's X, not the line's
                                                                        ' old X. An end that matched within rounding, for
                                                                        ' example at X 32.504 against a marker at 32.50,
                                                                        ' therefore lands exactly on the marker's X.
                                                                        br_ref2.EndPoint = New Point3d(br_ref.Position.X, pozicija_os_y - dubina_osi - CDbl(pomak_sj) * 0.001, 0)
                                                                    End If
                                                                End If

                                                                ' DLC lines end exactly on the marker, and their
                                                                ' slope is recomputed after the move.
                                                                If vrsta_mjere = "DLC" Then

                                                                    If Math.Round(br_ref2.EndPoint.Y, 2) = Math.Round(br_ref.Position.Y, 2) And Math.Round(br_ref2.EndPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        ' The end moves first, so the slope computed just
                                                                        ' below uses the new Y.
                                                                        br_ref2.EndPoint = New Point3d(br_ref.Position.X, pozicija_os_y, 0)
                                                                        Dim jel_x As Double
                                                                        ' The run is the marker's X minus the line's start
                                                                        ' X, taken as an absolute value and scaled by
                                                                        ' jedinica. Example: marker X 150.0 and start X
                                                                        ' 117.5 with jedinica 2 give 65.0.
                                                                        jel_x = Math.Abs((br_ref.Position.X - br_ref2.StartPoint.X) * jedinica)
                                                                        Dim pad2 As String
                                                                        ' After the move, the slope in percent is the rise
                                                                        ' from StartPoint to the new EndPoint over the
                                                                        ' horizontal run times jedinica, rounded to two
                                                                        ' places. Example: start Y 1003.00, new end 1002.35,
                                                                        ' run 32.5 and jedinica 1 give 100 * (-0.65 / 32.5)
                                                                        ' = -2.00. A zero run gives a non-finite Double
                                                                        ' here, not an exception. pad2 is a String, so the
                                                                        ' rounded value goes through a culture-formatted
                                                                        ' string and back through CDbl.
                                                                        pad2 = Math.Round(100 * ((pozicija_os_y - br_ref2.StartPoint.Y) / jel_x), 2)
                                                                        ' povrsina keeps the slope of the last DLC line
                                                                        ' matched in this loop. The PC labels written
                                                                        ' further down use that value. If no DLC line
                                                                        ' matches, it keeps whatever it held before, which
                                                                        ' is 0 on the first pass.
                                                                        povrsina = CDbl(pad2)
                                                                        ' The new slope goes to promjeni_podatke_CIJEVI
                                                                        ' together with the line's item 1 and the profile
                                                                        ' layer.
                                                                        promjeni_podatke_CIJEVI(linija_mjere, povrsina, br_ref.Layer)
                                                                        ' The same slope goes to
                                                                        ' promjeni_podatke_tekst_CIJEVI with the layer name
                                                                        ' followed by _T_CIJEVI.
                                                                        promjeni_podatke_tekst_CIJEVI(linija_mjere, povrsina, br_ref.Layer & "_T_CIJEVI")
                                                                    End If
                                                                End If
                                                                If vrsta_mjere = "DLC1" Then
                                                                    ' A DLC1 end sits the offset below the marker and is
                                                                    ' moved by the level change, keeping that offset.
                                                                    If Math.Round(br_ref2.EndPoint.Y, 2) = Math.Round(br_ref.Position.Y - CDbl(pomak_sj) * 0.001, 2) And Math.Round(br_ref2.EndPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        ' X is taken from the marker and Z is set to 0, as
                                                                        ' for every end moved in this function.
                                                                        br_ref2.EndPoint = New Point3d(br_ref.Position.X, pozicija_os_y - CDbl(pomak_sj) * 0.001, 0)
                                                                    End If
                                                                End If

                                                                If vrsta_mjere = "GLC" Then
                                                                    ' And binds tighter than Or, so this reads as
                                                                    ' (ID-form Y and X) Or (OD-form Y and X). Neither
                                                                    ' operator short-circuits, so CDbl runs on
                                                                    ' konektor_mjere and pomak_sj for both forms. A
                                                                    ' non-numeric value throws, and the exception leaves
                                                                    ' the Using with this profile's transaction
                                                                    ' uncommitted.
                                                                    If Math.Round(br_ref2.EndPoint.Y, 2) = Math.Round(br_ref.Position.Y + CDbl(konektor_mjere) * 0.001, 2) And Math.Round(br_ref2.EndPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Or Math.Round(br_ref2.EndPoint.Y, 2) = Math.Round(br_ref.Position.Y + (CDbl(konektor_mjere) * 0.001 - CDbl(pomak_sj) * 0.001 * 2), 2) And Math.Round(br_ref2.EndPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        ' The ID form puts the end konektor above the axis,
                                                                        ' and the OD form puts it konektor minus twice the
                                                                        ' offset above. Example: konektor 300 and offset 20
                                                                        ' give 0.30 or 0.26. Whichever form matched, the new
                                                                        ' point follows this line's own mjesto.
                                                                        If mjesto = "ID" Then
                                                                            ' In the ID form the end is konektor thousandths
                                                                            ' above the new axis. Example: konektor 300 on a new
                                                                            ' axis of 1002.35 gives 1002.65.
                                                                            br_ref2.EndPoint = New Point3d(br_ref.Position.X, pozicija_os_y + CDbl(konektor_mjere) * 0.001, 0)
                                                                        End If
                                                                        If mjesto = "OD" Then
                                                                            ' In the OD form the end is konektor minus twice the
                                                                            ' offset above the new axis. Example: 300 and 20 on
                                                                            ' 1002.35 give 1002.61.
                                                                            br_ref2.EndPoint = New Point3d(br_ref.Position.X, pozicija_os_y + (CDbl(konektor_mjere) * 0.001 - CDbl(pomak_sj) * 0.001 * 2), 0)
                                                                        End If

                                                                    End If

                                                                End If
                                                                If vrsta_mjere = "GLC1" Then
                                                                    ' The ID form sits konektor plus the offset above
                                                                    ' the marker, and the OD form sits konektor minus
                                                                    ' the offset above. Example: 300 and 20 give 0.32 or
                                                                    ' 0.28.
                                                                    If Math.Round(br_ref2.EndPoint.Y, 2) = Math.Round(br_ref.Position.Y + CDbl(konektor_mjere) * 0.001 + CDbl(pomak_sj) * 0.001, 2) And Math.Round(br_ref2.EndPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Or Math.Round(br_ref2.EndPoint.Y, 2) = Math.Round(br_ref.Position.Y + (CDbl(konektor_mjere) * 0.001 - CDbl(pomak_sj) * 0.001), 2) And Math.Round(br_ref2.EndPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        ' In the ID form of GLC1 the end is konektor plus
                                                                        ' the offset above the new axis. Example: 300 and 20
                                                                        ' on 1002.35 give 1002.67.
                                                                        If mjesto = "ID" Then
                                                                            br_ref2.EndPoint = New Point3d(br_ref.Position.X, pozicija_os_y + CDbl(konektor_mjere) * 0.001 + CDbl(pomak_sj) * 0.001, 0)
                                                                        End If
                                                                        If mjesto = "OD" Then
                                                                            ' In the OD form of GLC1 the end is konektor minus
                                                                            ' the offset above the new axis. Example: 300 and 20
                                                                            ' on 1002.35 give 1002.63.
                                                                            br_ref2.EndPoint = New Point3d(br_ref.Position.X, pozicija_os_y + (CDbl(konektor_mjere) * 0.001 - CDbl(pomak_sj) * 0.001), 0)
                                                                        End If


                                                                    End If
                                                                End If
                                                            Next

                                                        End If
                                                        ' Labels are handled after all lines on purpose, so
                                                        ' povrsina and pomak_id_m already hold what the line
                                                        ' loop left. The filter has no oib_ob entry. Each
                                                        ' label is narrowed only by naziv_oib = linija_mjere
                                                        ' (or konektor_mjere for PC under KU).
                                                        Dim ico_tekst As New ObjectIdCollection
                                                        ' Two filter entries: the TEXT type and the
                                                        ' profile's _P regapp.
                                                        Dim atb_tekst(1) As TypedValue
                                                        atb_tekst.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                                                        atb_tekst.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, br_ref.Layer & "_P"), 1)
                                                        Dim sfa_tekst As New SelectionFilter(atb_tekst)
                                                        Dim edb_t As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                        Dim pmsp_t As PromptSelectionResult = edb_t.SelectAll(sfa_tekst)
                                                        If pmsp_t.Status = PromptStatus.OK Then
                                                            Dim sse_t As SelectionSet = pmsp_t.Value
                                                            ico_tekst = New ObjectIdCollection(sse_t.GetObjectIds())
                                                            For Each br_t As Object In ico_tekst
                                                                ' Each label is opened for write and converted
                                                                ' implicitly to DBText, which relies on the type
                                                                ' filter.
                                                                Dim brt_obj As Entity = acTrans1.GetObject(br_t, OpenMode.ForWrite)
                                                                Dim br_reft As DBText = brt_obj


                                                                ' i_t counts the label's _P entries from 0. Items 1
                                                                ' to 6 use the same layout as the lines.
                                                                Dim i_t As Integer = 0
                                                                Dim rb0_t As ResultBuffer = brt_obj.GetXDataForApplication(br_ref.Layer & "_P")
                                                                If rb0_t Is Nothing Then
                                                                    acTrans1.Dispose()
                                                                    Return False
                                                                End If
                                                                For Each rb_obj_t As TypedValue In rb0_t
                                                                    If i_t = 1 Then linija_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 2 Then vrsta_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 3 Then konektor_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 4 Then tip_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 5 Then pomak_id = rb_obj_t.Value.ToString

                                                                    If i_t = 6 Then pomak_id_tekst = rb_obj_t.Value.ToString
                                                                    i_t = i_t + 1
                                                                Next
                                                                ' The same separator rewrite is applied to the
                                                                ' label's fields before they are compared.
                                                                Dim broj_1 As Double = 0.6
                                                                If Mid(broj_1.ToString, 2, 1) = "." Then
                                                                    linija_mjere = linija_mjere.Replace(",", ".")
                                                                    vrsta_mjere = vrsta_mjere.Replace(",", ".")
                                                                    konektor_mjere = konektor_mjere.Replace(",", ".")
                                                                    tip_mjere = tip_mjere.Replace(",", ".")
                                                                    pomak_id = pomak_id.Replace(",", ".")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(",", ".")
                                                                End If
                                                                If Mid(broj_1.ToString, 2, 1) = "," Then
                                                                    linija_mjere = linija_mjere.Replace(".", ",")
                                                                    vrsta_mjere = vrsta_mjere.Replace(".", ",")
                                                                    konektor_mjere = konektor_mjere.Replace(".", ",")
                                                                    tip_mjere = tip_mjere.Replace(".", ",")
                                                                    pomak_id = pomak_id.Replace(".", ",")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(".", ",")
                                                                End If

                                                                ' TKN labels whose item 1 names this object take the
                                                                ' new level pozicija itself.
                                                                If vrsta_mjere = "TKN" And naziv_oib = linija_mjere Then
                                                                    ' Assigning the Double goes through a
                                                                    ' culture-formatted string. CDbl and Format then
                                                                    ' show two places, so 152.347 shows as 152.35.
                                                                    br_reft.TextString = pozicija
                                                                    ' Format uses the current culture, so the decimal
                                                                    ' separator in the label follows it.
                                                                    br_reft.TextString = Format(CDbl(br_reft.TextString), "0.00")
                                                                End If
                                                                If vrsta_mjere = "TDIL" And naziv_oib = linija_mjere Then
                                                                    ' The lej_ob_pozicija_kote and dub terms cancel.
                                                                    ' What is left is the KT marker's Y minus the new
                                                                    ' axis Y, plus dubina_osi and the offset. Example:
                                                                    ' KT Y 1004.00, new axis 1002.35, dubina_osi 0.1 and
                                                                    ' offset 0 give 1.75. The KT Y is the one read
                                                                    ' before any marker on this profile moved.
                                                                    br_reft.TextString = lej_ob_pozicija.Y - lej_ob_pozicija_kote.Y + CDbl(dub) - (pozicija_os_y - lej_ob_pozicija_kote.Y + CDbl(dub)) + dubina_osi + pomak_id_m
                                                                    br_reft.TextString = Format(CDbl(br_reft.TextString), "0.00")
                                                                End If
                                                                ' KTDIL labels of this object take the level lowered
                                                                ' by the same dubina_osi and offset that place the
                                                                ' DEBS end.
                                                                If vrsta_mjere = "KTDIL" And naziv_oib = linija_mjere Then
                                                                    ' Example: pozicija 152.35, dubina_osi 0.1 and
                                                                    ' offset 0.25 give 152.00.
                                                                    br_reft.TextString = pozicija - dubina_osi - pomak_id_m
                                                                    br_reft.TextString = Format(CDbl(br_reft.TextString), "0.00")
                                                                End If
                                                                If vrsta_mjere = "PC" And naziv_oib = linija_mjere Then

                                                                    ' round_posto picks 2, 3 or 4 decimals, and any
                                                                    ' other value leaves the string as the Double
                                                                    ' converted in the current culture. povrsina is
                                                                    ' already rounded to two places, so 3 or 4 decimals
                                                                    ' only add zeros: -2.00 shows as -2.000.
                                                                    br_reft.TextString = povrsina
                                                                    ' round_posto is not declared in this function. Its
                                                                    ' value at the time of the call picks the number
                                                                    ' format.
                                                                    If round_posto = 2 Then
                                                                        br_reft.TextString = Format(CDbl(br_reft.TextString), "0.00")
                                                                    End If
                                                                    If round_posto = 3 Then
                                                                        br_reft.TextString = Format(CDbl(br_reft.TextString), "0.000")
                                                                    End If
                                                                    If round_posto = 4 Then
                                                                        br_reft.TextString = Format(CDbl(br_reft.TextString), "0.0000")
                                                                    End If
                                                                End If

                                                            Next
                                                            Dim prom_misl As String
                                                            prom_misl = pozicija_os_y - lej_ob_pozicija_kote.Y + CDbl(dub)
                                                            prom_misl = Format(CDbl(prom_misl), "0.00")
                                                            ' This runs only when the label selection above
                                                            ' returned OK, so a profile with no _P labels skips
                                                            ' it. It receives the KT marker's Y from before any
                                                            ' move and the new level pozicija.
                                                            promjeni_podatke_ro(naziv_oib, lej_ob_pozicija.Y, pozicija, "KN", br_ref.Layer)
                                                        End If


                                                        ' The marker is moved only after its lines and
                                                        ' labels are handled. Every coordinate test above
                                                        ' compares against br_ref.Position at its old level,
                                                        ' so moving the marker first would make none of
                                                        ' those tests succeed and every connected line would
                                                        ' stay behind. X is kept and Z is forced to 0.
                                                        br_ref.Position = New Point3d(br_ref.Position.X, pozicija_os_y, 0)
                                                    End If
                                                    ' KD: lines and labels are selected with the oib_ob
                                                    ' regapp as well, which narrows them to this manhole
                                                    ' before the coordinate tests. No slope is
                                                    ' recomputed in this branch.
                                                    If podatak_micanje_kota = "KD" Then
                                                        ' Three filter entries: the LINE type, the _P regapp
                                                        ' and the oib_ob regapp.
                                                        Dim ico_lin As New ObjectIdCollection
                                                        Dim atb1(2) As TypedValue
                                                        atb1.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                                                        atb1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, br_ref.Layer & "_P"), 1)
                                                        atb1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_ob), 2)
                                                        Dim sfa2 As New SelectionFilter(atb1)
                                                        Dim edb2 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                        Dim pmsp2 As PromptSelectionResult = edb2.SelectAll(sfa2)
                                                        If pmsp2.Status = PromptStatus.OK Then
                                                            Dim sse2 As SelectionSet = pmsp2.Value
                                                            ico_lin = New ObjectIdCollection(sse2.GetObjectIds())
                                                            ' Each KD-side line is opened for write. The
                                                            ' implicit conversion to Line relies on the type
                                                            ' filter.
                                                            For Each br2 As Object In ico_lin
                                                                Dim br_obj2 As Entity = acTrans1.GetObject(br2, OpenMode.ForWrite)
                                                                Dim br_ref2 As Line = br_obj2

                                                                Dim i2 As Integer = 0
                                                                Dim rb02 As ResultBuffer = br_obj2.GetXDataForApplication(br_ref.Layer & "_P")
                                                                If rb02 Is Nothing Then
                                                                    acTrans1.Dispose()
                                                                    Return False
                                                                End If
                                                                ' These lines use the same six-item layout as those
                                                                ' in the KN branch.
                                                                For Each rb_obj2 As TypedValue In rb02
                                                                    If i2 = 1 Then linija_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 2 Then vrsta_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 3 Then konektor_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 4 Then tip_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 5 Then pomak_id = rb_obj2.Value.ToString
                                                                    If i2 = 6 Then pomak_id_tekst = rb_obj2.Value.ToString


                                                                    i2 = i2 + 1
                                                                Next
                                                                ' This is the same separator rewrite as in the other
                                                                ' branches.
                                                                Dim broj1 As Double = 0.6
                                                                If Mid(broj1.ToString, 2, 1) = "." Then
                                                                    linija_mjere = linija_mjere.Replace(",", ".")
                                                                    vrsta_mjere = vrsta_mjere.Replace(",", ".")
                                                                    konektor_mjere = konektor_mjere.Replace(",", ".")
                                                                    tip_mjere = tip_mjere.Replace(",", ".")
                                                                    pomak_id = pomak_id.Replace(",", ".")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(",", ".")
                                                                End If
                                                                If Mid(broj1.ToString, 2, 1) = "," Then
                                                                    linija_mjere = linija_mjere.Replace(".", ",")
                                                                    vrsta_mjere = vrsta_mjere.Replace(".", ",")
                                                                    konektor_mjere = konektor_mjere.Replace(".", ",")
                                                                    tip_mjere = tip_mjere.Replace(".", ",")
                                                                    pomak_id = pomak_id.Replace(".", ",")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(".", ",")
                                                                End If
                                                                ' LLS and DLS start 0.1 left and right of the KD
                                                                ' marker, at its Y, and only their starts move here.
                                                                ' The KT branch handles their other ends, which it
                                                                ' expects 0.1 to the side and 0.15 below the KT
                                                                ' marker.
                                                                If vrsta_mjere = "LLS" Then
                                                                    ' Example: a KD marker at X 100.00, Y 1001.20
                                                                    ' matches an LLS start at 99.90, 1001.20. A new axis
                                                                    ' of 1001.50 moves that start to 99.90, 1001.50.
                                                                    If Math.Round(br_ref2.StartPoint.Y, 2) = Math.Round(br_ref.Position.Y, 2) And Math.Round(br_ref2.StartPoint.X, 2) = Math.Round(br_ref.Position.X - 0.1, 2) Then
                                                                        br_ref2.StartPoint = New Point3d(br_ref.Position.X - 0.1, pozicija_os_y, 0)
                                                                    End If
                                                                End If
                                                                ' DLS is the mirror case, matched and moved at the
                                                                ' marker's X plus 0.1.
                                                                If vrsta_mjere = "DLS" Then
                                                                    If Math.Round(br_ref2.StartPoint.Y, 2) = Math.Round(br_ref.Position.Y, 2) And Math.Round(br_ref2.StartPoint.X, 2) = Math.Round(br_ref.Position.X + 0.1, 2) Then
                                                                        br_ref2.StartPoint = New Point3d(br_ref.Position.X + 0.1, pozicija_os_y, 0)
                                                                    End If
                                                                End If
                                                            Next

                                                        End If
                                                        Dim ico_tekst As New ObjectIdCollection
                                                        ' Three filter entries. The oib_ob regapp limits the
                                                        ' labels to this manhole.
                                                        Dim atb_tekst(2) As TypedValue
                                                        atb_tekst.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                                                        atb_tekst.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, br_ref.Layer & "_P"), 1)
                                                        atb_tekst.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_ob), 2)
                                                        Dim sfa_tekst As New SelectionFilter(atb_tekst)
                                                        Dim edb_t As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                        Dim pmsp_t As PromptSelectionResult = edb_t.SelectAll(sfa_tekst)
                                                        If pmsp_t.Status = PromptStatus.OK Then
                                                            Dim sse_t As SelectionSet = pmsp_t.Value
                                                            ico_tekst = New ObjectIdCollection(sse_t.GetObjectIds())
                                                            For Each br_t As Object In ico_tekst
                                                                ' Each label is opened for write and converted
                                                                ' implicitly to DBText.
                                                                Dim brt_obj As Entity = acTrans1.GetObject(br_t, OpenMode.ForWrite)
                                                                Dim br_reft As DBText = brt_obj

                                                                Dim i_t As Integer = 0
                                                                Dim rb0_t As ResultBuffer = brt_obj.GetXDataForApplication(br_ref.Layer & "_P")
                                                                If rb0_t Is Nothing Then
                                                                    acTrans1.Dispose()
                                                                    Return False
                                                                End If
                                                                For Each rb_obj_t As TypedValue In rb0_t
                                                                    If i_t = 1 Then linija_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 2 Then vrsta_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 3 Then konektor_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 4 Then tip_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 5 Then pomak_id = rb_obj_t.Value.ToString

                                                                    If i_t = 6 Then pomak_id_tekst = rb_obj_t.Value.ToString

                                                                    i_t = i_t + 1
                                                                Next
                                                                Dim broj_1 As Double = 0.6
                                                                If Mid(broj_1.ToString, 2, 1) = "." Then
                                                                    linija_mjere = linija_mjere.Replace(",", ".")
                                                                    vrsta_mjere = vrsta_mjere.Replace(",", ".")
                                                                    konektor_mjere = konektor_mjere.Replace(",", ".")
                                                                    tip_mjere = tip_mjere.Replace(",", ".")
                                                                    pomak_id = pomak_id.Replace(",", ".")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(",", ".")
                                                                End If
                                                                If Mid(broj_1.ToString, 2, 1) = "," Then
                                                                    linija_mjere = linija_mjere.Replace(".", ",")
                                                                    vrsta_mjere = vrsta_mjere.Replace(".", ",")
                                                                    konektor_mjere = konektor_mjere.Replace(".", ",")
                                                                    tip_mjere = tip_mjere.Replace(".", ",")
                                                                    pomak_id = pomak_id.Replace(".", ",")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(".", ",")
                                                                End If
                                                                ' In the KD branch, only TDI labels whose item 1
                                                                ' names this object are rewritten.
                                                                If vrsta_mjere = "TDI" And naziv_oib = linija_mjere Then
                                                                    ' The kote and dub terms cancel, which leaves the KT
                                                                    ' marker's Y minus the new KD axis Y. Example: KT
                                                                    ' 1004.00 and new KD 1001.20 give 2.80. The KT
                                                                    ' branch writes the same TDI label as new KT minus
                                                                    ' KD, so both sides keep it as the KT-to-KD
                                                                    ' difference.
                                                                    br_reft.TextString = lej_ob_pozicija.Y - lej_ob_pozicija_kote.Y + CDbl(dub) - (pozicija_os_y - lej_ob_pozicija_kote.Y + CDbl(dub))
                                                                    br_reft.TextString = Format(CDbl(br_reft.TextString), "0.00")
                                                                End If
                                                            Next
                                                            Dim prom_misl As String
                                                            prom_misl = pozicija_os_y - lej_ob_pozicija_kote.Y + CDbl(dub)
                                                            prom_misl = Format(CDbl(prom_misl), "0.00")
                                                            ' promjeni_podatke_ro receives the object name, the
                                                            ' KT Y read before any move, the new level and the
                                                            ' kind KD. As in the KN branch, it runs only when
                                                            ' the label search returned OK.
                                                            promjeni_podatke_ro(naziv_oib, lej_ob_pozicija.Y, pozicija, "KD", br_ref.Layer)
                                                        End If

                                                        ' The KD marker is moved last for the same reason as
                                                        ' in the KN branch: its lines were matched at the
                                                        ' old Y.
                                                        br_ref.Position = New Point3d(br_ref.Position.X, pozicija_os_y, 0)

                                                    End If

                                                    ' KU: outgoing lines start at the marker, so
                                                    ' StartPoint is tested and moved, which mirrors the
                                                    ' KN branch. Lines and labels are selected without
                                                    ' the oib_ob regapp.
                                                    If podatak_micanje_kota = "KU" Then
                                                        Dim ico_lin As New ObjectIdCollection
                                                        ' Two filter entries, as in the KN branch: the LINE
                                                        ' type and the _P regapp.
                                                        Dim atb1(1) As TypedValue
                                                        atb1.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                                                        atb1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, br_ref.Layer & "_P"), 1)
                                                        Dim sfa2 As New SelectionFilter(atb1)
                                                        Dim edb2 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                        Dim pmsp2 As PromptSelectionResult = edb2.SelectAll(sfa2)
                                                        If pmsp2.Status = PromptStatus.OK Then
                                                            Dim sse2 As SelectionSet = pmsp2.Value
                                                            ico_lin = New ObjectIdCollection(sse2.GetObjectIds())
                                                            ' In this branch the lines are opened for write
                                                            ' because their StartPoint is what moves.
                                                            For Each br2 As Object In ico_lin
                                                                Dim br_obj2 As Entity = acTrans1.GetObject(br2, OpenMode.ForWrite)
                                                                Dim br_ref2 As Line = br_obj2

                                                                Dim i2 As Integer = 0
                                                                Dim rb02 As ResultBuffer = br_obj2.GetXDataForApplication(br_ref.Layer & "_P")
                                                                If rb02 Is Nothing Then
                                                                    acTrans1.Dispose()
                                                                    Return False
                                                                End If
                                                                For Each rb_obj2 As TypedValue In rb02
                                                                    If i2 = 1 Then linija_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 2 Then vrsta_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 3 Then konektor_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 4 Then tip_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 5 Then pomak_id = rb_obj2.Value.ToString
                                                                    If i2 = 6 Then pomak_id_tekst = rb_obj2.Value.ToString


                                                                    i2 = i2 + 1
                                                                Next
                                                                Dim broj1 As Double = 0.6
                                                                If Mid(broj1.ToString, 2, 1) = "." Then
                                                                    linija_mjere = linija_mjere.Replace(",", ".")
                                                                    vrsta_mjere = vrsta_mjere.Replace(",", ".")
                                                                    konektor_mjere = konektor_mjere.Replace(",", ".")
                                                                    tip_mjere = tip_mjere.Replace(",", ".")
                                                                    pomak_id = pomak_id.Replace(",", ".")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(",", ".")
                                                                End If
                                                                If Mid(broj1.ToString, 2, 1) = "," Then
                                                                    linija_mjere = linija_mjere.Replace(".", ",")
                                                                    vrsta_mjere = vrsta_mjere.Replace(".", ",")
                                                                    konektor_mjere = konektor_mjere.Replace(".", ",")
                                                                    tip_mjere = tip_mjere.Replace(".", ",")
                                                                    pomak_id = pomak_id.Replace(".", ",")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(".", ",")
                                                                End If
                                                                ' mjesto and pomak_sj follow the same ID/OD rule as
                                                                ' in the KN branch, and pomak_id_m is overwritten
                                                                ' for each line.
                                                                Dim mjesto As String = "ID"
                                                                Dim pomak_sj As String = "0"
                                                                If tip_mjere = "ID" Or tip_mjere = "OD" Then
                                                                    mjesto = tip_mjere
                                                                    pomak_sj = pomak_id
                                                                Else
                                                                    mjesto = "ID"
                                                                    pomak_sj = "0"
                                                                End If
                                                                pomak_id_m = CDbl(pomak_sj) * 0.001
                                                                ' DEBS starts sit dubina_osi plus the offset below
                                                                ' the marker, which mirrors the KN branch's ends.
                                                                If vrsta_mjere = "DEBS" Then
                                                                    If Math.Round(br_ref2.StartPoint.Y, 2) = Math.Round(br_ref.Position.Y - dubina_osi - CDbl(pomak_sj) * 0.001, 2) And Math.Round(br_ref2.StartPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        ' Example: marker 1002.00, dubina_osi 0.1 and offset
                                                                        ' 0 give an old start of 1001.90. A new axis of
                                                                        ' 1002.35 puts the start at 1002.25.
                                                                        br_ref2.StartPoint = New Point3d(br_ref.Position.X, pozicija_os_y - dubina_osi - CDbl(pomak_sj) * 0.001, 0)
                                                                    End If
                                                                End If

                                                                ' DLC lines start on the marker. The start is moved
                                                                ' and the slope is recomputed.
                                                                If vrsta_mjere = "DLC" Then

                                                                    If Math.Round(br_ref2.StartPoint.Y, 2) = Math.Round(br_ref.Position.Y, 2) And Math.Round(br_ref2.StartPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        br_ref2.StartPoint = New Point3d(br_ref.Position.X, pozicija_os_y, 0)
                                                                        Dim jel_x As Double
                                                                        ' Here the run is measured from the marker to the
                                                                        ' line's EndPoint, which is the end that stays where
                                                                        ' it is.
                                                                        jel_x = Math.Abs((br_ref.Position.X - br_ref2.EndPoint.X) * jedinica)
                                                                        Dim pad2 As String
                                                                        ' The rise is EndPoint minus the new StartPoint.
                                                                        ' That is the same StartPoint-to-EndPoint direction
                                                                        ' as in the KN branch, so in both branches the sign
                                                                        ' follows the line's direction. Example: new start
                                                                        ' 1002.35, end 1001.70 and run 32.5 give -2.00.
                                                                        pad2 = Math.Round(100 * ((br_ref2.EndPoint.Y - pozicija_os_y) / jel_x), 2)
                                                                        ' povrsina now holds the KU-side slope, which the PC
                                                                        ' labels below read.
                                                                        povrsina = CDbl(pad2)
                                                                        ' The slope is passed to the same two helpers as in
                                                                        ' the KN branch.
                                                                        promjeni_podatke_CIJEVI(linija_mjere, povrsina, br_ref.Layer)
                                                                        promjeni_podatke_tekst_CIJEVI(linija_mjere, povrsina, br_ref.Layer & "_T_CIJEVI")
                                                                    End If

                                                                End If

                                                                ' DLC1 starts sit the offset below the marker and
                                                                ' keep that offset after the move.
                                                                If vrsta_mjere = "DLC1" Then
                                                                    If Math.Round(br_ref2.StartPoint.Y, 2) = Math.Round(br_ref.Position.Y - CDbl(pomak_sj) * 0.001, 2) And Math.Round(br_ref2.StartPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        br_ref2.StartPoint = New Point3d(br_ref.Position.X, pozicija_os_y - CDbl(pomak_sj) * 0.001, 0)
                                                                    End If
                                                                End If
                                                                If vrsta_mjere = "GLC" Then

                                                                    ' These are the same two GLC forms as in the KN
                                                                    ' branch, tested in the other order. Because either
                                                                    ' one is enough, the order does not change the
                                                                    ' result.
                                                                    If Math.Round(br_ref2.StartPoint.Y, 2) = Math.Round(br_ref.Position.Y + CDbl(konektor_mjere) * 0.001 - CDbl(pomak_sj) * 0.001 * 2, 2) And Math.Round(br_ref2.StartPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Or Math.Round(br_ref2.StartPoint.Y, 2) = Math.Round(br_ref.Position.Y + CDbl(konektor_mjere) * 0.001, 2) And Math.Round(br_ref2.StartPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        ' Example: konektor 300 on a new axis of 1002.35
                                                                        ' gives 1002.65 in the ID form.
                                                                        If mjesto = "ID" Then
                                                                            br_ref2.StartPoint = New Point3d(br_ref.Position.X, pozicija_os_y + CDbl(konektor_mjere) * 0.001, 0)
                                                                        End If
                                                                        If mjesto = "OD" Then
                                                                            ' Example: konektor 300 and offset 20 on 1002.35
                                                                            ' give 1002.61 in the OD form.
                                                                            br_ref2.StartPoint = New Point3d(br_ref.Position.X, pozicija_os_y + CDbl(konektor_mjere) * 0.001 - CDbl(pomak_sj) * 0.001 * 2, 0)
                                                                        End If

                                                                    End If
                                                                End If
                                                                If vrsta_mjere = "GLC1" Then

                                                                    ' These are the same two GLC1 forms as in the KN
                                                                    ' branch, in the other order.
                                                                    If Math.Round(br_ref2.StartPoint.Y, 2) = Math.Round(br_ref.Position.Y + (CDbl(konektor_mjere) * 0.001 - CDbl(pomak_sj) * 0.001), 2) And Math.Round(br_ref2.StartPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Or Math.Round(br_ref2.StartPoint.Y, 2) = Math.Round(br_ref.Position.Y + CDbl(konektor_mjere) * 0.001 + CDbl(pomak_sj) * 0.001, 2) And Math.Round(br_ref2.StartPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        ' Example: with konektor 300 and offset 20, a new
                                                                        ' axis of 1000.00 gives 1000.32 in the ID form and
                                                                        ' 1000.28 in the OD form.
                                                                        If mjesto = "ID" Then
                                                                            br_ref2.StartPoint = New Point3d(br_ref.Position.X, pozicija_os_y + (CDbl(konektor_mjere) * 0.001 + CDbl(pomak_sj) * 0.001), 0)
                                                                        End If
                                                                        If mjesto = "OD" Then
                                                                            br_ref2.StartPoint = New Point3d(br_ref.Position.X, pozicija_os_y + (CDbl(konektor_mjere) * 0.001 - CDbl(pomak_sj) * 0.001), 0)
                                                                        End If

                                                                    End If
                                                                End If
                                                            Next

                                                        End If
                                                        Dim ico_tekst As New ObjectIdCollection
                                                        ' Two filter entries. As in the KN branch, the
                                                        ' labels are searched without the oib_ob regapp.
                                                        Dim atb_tekst(1) As TypedValue
                                                        atb_tekst.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                                                        atb_tekst.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, br_ref.Layer & "_P"), 1)
                                                        Dim sfa_tekst As New SelectionFilter(atb_tekst)
                                                        Dim edb_t As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                        Dim pmsp_t As PromptSelectionResult = edb_t.SelectAll(sfa_tekst)
                                                        If pmsp_t.Status = PromptStatus.OK Then
                                                            Dim sse_t As SelectionSet = pmsp_t.Value
                                                            ico_tekst = New ObjectIdCollection(sse_t.GetObjectIds())
                                                            For Each br_t As Object In ico_tekst
                                                                ' Each label is opened for write and converted
                                                                ' implicitly to DBText.
                                                                Dim brt_obj As Entity = acTrans1.GetObject(br_t, OpenMode.ForWrite)
                                                                Dim br_reft As DBText = brt_obj

                                                                Dim i_t As Integer = 0
                                                                Dim rb0_t As ResultBuffer = brt_obj.GetXDataForApplication(br_ref.Layer & "_P")
                                                                If rb0_t Is Nothing Then
                                                                    acTrans1.Dispose()
                                                                    Return False
                                                                End If
                                                                For Each rb_obj_t As TypedValue In rb0_t
                                                                    If i_t = 1 Then linija_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 2 Then vrsta_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 3 Then konektor_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 4 Then tip_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 5 Then pomak_id = rb_obj_t.Value.ToString

                                                                    If i_t = 6 Then pomak_id_tekst = rb_obj_t.Value.ToString

                                                                    i_t = i_t + 1
                                                                Next
                                                                Dim broj_1 As Double = 0.6
                                                                If Mid(broj_1.ToString, 2, 1) = "." Then
                                                                    linija_mjere = linija_mjere.Replace(",", ".")
                                                                    vrsta_mjere = vrsta_mjere.Replace(",", ".")
                                                                    konektor_mjere = konektor_mjere.Replace(",", ".")
                                                                    tip_mjere = tip_mjere.Replace(",", ".")
                                                                    pomak_id = pomak_id.Replace(",", ".")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(",", ".")
                                                                End If
                                                                If Mid(broj_1.ToString, 2, 1) = "," Then
                                                                    linija_mjere = linija_mjere.Replace(".", ",")
                                                                    vrsta_mjere = vrsta_mjere.Replace(".", ",")
                                                                    konektor_mjere = konektor_mjere.Replace(".", ",")
                                                                    tip_mjere = tip_mjere.Replace(".", ",")
                                                                    pomak_id = pomak_id.Replace(".", ",")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(".", ",")
                                                                End If
                                                                ' TKU labels whose item 1 names this object take the
                                                                ' new level, formatted to two places.
                                                                If vrsta_mjere = "TKU" And naziv_oib = linija_mjere Then
                                                                    br_reft.TextString = pozicija
                                                                    br_reft.TextString = Format(CDbl(br_reft.TextString), "0.00")
                                                                End If
                                                                ' TDID labels are the KU counterpart of the TDIL
                                                                ' labels in the KN branch.
                                                                If vrsta_mjere = "TDID" And naziv_oib = linija_mjere Then
                                                                    ' The terms cancel as in the KN branch: KT marker Y
                                                                    ' minus the new axis Y, plus dubina_osi and the
                                                                    ' offset.
                                                                    br_reft.TextString = lej_ob_pozicija.Y - lej_ob_pozicija_kote.Y + CDbl(dub) - (pozicija_os_y - lej_ob_pozicija_kote.Y + CDbl(dub)) + dubina_osi + pomak_id_m
                                                                    br_reft.TextString = Format(CDbl(br_reft.TextString), "0.00")
                                                                End If
                                                                ' KTDID labels follow the KTDIL rule: pozicija less
                                                                ' dubina_osi and the offset. Example: 152.35, 0.1
                                                                ' and 0 give 152.25.
                                                                If vrsta_mjere = "KTDID" And naziv_oib = linija_mjere Then
                                                                    br_reft.TextString = pozicija - dubina_osi - pomak_id_m
                                                                    br_reft.TextString = Format(CDbl(br_reft.TextString), "0.00")
                                                                End If
                                                                ' In this branch the PC label is matched on
                                                                ' konektor_mjere, item 3. The KN branch matches it
                                                                ' on linija_mjere.
                                                                If vrsta_mjere = "PC" And naziv_oib = konektor_mjere Then

                                                                    br_reft.TextString = povrsina
                                                                    ' The same round_posto rule applies here: 2, 3 or 4
                                                                    ' decimals, and any other value keeps the plain
                                                                    ' culture-formatted Double.
                                                                    If round_posto = 2 Then
                                                                        br_reft.TextString = Format(CDbl(br_reft.TextString), "0.00")
                                                                    End If
                                                                    If round_posto = 3 Then
                                                                        br_reft.TextString = Format(CDbl(br_reft.TextString), "0.000")
                                                                    End If
                                                                    If round_posto = 4 Then
                                                                        br_reft.TextString = Format(CDbl(br_reft.TextString), "0.0000")
                                                                    End If
                                                                End If

                                                            Next
                                                            Dim prom_misl As String
                                                            ' Because pozicija_os_y is lok_br.Y plus pozicija
                                                            ' minus dub, both lok_br.Y and dub cancel, and
                                                            ' prom_misl comes out as pozicija. Example: pozicija
                                                            ' 152.347 gives 152.35 in a dot culture after the
                                                            ' next line.
                                                            prom_misl = pozicija_os_y - lok_br.Y + CDbl(dub)
                                                            prom_misl = Format(CDbl(prom_misl), "0.00")
                                                            ' This branch passes prom_misl, the two-decimal
                                                            ' string of pozicija_os_y - lok_br.Y +
                                                            ' dub. The KN and KD branches pass pozicija in this
                                                            ' position.
                                                            promjeni_podatke_ro(naziv_oib, lej_ob_pozicija.Y, prom_misl, "KU", br_ref.Layer)
                                                        End If


                                                        ' The KU marker is moved only after its lines and
                                                        ' labels were matched at its old level.
                                                        br_ref.Position = New Point3d(br_ref.Position.X, pozicija_os_y, 0)
                                                    End If
                                                    ' KT: only the LLS, DLS, SLS and TER lines are
                                                    ' adjusted. This branch recomputes no slope and does
                                                    ' not call promjeni_podatke_ro.
                                                    If podatak_micanje_kota = "KT" Then

                                                        Dim ico_lin As New ObjectIdCollection
                                                        ' Two filter entries: the LINE type and the _P
                                                        ' regapp, with no oib_ob narrowing.
                                                        Dim atb1(1) As TypedValue
                                                        atb1.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                                                        atb1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, br_ref.Layer & "_P"), 1)
                                                        Dim sfa2 As New SelectionFilter(atb1)
                                                        Dim edb2 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                        Dim pmsp2 As PromptSelectionResult = edb2.SelectAll(sfa2)
                                                        If pmsp2.Status = PromptStatus.OK Then
                                                            Dim sse2 As SelectionSet = pmsp2.Value
                                                            ico_lin = New ObjectIdCollection(sse2.GetObjectIds())
                                                            ' Each line is opened for write. Its ends are tested
                                                            ' against the KT marker's old position.
                                                            For Each br2 As Object In ico_lin
                                                                Dim br_obj2 As Entity = acTrans1.GetObject(br2, OpenMode.ForWrite)
                                                                Dim br_ref2 As Line = br_obj2

                                                                Dim i2 As Integer = 0
                                                                Dim rb02 As ResultBuffer = br_obj2.GetXDataForApplication(br_ref.Layer & "_P")
                                                                If rb02 Is Nothing Then
                                                                    acTrans1.Dispose()
                                                                    Return False
                                                                End If
                                                                For Each rb_obj2 As TypedValue In rb02
                                                                    If i2 = 1 Then linija_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 2 Then vrsta_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 3 Then konektor_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 4 Then tip_mjere = rb_obj2.Value.ToString
                                                                    If i2 = 5 Then pomak_id = rb_obj2.Value.ToString
                                                                    If i2 = 6 Then pomak_id_tekst = rb_obj2.Value.ToString
                                                                    i2 = i2 + 1
                                                                Next
                                                                ' This is the same separator rewrite as in the other
                                                                ' branches.
                                                                Dim broj1 As Double = 0.6
                                                                If Mid(broj1.ToString, 2, 1) = "." Then
                                                                    linija_mjere = linija_mjere.Replace(",", ".")
                                                                    vrsta_mjere = vrsta_mjere.Replace(",", ".")
                                                                    konektor_mjere = konektor_mjere.Replace(",", ".")
                                                                    tip_mjere = tip_mjere.Replace(",", ".")
                                                                    pomak_id = pomak_id.Replace(",", ".")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(",", ".")
                                                                End If
                                                                If Mid(broj1.ToString, 2, 1) = "," Then
                                                                    linija_mjere = linija_mjere.Replace(".", ",")
                                                                    vrsta_mjere = vrsta_mjere.Replace(".", ",")
                                                                    konektor_mjere = konektor_mjere.Replace(".", ",")
                                                                    tip_mjere = tip_mjere.Replace(".", ",")
                                                                    pomak_id = pomak_id.Replace(".", ",")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(".", ",")
                                                                End If
                                                                If vrsta_mjere = "LLS" Then

                                                                    ' LLS and DLS end 0.1 left or right of the KT marker
                                                                    ' and 0.15 below it. The end is moved with the
                                                                    ' marker and keeps that 0.15 drop. Example: new KT
                                                                    ' at 1004.50 puts the end at 1004.35.
                                                                    If Math.Round(br_ref2.EndPoint.Y, 2) = Math.Round(br_ref.Position.Y - 0.15, 2) And Math.Round(br_ref2.EndPoint.X, 2) = Math.Round(br_ref.Position.X - 0.1, 2) Then
                                                                        br_ref2.EndPoint = New Point3d(br_ref.Position.X - 0.1, pozicija_os_y - 0.15, 0)
                                                                    End If
                                                                End If
                                                                If vrsta_mjere = "DLS" Then
                                                                    ' DLS mirrors LLS, matched and moved at the marker's
                                                                    ' X plus 0.1.
                                                                    If Math.Round(br_ref2.EndPoint.Y, 2) = Math.Round(br_ref.Position.Y - 0.15, 2) And Math.Round(br_ref2.EndPoint.X, 2) = Math.Round(br_ref.Position.X + 0.1, 2) Then
                                                                        br_ref2.EndPoint = New Point3d(br_ref.Position.X + 0.1, pozicija_os_y - 0.15, 0)
                                                                    End If
                                                                End If
                                                                ' An SLS line ends exactly at the KT marker and
                                                                ' follows it with no offset.
                                                                If vrsta_mjere = "SLS" Then

                                                                    ' Example: a KT marker at 50.00, 1004.00 with a new
                                                                    ' axis of 1004.50 moves an SLS end from 1004.00 to
                                                                    ' 1004.50.
                                                                    If Math.Round(br_ref2.EndPoint.Y, 2) = Math.Round(br_ref.Position.Y, 2) And Math.Round(br_ref2.EndPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        br_ref2.EndPoint = New Point3d(br_ref.Position.X, pozicija_os_y, 0)
                                                                    End If
                                                                End If

                                                                ' A TER line may touch the marker with either end,
                                                                ' so both ends are tested on their own. A line with
                                                                ' both ends on the marker has both moved.
                                                                If vrsta_mjere = "TER" Then

                                                                    ' The start is tested and moved first, then the end.
                                                                    ' Each test uses the marker's old Y.
                                                                    If Math.Round(br_ref2.StartPoint.Y, 2) = Math.Round(br_ref.Position.Y, 2) And Math.Round(br_ref2.StartPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        br_ref2.StartPoint = New Point3d(br_ref.Position.X, pozicija_os_y, 0)
                                                                    End If
                                                                    If Math.Round(br_ref2.EndPoint.Y, 2) = Math.Round(br_ref.Position.Y, 2) And Math.Round(br_ref2.EndPoint.X, 2) = Math.Round(br_ref.Position.X, 2) Then
                                                                        br_ref2.EndPoint = New Point3d(br_ref.Position.X, pozicija_os_y, 0)
                                                                    End If

                                                                End If
                                                            Next

                                                        End If
                                                        Dim ico_tekst As New ObjectIdCollection
                                                        ' Two filter entries. The labels are searched
                                                        ' without the oib_ob regapp.
                                                        Dim atb_tekst(1) As TypedValue
                                                        atb_tekst.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                                                        atb_tekst.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, br_ref.Layer & "_P"), 1)
                                                        Dim sfa_tekst As New SelectionFilter(atb_tekst)
                                                        Dim edb_t As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                                        Dim pmsp_t As PromptSelectionResult = edb_t.SelectAll(sfa_tekst)
                                                        If pmsp_t.Status = PromptStatus.OK Then
                                                            Dim sse_t As SelectionSet = pmsp_t.Value
                                                            ico_tekst = New ObjectIdCollection(sse_t.GetObjectIds())
                                                            For Each br_t As Object In ico_tekst
                                                                ' Each label is opened for write and converted
                                                                ' implicitly to DBText.
                                                                Dim brt_obj As Entity = acTrans1.GetObject(br_t, OpenMode.ForWrite)
                                                                Dim br_reft As DBText = brt_obj

                                                                Dim i_t As Integer = 0
                                                                Dim rb0_t As ResultBuffer = brt_obj.GetXDataForApplication(br_ref.Layer & "_P")
                                                                If rb0_t Is Nothing Then
                                                                    acTrans1.Dispose()
                                                                    Return False
                                                                End If
                                                                For Each rb_obj_t As TypedValue In rb0_t
                                                                    If i_t = 1 Then linija_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 2 Then vrsta_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 3 Then konektor_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 4 Then tip_mjere = rb_obj_t.Value.ToString

                                                                    If i_t = 5 Then pomak_id = rb_obj_t.Value.ToString

                                                                    If i_t = 6 Then pomak_id_tekst = rb_obj_t.Value.ToString
                                                                    i_t = i_t + 1
                                                                Next
                                                                Dim broj_1 As Double = 0.6
                                                                If Mid(broj_1.ToString, 2, 1) = "." Then
                                                                    linija_mjere = linija_mjere.Replace(",", ".")
                                                                    vrsta_mjere = vrsta_mjere.Replace(",", ".")
                                                                    konektor_mjere = konektor_mjere.Replace(",", ".")
                                                                    tip_mjere = tip_mjere.Replace(",", ".")
                                                                    pomak_id = pomak_id.Replace(",", ".")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(",", ".")
                                                                End If
                                                                If Mid(broj_1.ToString, 2, 1) = "," Then
                                                                    linija_mjere = linija_mjere.Replace(".", ",")
                                                                    vrsta_mjere = vrsta_mjere.Replace(".", ",")
                                                                    konektor_mjere = konektor_mjere.Replace(".", ",")
                                                                    tip_mjere = tip_mjere.Replace(".", ",")
                                                                    pomak_id = pomak_id.Replace(".", ",")
                                                                    pomak_id_tekst = pomak_id_tekst.Replace(".", ",")
                                                                End If
                                                                ' The KT label shows the new level itself, formatted
                                                                ' to two places.
                                                                If vrsta_mjere = "TKT" And naziv_oib = linija_mjere Then
                                                                    br_reft.TextString = pozicija
                                                                    br_reft.TextString = Format(CDbl(br_reft.TextString), "0.00")
                                                                End If
                                                                If vrsta_mjere = "TDI" And naziv_oib = linija_mjere Then
                                                                    ' This is the new KT Y minus the KD marker's Y read
                                                                    ' before any move; the kote and dub terms cancel.
                                                                    ' Example: new KT 1004.50 and KD 1001.20 give 3.30.
                                                                    br_reft.TextString = pozicija_os_y - lej_ob_pozicija_kote.Y + CDbl(dub) - (lej_ob_pozicija_ostali.Y - lej_ob_pozicija_kote.Y + CDbl(dub))
                                                                    br_reft.TextString = Format(CDbl(br_reft.TextString), "0.00")
                                                                End If


                                                            Next
                                                            Dim prom_misl As String
                                                            prom_misl = pozicija_os_y - lej_ob_pozicija_kote.Y + CDbl(dub)
                                                            prom_misl = Format(CDbl(prom_misl), "0.00")
                                                        End If

                                                        ' The KT marker is moved last, after its terrain and
                                                        ' side lines were matched at the old Y.
                                                        br_ref.Position = New Point3d(br_ref.Position.X, pozicija_os_y, 0)
                                                    End If
                                                End If
                                            End If

                                        Next
                                    End If
                                Next

                            End If
                            ' This commits this profile's moves and label changes before the next
                            ' listed profile opens its own transaction. That is why a failure on a
                            ' later profile cannot undo this one.
                            acTrans1.Commit()
                            ' The transaction is disposed right after the commit, and the Using
                            ' block ends immediately after.
                            acTrans1.Dispose()
                        End Using
                    End If
                Next
            End If
        End If
        ' Every exit, including this normal end, returns False, so the result does not show
        ' whether anything moved.
        Return False
    End Function
End Module
