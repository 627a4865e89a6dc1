' Moves part of a channel onto another channel in the active drawing, with the split point given
' by a key. It selects every entity carrying the application's XData on either channel layer,
' "ESS_KANAL_" & broj_s or "ESS_KANAL_" & broj_s1. It reads each entity's 31-slot XData record and
' locates the entity's slot-1 key in the ";"-separated list oibovi_kanala_cijev. Pipes (Lines) and
' shaft blocks at or after the split position are re-layered and get new XData. Integer flags set
' while walking the entities then decide which circle, palette-row and text helpers run after the
' loop. All drawing edits share one transaction, which is committed at the end.
Imports System.Runtime.InteropServices


Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Bricscad.EditorInput
Imports Bricscad.Internal
Imports ESSADO20

Partial Module Module1


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''' FUNKCIJE ZA KANALE

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' REKONEKT SUBOVI
    Public Function crtanje_i_farbanje_cijevi_za_rekonekt(oibovi_kanala_cijev As String, podatak1_cijev As String, stacionaza_okna As String, broj_s As String, broj_s1 As String, tocka_okna As Point3d, oibovi_kanala_okna As String)

        ' Flags carried across every entity of the loop. desni_prolaz_cijev set to 1 asks for full
        ' text, circle and palette cleanup of broj_s; set to 2 it asks for circle and palette
        ' removal only. lijevi_prolaz_cijev = 1 selects the single-list update after the loop
        ' instead of the two-sided one.
        Dim desni_prolaz_cijev, lijevi_prolaz_cijev As Integer
        desni_prolaz_cijev = 0
        lijevi_prolaz_cijev = 0
        ' Set to 1 once a shaft block on either layer has been split or erased. It stops the
        ' after-loop branch that rebuilds the broj_s circle a second time.
        Dim flajzic_za_poznavanje_ako_je_kanal_razdvojen As Integer
        flajzic_za_poznavanje_ako_je_kanal_razdvojen = 0
        Dim stacionaze_lista() As String
        ' XData slot variables start as "0" and are declared outside the entity loop. A record
        ' shorter than 31 slots therefore leaves the missing ones at the previous entity's value,
        ' or at "0" for the first entity.
        Dim id_indikator, id_indikator_13, auto_id As String
        id_indikator = "0"
        id_indikator_13 = "0"
        auto_id = "0"

        Dim vrsta_cijevi_kanala As String
        vrsta_cijevi_kanala = "0"


        Dim marker_brisana_cijev As String
        marker_brisana_cijev = "0"


        ' Slot holders filled from slots 1 to 30 of each entity's record and written back in the
        ' same order whenever XData is replaced.
        Dim vrsta_podzemnog_objekta, stacionaza, presjek_cijevi, visina, sirina, pored_ceste, materijal_cijevi, tip_poklopca_savitljivost As String
        vrsta_podzemnog_objekta = "0"
        stacionaza = "0"
        presjek_cijevi = "0"
        visina = "0"
        sirina = "0"
        pored_ceste = "0"
        materijal_cijevi = "0"
        tip_poklopca_savitljivost = "0"

        Dim dubina1, dubina2, oibovi_okana, Sifra_projekta, Svrha_projekta, Broj_kanala, Tip_kanala, RO_A, ODLICNA_TOCKA_A, Ime_RO_A, Gradjevinska_dozvola_A_OKNA, sifra_objekta, sifra_trase, ZICANO_ODVODNO, Duz_naziv_kanala, Red_broj_crpne_stanice, Broj_poklopcaA, broj_krugova_kanala As String
        dubina1 = "0"
        dubina2 = "0"
        oibovi_okana = "0"
        Sifra_projekta = "0"
        Svrha_projekta = "0"
        Broj_kanala = "0"
        Tip_kanala = "0"
        RO_A = "0"
        ODLICNA_TOCKA_A = "0"
        Ime_RO_A = "0"
        Gradjevinska_dozvola_A_OKNA = "0"
        sifra_objekta = "0"
        sifra_trase = "0"
        ZICANO_ODVODNO = "0"
        Duz_naziv_kanala = "0"
        Red_broj_crpne_stanice = "0"
        Broj_poklopcaA = "0"
        broj_krugova_kanala = "0"

        Dim doc As Document
        ' All work targets the active MDI document; the selection and the transaction both use its
        ' database and editor.
        doc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database
        db = doc.Database
        Dim lista_stacionaza As String = (oibovi_kanala_cijev)
        ' Splits the channel's key list on ";" with no trimming, so " B" and "B" are different
        ' keys. An empty input yields a one-element array holding "".
        stacionaze_lista = lista_stacionaza.Split(";")
        Dim stacionaza_od_okna As String = (podatak1_cijev)

        Dim redni_broj_elem_od_podatak1_cijev = 0
        Dim lista_br_prolaz_stacionaza = 0

        ' Finds the split position: the index of podatak1_cijev in the key list. If the key occurs
        ' more than once the last index wins; if it is absent the index stays 0. Example: list
        ' "A;B;C;D" with podatak1_cijev "B" gives 1.
        For i = 0 To UBound(stacionaze_lista)
            If stacionaze_lista(i) = stacionaza_od_okna Then

                redni_broj_elem_od_podatak1_cijev = i


            End If
        Next

        ' A single transaction covers every entity edit below. The Finally block disposes it on
        ' every exit, so an exception before the commit discards the drawing changes.
        Dim tr = db.TransactionManager.StartTransaction()



        Try

            Dim ids = New ObjectIdCollection()
            ' Five slots, 0 to 4. The app-name test is ANDed with the bracketed OR of the two
            ' layer names. Entities must carry ElneVo data and lie on either the source layer or
            ' the target layer.
            Dim typedValues(4) As TypedValue
            ' The regapp test and the bracketed layer OR are separate top-level conditions of the
            ' filter, and a selection filter ANDs those implicitly.
            typedValues.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
            typedValues.SetValue(New TypedValue(DxfCode.Operator, "<or"), 1)
            typedValues.SetValue(New TypedValue(DxfCode.LayerName, "ESS_KANAL_" & broj_s), 2)
            typedValues.SetValue(New TypedValue(DxfCode.LayerName, "ESS_KANAL_" & broj_s1), 3)

            typedValues.SetValue(New TypedValue(DxfCode.Operator, "or>"), 4)

            ' SelectAll applies the filter to the whole drawing without prompting the user. When
            ' nothing matches, the status is not OK, the processing block is skipped and the empty
            ' transaction is still committed.
            Dim filter = New SelectionFilter(typedValues)
            Dim ed As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            Dim selRes = ed.SelectAll(filter)

            'RekonektV01____________________________________________________________________________________________________________________________________________
            If selRes.Status = PromptStatus.OK Then
                Dim selSet = selRes.Value

                ' Copies the selected ids so they can be opened one by one inside the transaction.
                ids = New ObjectIdCollection(selSet.GetObjectIds())


                Dim obj
                Dim ent As Entity

                VARIJABLA_MOVE = ""
                For Each obj In ids
                    ' Opened for write because both Lines and BlockReferences may have their
                    ' layer, geometry or XData replaced below.
                    ent = tr.GetObject(obj, OpenMode.ForWrite)

                    Dim ix = 0
                    ' The record is read through the application name, so slot 0 of the buffer is
                    ' that name and the data slots start at 1.
                    Dim rb = ent.GetXDataForApplication("ESScad")

                    ' One selected entity without this record aborts the whole call. Disposing the
                    ' uncommitted transaction drops edits already made to earlier entities, and
                    ' the call returns False.
                    If rb Is Nothing Then
                        tr.Dispose()
                        Return False
                    End If

                    ' Maps each TypedValue to a variable by its position in the record. Values
                    ' past slot 30 are read but ignored, and every value is stored as text via
                    ' ToString.
                    For Each tv As TypedValue In rb
                        If ix = 1 Then RO_A = tv.Value.ToString
                        If ix = 2 Then vrsta_podzemnog_objekta = tv.Value.ToString
                        If ix = 3 Then stacionaza = tv.Value.ToString
                        If ix = 4 Then Svrha_projekta = tv.Value.ToString
                        If ix = 5 Then visina = tv.Value.ToString
                        If ix = 6 Then dubina1 = tv.Value.ToString
                        If ix = 7 Then dubina2 = tv.Value.ToString
                        If ix = 8 Then sirina = tv.Value.ToString
                        If ix = 9 Then pored_ceste = tv.Value.ToString
                        If ix = 10 Then ODLICNA_TOCKA_A = tv.Value.ToString
                        If ix = 11 Then Gradjevinska_dozvola_A_OKNA = tv.Value.ToString
                        If ix = 12 Then sifra_objekta = tv.Value.ToString
                        If ix = 13 Then sifra_trase = tv.Value.ToString
                        If ix = 14 Then ZICANO_ODVODNO = tv.Value.ToString
                        If ix = 15 Then Duz_naziv_kanala = tv.Value.ToString
                        If ix = 16 Then Red_broj_crpne_stanice = tv.Value.ToString
                        If ix = 17 Then Broj_poklopcaA = tv.Value.ToString
                        If ix = 18 Then Ime_RO_A = tv.Value.ToString
                        If ix = 19 Then Broj_kanala = tv.Value.ToString
                        If ix = 20 Then Tip_kanala = tv.Value.ToString
                        If ix = 21 Then id_indikator = tv.Value.ToString
                        If ix = 22 Then oibovi_okana = tv.Value.ToString
                        If ix = 23 Then broj_krugova_kanala = tv.Value.ToString
                        If ix = 24 Then id_indikator_13 = tv.Value.ToString
                        If ix = 25 Then vrsta_cijevi_kanala = tv.Value.ToString
                        If ix = 26 Then presjek_cijevi = tv.Value.ToString
                        If ix = 27 Then marker_brisana_cijev = tv.Value.ToString
                        If ix = 28 Then materijal_cijevi = tv.Value.ToString
                        If ix = 29 Then tip_poklopca_savitljivost = tv.Value.ToString
                        If ix = 30 Then auto_id = tv.Value.ToString

                        ix = ix + 1
                    Next


                    ' Detects the current culture's decimal separator by formatting 0.6. The
                    ' second character is "." in an invariant-style culture and "," in a comma
                    ' culture.
                    Dim NE_CIP As Double = 0.6

                    ' In a "." culture every slot has its commas replaced with dots, so a stored
                    ' "12,5" becomes "12.5". The swap covers identifiers and free text as well as
                    ' numbers.
                    If Mid(NE_CIP.ToString, 2, 1) = "." Then
                        vrsta_podzemnog_objekta = vrsta_podzemnog_objekta.Replace(",", ".")
                        stacionaza = stacionaza.Replace(",", ".")
                        Svrha_projekta = Svrha_projekta.Replace(",", ".")
                        visina = visina.Replace(",", ".")
                        dubina1 = dubina1.Replace(",", ".")
                        dubina2 = dubina2.Replace(",", ".")
                        sirina = sirina.Replace(",", ".")
                        pored_ceste = pored_ceste.Replace(",", ".")
                        ODLICNA_TOCKA_A = ODLICNA_TOCKA_A.Replace(",", ".")
                        Gradjevinska_dozvola_A_OKNA = Gradjevinska_dozvola_A_OKNA.Replace(",", ".")
                        sifra_objekta = sifra_objekta.Replace(",", ".")
                        sifra_trase = sifra_trase.Replace(",", ".")
                        ZICANO_ODVODNO = ZICANO_ODVODNO.Replace(",", ".")
                        Duz_naziv_kanala = Duz_naziv_kanala.Replace(",", ".")
                        Red_broj_crpne_stanice = Red_broj_crpne_stanice.Replace(",", ".")
                        Broj_poklopcaA = Broj_poklopcaA.Replace(",", ".")
                        Ime_RO_A = Ime_RO_A.Replace(",", ".")
                        Broj_kanala = Broj_kanala.Replace(",", ".")
                        Tip_kanala = Tip_kanala.Replace(",", ".")
                        id_indikator = id_indikator.Replace(",", ".")
                        oibovi_okana = oibovi_okana.Replace(",", ".")
                        broj_krugova_kanala = broj_krugova_kanala.Replace(",", ".")
                        id_indikator_13 = id_indikator_13.Replace(",", ".")
                        vrsta_cijevi_kanala = vrsta_cijevi_kanala.Replace(",", ".")
                        presjek_cijevi = presjek_cijevi.Replace(",", ".")
                        marker_brisana_cijev = marker_brisana_cijev.Replace(",", ".")
                        materijal_cijevi = materijal_cijevi.Replace(",", ".")
                        tip_poklopca_savitljivost = tip_poklopca_savitljivost.Replace(",", ".")
                        auto_id = auto_id.Replace(",", ".")

                    End If
                    ' In a "," culture the opposite swap runs, so "12.5" becomes "12,5". Because
                    ' RO_A is swapped too, the entries of oibovi_kanala_cijev must already use
                    ' this culture's separator to match it.
                    If Mid(NE_CIP.ToString, 2, 1) = "," Then
                        vrsta_podzemnog_objekta = vrsta_podzemnog_objekta.Replace(".", ",")
                        stacionaza = stacionaza.Replace(".", ",")
                        Svrha_projekta = Svrha_projekta.Replace(".", ",")
                        visina = visina.Replace(".", ",")
                        dubina1 = dubina1.Replace(".", ",")
                        dubina2 = dubina2.Replace(".", ",")
                        sirina = sirina.Replace(".", ",")
                        pored_ceste = pored_ceste.Replace(".", ",")
                        ODLICNA_TOCKA_A = ODLICNA_TOCKA_A.Replace(".", ",")
                        Gradjevinska_dozvola_A_OKNA = Gradjevinska_dozvola_A_OKNA.Replace(".", ",")
                        sifra_objekta = sifra_objekta.Replace(".", ",")
                        sifra_trase = sifra_trase.Replace(".", ",")
                        ZICANO_ODVODNO = ZICANO_ODVODNO.Replace(".", ",")
                        Duz_naziv_kanala = Duz_naziv_kanala.Replace(".", ",")
                        Red_broj_crpne_stanice = Red_broj_crpne_stanice.Replace(".", ",")
                        Broj_poklopcaA = Broj_poklopcaA.Replace(".", ",")
                        Ime_RO_A = Ime_RO_A.Replace(".", ",")
                        Broj_kanala = Broj_kanala.Replace(".", ",")
                        Tip_kanala = Tip_kanala.Replace(".", ",")
                        id_indikator = id_indikator.Replace(".", ",")
                        oibovi_okana = oibovi_okana.Replace(".", ",")
                        broj_krugova_kanala = broj_krugova_kanala.Replace(".", ",")
                        id_indikator_13 = id_indikator_13.Replace(".", ",")
                        vrsta_cijevi_kanala = vrsta_cijevi_kanala.Replace(".", ",")
                        presjek_cijevi = presjek_cijevi.Replace(".", ",")
                        marker_brisana_cijev = marker_brisana_cijev.Replace(".", ",")
                        materijal_cijevi = materijal_cijevi.Replace(".", ",")
                        tip_poklopca_savitljivost = tip_poklopca_savitljivost.Replace(".", ",")
                        auto_id = auto_id.Replace(".", ",")
                    End If

                    Dim trenutno_zapisan_br_kruga_cijev = 0
                    Dim nije_nadjeno = 0
                    ' Finds the position of this entity's slot-1 key in the same key list, last
                    ' occurrence winning. nije_nadjeno records whether any match exists at all,
                    ' since position 0 alone cannot tell a match at the first entry from no match.
                    For i = 0 To UBound(stacionaze_lista)
                        If stacionaze_lista(i) = RO_A Then

                            trenutno_zapisan_br_kruga_cijev = i
                            nije_nadjeno = 1
                        End If

                    Next


                    ' Entities whose key is not in the channel's list are left untouched.
                    If nije_nadjeno = 0 Then

                    Else

                        'selektiranje
                        Dim lin As Line
                        ' TryCast yields Nothing for non-Line entities, so the pipe branch is
                        ' skipped for blocks and other types.
                        lin = TryCast(ent, Line)
                        Dim poc_tocka_cijevi, pomocna_tocka As Point3d
                        ' Copy of the shaft point, passed to the text helper as the pipe's new
                        ' end.
                        pomocna_tocka = New Point3d(tocka_okna.X, tocka_okna.Y, tocka_okna.Z)
                        If lin IsNot Nothing Then


                            ' The start point is captured before the end point is moved, and it is
                            ' passed to the text helper together with the new end.
                            poc_tocka_cijevi = New Point3d(lin.StartPoint.X, lin.StartPoint.Y, lin.StartPoint.Z)
                            'Cijevi 

                            If vrsta_podzemnog_objekta = "CIJEV" Then

                                'brisi zatim crtaj cijev


                                If RO_A = podatak1_cijev Then

                                    ' Only the pipe whose own key equals the split key is
                                    ' reconnected. Its end point is moved onto the shaft point and
                                    ' it is put on the target channel's layer.
                                    lin.EndPoint = tocka_okna

                                    lin.Layer = "ESS_KANAL_" & broj_s1
                                    'pozovi novu funkciju za tekstove

                                    brisi_tekst_cijevi_rekonekt("ESS_KANAL_" & broj_s, podatak1_cijev)
                                    ' The old text is removed from the source layer first, then
                                    ' redrawn on the target layer. The redraw uses the pipe's
                                    ' height, roadside and width slots and its start and new end
                                    ' points.
                                    crtaj_tekst_cijevi_rekonekt("ESS_KANAL_" & broj_s1, podatak1_cijev, visina, pored_ceste, poc_tocka_cijevi, pomocna_tocka, sirina)

                                    'promjeni xdata

                                    Dim xdata_vrijednosti(30) As TypedValue
                                    ' The full 31-slot record is rebuilt because assigning XData
                                    ' replaces the whole record for the application. Omitting a
                                    ' slot would shift every later one.
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RO_A), 1)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrsta_podzemnog_objekta), 2)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, stacionaza), 3)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Svrha_projekta), 4)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, visina), 5)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, dubina1), 6)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, dubina2), 7)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sirina), 8)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pored_ceste), 9)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ODLICNA_TOCKA_A), 10)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Gradjevinska_dozvola_A_OKNA), 11)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sifra_objekta), 12)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sifra_trase), 13)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ZICANO_ODVODNO), 14)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Duz_naziv_kanala), 15)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Red_broj_crpne_stanice), 16)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Broj_poklopcaA), 17)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Ime_RO_A), 18)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Broj_kanala), 19)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Tip_kanala), 20)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, id_indikator), 21)
                                    ' Slot 22 is overwritten with the target channel number
                                    ' instead of the value read, so the pipe's record now names
                                    ' broj_s1.
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, broj_s1.ToString), 22)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, broj_krugova_kanala), 23)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, id_indikator_13), 24)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrsta_cijevi_kanala), 25)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, presjek_cijevi), 26)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, marker_brisana_cijev), 27)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, materijal_cijevi), 28)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, tip_poklopca_savitljivost), 29)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, auto_id), 30)
                                    Dim cijev_xdata As ResultBuffer = New ResultBuffer(xdata_vrijednosti)
                                    ' Assigning XData replaces the ElneVo record as a whole, so
                                    ' every slot has to be supplied.
                                    lin.XData = cijev_xdata

                                End If

                                'ispod________________(dio kada cijev ostaje tamo gdje je)__________________________________________________________________________________________________
                                If trenutno_zapisan_br_kruga_cijev > redni_broj_elem_od_podatak1_cijev Then
                                    'KRUG_LEJERV01_________________________________________________________________________________________________________________________________________-

                                    lin.Layer = "ESS_KANAL_" & broj_s1

                                    'promjeni xdata
                                    Dim xdata_vrijednosti(30) As TypedValue
                                    ' Pipes positioned after the split key move to the target
                                    ' channel with slot 22 set to broj_s1, while pipes before it
                                    ' stay where they are. Example: list "A;B;C;D" with split key
                                    ' "B" at index 1 moves C and D, keeps A, and leaves B to the
                                    ' branch above. B is not rewritten twice because its index is
                                    ' not greater than 1.
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RO_A), 1)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrsta_podzemnog_objekta), 2)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, stacionaza), 3)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Svrha_projekta), 4)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, visina), 5)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, dubina1), 6)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, dubina2), 7)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sirina), 8)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pored_ceste), 9)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ODLICNA_TOCKA_A), 10)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Gradjevinska_dozvola_A_OKNA), 11)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sifra_objekta), 12)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sifra_trase), 13)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ZICANO_ODVODNO), 14)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Duz_naziv_kanala), 15)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Red_broj_crpne_stanice), 16)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Broj_poklopcaA), 17)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Ime_RO_A), 18)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Broj_kanala), 19)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Tip_kanala), 20)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, id_indikator), 21)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, broj_s1.ToString), 22)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, broj_krugova_kanala), 23)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, id_indikator_13), 24)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrsta_cijevi_kanala), 25)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, presjek_cijevi), 26)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, marker_brisana_cijev), 27)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, materijal_cijevi), 28)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, tip_poklopca_savitljivost), 29)
                                    xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, auto_id), 30)
                                    Dim cijev_xdata As ResultBuffer = New ResultBuffer(xdata_vrijednosti)
                                    ' Same full-record replacement as for the reconnected pipe;
                                    ' slots other than 22 are written back unchanged.
                                    lin.XData = cijev_xdata


                                End If

                            End If
                        End If
                        ' Blocks are handled separately from Lines. A shaft block gets its channel
                        ' lists edited, and it may be erased or moved to another layer.
                        If TypeOf (ent) Is BlockReference AndAlso Not ent Is Nothing Then
                            Dim je_selektirano_oknoA As BlockReference = DirectCast(ent, BlockReference)

                            If vrsta_podzemnog_objekta = "REVIZIJSKO OKNO" Then

                                If je_selektirano_oknoA.Layer = "ESS_KANAL_" & broj_s Then

                                    ' Both parts hold only when the split key is the second list
                                    ' entry and this shaft's key is the first. Example: list
                                    ' "A;B;C" with split key "B" affects the shaft keyed "A". And
                                    ' evaluates both operands, which is harmless here.
                                    If redni_broj_elem_od_podatak1_cijev = 1 And trenutno_zapisan_br_kruga_cijev < redni_broj_elem_od_podatak1_cijev Then


                                        ' No ";" in slot 22 means the shaft lists a single
                                        ' channel. Such a shaft on the source layer is erased
                                        ' instead of edited.
                                        If InStr(1, oibovi_okana, ";") = 0 Then


                                            'brisi krug okna ako se cijev nalazi 

                                            je_selektirano_oknoA.Erase()

                                            ' Erasing the only-channel shaft requests full source
                                            ' cleanup after this entity, the single-list update
                                            ' after the loop, and marks the split as handled.
                                            desni_prolaz_cijev = 1
                                            lijevi_prolaz_cijev = 1
                                            flajzic_za_poznavanje_ako_je_kanal_razdvojen = 1

                                        Else
                                            ' Slots 22 and 23 are parallel ";" lists. Each entry
                                            ' equal to broj_s is dropped from both, keeping pairs
                                            ' aligned by index. Example: "5;7;9" with "x;y;z" and
                                            ' broj_s "7" gives "5;9" and "x;z". Slot 23 needs at
                                            ' least as many entries as slot 22. If every entry
                                            ' equals broj_s, both slots keep their original text.
                                            Dim stac_lista() As String = oibovi_okana.Split(";")
                                            Dim stac_lista_TR() As String = broj_krugova_kanala.Split(";")
                                            Dim brojac = 0
                                            For i = 0 To UBound(stac_lista)

                                                If stac_lista(i) <> broj_s Then

                                                    If brojac = 0 Then
                                                        oibovi_okana = stac_lista(i)
                                                        broj_krugova_kanala = stac_lista_TR(i)
                                                    Else

                                                        oibovi_okana = oibovi_okana & ";" & stac_lista(i)
                                                        broj_krugova_kanala = broj_krugova_kanala & ";" & stac_lista_TR(i)

                                                    End If

                                                    brojac = brojac + 1
                                                End If
                                            Next



                                            ' The shaft's record is replaced with the filtered
                                            ' lists in slots 22 and 23; the other slots are
                                            ' written back as read.
                                            Dim xdata_vrijednosti(30) As TypedValue
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RO_A), 1)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrsta_podzemnog_objekta), 2)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, stacionaza), 3)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Svrha_projekta), 4)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, visina), 5)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, dubina1), 6)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, dubina2), 7)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sirina), 8)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pored_ceste), 9)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ODLICNA_TOCKA_A), 10)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Gradjevinska_dozvola_A_OKNA), 11)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sifra_objekta), 12)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sifra_trase), 13)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ZICANO_ODVODNO), 14)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Duz_naziv_kanala), 15)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Red_broj_crpne_stanice), 16)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Broj_poklopcaA), 17)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Ime_RO_A), 18)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Broj_kanala), 19)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Tip_kanala), 20)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, id_indikator), 21)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oibovi_okana), 22)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, broj_krugova_kanala), 23)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, id_indikator_13), 24)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrsta_cijevi_kanala), 25)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, presjek_cijevi), 26)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, marker_brisana_cijev), 27)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, materijal_cijevi), 28)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, tip_poklopca_savitljivost), 29)
                                            xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, auto_id), 30)
                                            Dim cijev_xdata As ResultBuffer = New ResultBuffer(xdata_vrijednosti)
                                            je_selektirano_oknoA.XData = cijev_xdata


                                            'ako cijevi nestane a krug nebi promjeni podatke i id (bitno)!! 
                                            flajzic_za_poznavanje_ako_je_kanal_razdvojen = 1
                                            ' desni_prolaz_cijev is left at 0 here, so only the
                                            ' single-list update after the loop runs for this
                                            ' case, not the post-entity cleanup.
                                            lijevi_prolaz_cijev = 1


                                            ' The source channel's circle is removed through the
                                            ' helper while the shaft itself survives on another
                                            ' channel.
                                            Call brisanje_kruga_kanala_rekonekt(broj_s)

                                            ' Removes the first palette row whose first column
                                            ' equals broj_s, plus the same index of
                                            ' LISTA_slike_UZDUZNOG, which is kept parallel to the
                                            ' rows by index. Exit For is needed because the loop
                                            ' bound was fixed before RemoveAt shortened the list.
                                            ' The palette and image list are not part of the
                                            ' transaction.
                                            For i = 0 To mypalleteWD.ListView1.Items.Count - 1
                                                If mypalleteWD.ListView1.Items(i).SubItems(0).Text = broj_s Then

                                                    mypalleteWD.ListView1.Items.RemoveAt(i)
                                                    LISTA_slike_UZDUZNOG.RemoveAt(i)
                                                    Exit For
                                                End If
                                            Next


                                            'kod rekonekta N0 potrebno je kreirati lejere kanala za T i RO
                                            Dim nasa_cijev_brisana_uz_RO As String = "1"

                                            ' The shaft is re-homed to the first channel left in
                                            ' slot 22. "5;9" gives "5" and a single "5" stays "5".
                                            If InStr(1, oibovi_okana, ";") = 0 Then
                                                nasa_cijev_brisana_uz_RO = oibovi_okana
                                            Else
                                                Dim lista_oiba() As String = oibovi_okana.Split(";")
                                                nasa_cijev_brisana_uz_RO = lista_oiba(0)
                                            End If

                                            ' Layers are created for the shaft's new channel
                                            ' first, including the _T_RO and _T_RO1 variants. The
                                            ' RO texts are then moved from the source layer, and
                                            ' the block's own layer is switched last.
                                            kreiraj_lejer("ESS_KANAL_" & nasa_cijev_brisana_uz_RO & "_T_RO")
                                            kreiraj_lejer("ESS_KANAL_" & nasa_cijev_brisana_uz_RO & "_T_RO1")

                                            kreiraj_lejer_rekonekt("ESS_KANAL_" & nasa_cijev_brisana_uz_RO, nasa_cijev_brisana_uz_RO)

                                            'novi lejer
                                            promjena_TEKST_RO_ime_RO_A_lejer("ESS_KANAL_" & broj_s, RO_A, Ime_RO_A, nasa_cijev_brisana_uz_RO)

                                            mjenjaj_lejer_tekst_ro1_rekonekt(RO_A, broj_s, nasa_cijev_brisana_uz_RO)
                                            'novi lejer
                                            mjenjaj_TEKST_RO_lejer("ESS_KANAL_" & broj_s, RO_A, Ime_RO_A, nasa_cijev_brisana_uz_RO)
                                            je_selektirano_oknoA.Layer = "ESS_KANAL_" & nasa_cijev_brisana_uz_RO

                                        End If
                                    End If

                                Else

                                    ' The same first-and-second-position case for a shaft already
                                    ' on the target layer. Here the shaft is kept, and only the
                                    ' source circle and row are dropped after this entity.
                                    If redni_broj_elem_od_podatak1_cijev = 1 And trenutno_zapisan_br_kruga_cijev < redni_broj_elem_od_podatak1_cijev Then

                                        ' 2 selects the circle-only cleanup below. Setting
                                        ' lijevi_prolaz_cijev to 1 selects the single-list update
                                        ' after the loop.
                                        desni_prolaz_cijev = 2
                                        lijevi_prolaz_cijev = 1

                                        If InStr(1, oibovi_okana, ";") = 0 Then
                                            ' A single-channel shaft on the target layer gets slot
                                            ' 22 replaced with broj_s1, and slot 23 is left as
                                            ' read.
                                            oibovi_okana = broj_s1
                                        Else
                                            ' Multi-channel case: drops broj_s from slots 22 and
                                            ' 23 in step, exactly as for the shaft on the source
                                            ' layer.
                                            Dim stac_lista() As String = oibovi_okana.Split(";")
                                            Dim stac_lista_TR() As String = broj_krugova_kanala.Split(";")
                                            Dim brojac = 0
                                            For i = 0 To UBound(stac_lista)

                                                If stac_lista(i) <> broj_s Then

                                                    If brojac = 0 Then
                                                        oibovi_okana = stac_lista(i)
                                                        broj_krugova_kanala = stac_lista_TR(i)
                                                    Else

                                                        oibovi_okana = oibovi_okana & ";" & stac_lista(i)
                                                        broj_krugova_kanala = broj_krugova_kanala & ";" & stac_lista_TR(i)

                                                    End If

                                                    brojac = brojac + 1
                                                End If
                                            Next
                                        End If

                                        ' Full-record replacement carrying the edited slot 22 and
                                        ' slot 23 values.
                                        Dim xdata_vrijednosti(30) As TypedValue
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RO_A), 1)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrsta_podzemnog_objekta), 2)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, stacionaza), 3)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Svrha_projekta), 4)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, visina), 5)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, dubina1), 6)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, dubina2), 7)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sirina), 8)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pored_ceste), 9)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ODLICNA_TOCKA_A), 10)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Gradjevinska_dozvola_A_OKNA), 11)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sifra_objekta), 12)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sifra_trase), 13)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ZICANO_ODVODNO), 14)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Duz_naziv_kanala), 15)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Red_broj_crpne_stanice), 16)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Broj_poklopcaA), 17)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Ime_RO_A), 18)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Broj_kanala), 19)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, Tip_kanala), 20)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, id_indikator), 21)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oibovi_okana), 22)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, broj_krugova_kanala), 23)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, id_indikator_13), 24)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrsta_cijevi_kanala), 25)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, presjek_cijevi), 26)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, marker_brisana_cijev), 27)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, materijal_cijevi), 28)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, tip_poklopca_savitljivost), 29)
                                        xdata_vrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, auto_id), 30)
                                        Dim cijev_xdata As ResultBuffer = New ResultBuffer(xdata_vrijednosti)
                                        je_selektirano_oknoA.XData = cijev_xdata

                                        ' Marks the split as handled so the after-loop rebuild of
                                        ' the broj_s circle is skipped.
                                        flajzic_za_poznavanje_ako_je_kanal_razdvojen = 1

                                    End If
                                End If

                                ' Independently of the branches above, a shaft positioned after
                                ' the split key moves to the target channel's layer. This matches
                                ' what happens to pipes in the same range.
                                If trenutno_zapisan_br_kruga_cijev > redni_broj_elem_od_podatak1_cijev Then je_selektirano_oknoA.Layer = "ESS_KANAL_" & broj_s1

                            End If

                            ' Runs right after the entity that set the flag and resets it to 0, so
                            ' a later block in the loop does not repeat the cleanup. The RO texts
                            ' and the circle for broj_s are deleted and its palette row is
                            ' dropped.
                            If desni_prolaz_cijev = 1 Then

                                Call crtanje_uzduznog_module.brisanje_TEKST_RO("ESS_KANAL_" & broj_s, RO_A, Ime_RO_A)
                                Call crtanje_uzduznog_module.BRISI_TEKST_RO1(RO_A, "ESS_KANAL_" & broj_s)
                                Call brisanje_kruga_kanala_rekonekt(broj_s)

                                ' Same first-match removal of the broj_s row and its parallel
                                ' image entry. Exit For keeps the index inside the shortened list.
                                For i = 0 To mypalleteWD.ListView1.Items.Count - 1
                                    If mypalleteWD.ListView1.Items(i).SubItems(0).Text = broj_s Then

                                        mypalleteWD.ListView1.Items.RemoveAt(i)
                                        LISTA_slike_UZDUZNOG.RemoveAt(i)
                                        Exit For
                                    End If
                                Next

                                desni_prolaz_cijev = 0
                            End If

                            ' Circle-only cleanup for a shaft kept on the target layer; the RO
                            ' texts of broj_s are not touched here.
                            If desni_prolaz_cijev = 2 Then

                                Call brisanje_kruga_kanala_rekonekt(broj_s)

                                For i = 0 To mypalleteWD.ListView1.Items.Count - 1
                                    If mypalleteWD.ListView1.Items(i).SubItems(0).Text = broj_s Then

                                        mypalleteWD.ListView1.Items.RemoveAt(i)
                                        LISTA_slike_UZDUZNOG.RemoveAt(i)
                                        Exit For
                                    End If
                                Next
                                ' Reset so the next block entity does not remove another circle or
                                ' row.
                                desni_prolaz_cijev = 0
                            End If

                        End If

                    End If



                Next 'for each obj

                '' promjeni oba kruga
                If flajzic_za_poznavanje_ako_je_kanal_razdvojen = 0 And redni_broj_elem_od_podatak1_cijev = 1 Then

                    ' When no shaft was split or erased but the split key is the second list
                    ' entry, the broj_s circle and palette row are still removed.
                    ' lijevi_prolaz_cijev is forced to 1, and the RO data is rebuilt from the
                    ' first key of the list.
                    Call brisanje_kruga_kanala_rekonekt(broj_s)
                    For i = 0 To mypalleteWD.ListView1.Items.Count - 1
                        If mypalleteWD.ListView1.Items(i).SubItems(0).Text = broj_s Then

                            mypalleteWD.ListView1.Items.RemoveAt(i)
                            LISTA_slike_UZDUZNOG.RemoveAt(i)
                            Exit For
                        End If
                    Next
                    desni_prolaz_cijev = 0
                    lijevi_prolaz_cijev = 1

                    'ovdje promjeni krug
                    promjeni_podatke_ro_rekonekt(stacionaze_lista(0), broj_s)


                End If

                'promjeni krug za lijevi kanal
                If lijevi_prolaz_cijev = 1 Then
                    ' Single-list update: keys from the split position to the end are joined and
                    ' prefixed with the shaft's key list. Example: list "A;B;C;D", split index 1
                    ' and oibovi_kanala_okna "X" give podantd "B;C;D" and "X;B;C;D" for the
                    ' broj_s1 circle.
                    Dim promijenjena_lista As String = ""
                    Dim podantd As String = ""
                    For i = redni_broj_elem_od_podatak1_cijev To UBound(stacionaze_lista)
                        If i = redni_broj_elem_od_podatak1_cijev Then
                            podantd = stacionaze_lista(i)
                        Else
                            podantd = podantd & ";" & stacionaze_lista(i)
                        End If
                    Next
                    promijenjena_lista = oibovi_kanala_okna & ";" & podantd
                    promjeni_podatke_u_krugu_rekonekt(broj_s1, promijenjena_lista)

                    ' The target channel's palette row and its parallel image entry are both reset
                    ' to image 0 so they stay in step.
                    For i = 0 To mypalleteWD.ListView1.Items.Count - 1
                        If mypalleteWD.ListView1.Items(i).SubItems(0).Text = broj_s1 Then
                            mypalleteWD.ListView1.Items(i).ImageIndex = 0
                            LISTA_slike_UZDUZNOG(i) = 0
                            Exit For
                        End If
                    Next


                    ' The shaft's position and the moved keys are passed with both channel numbers
                    ' so position and related data can be updated along them.
                    mjenjaj_podatke_stacionaze_i_tro_desnim_oibovima(stacionaza_okna, podantd, broj_s1, broj_s)


                Else


                    'promjeni krug za desni kanal
                    Dim promijenjena_lista As String = ""
                    ' Two-sided update: the keys from the split position onward go to the target
                    ' circle, prefixed with the shaft's keys. If the split key was not found its
                    ' index is 0, so the whole list moves.
                    Dim podantd As String = ""
                    For i = redni_broj_elem_od_podatak1_cijev To UBound(stacionaze_lista)
                        If i = redni_broj_elem_od_podatak1_cijev Then
                            podantd = stacionaze_lista(i)
                        Else
                            podantd = podantd & ";" & stacionaze_lista(i)
                        End If
                    Next
                    promijenjena_lista = oibovi_kanala_okna & ";" & podantd
                    promjeni_podatke_u_krugu_rekonekt(broj_s1, promijenjena_lista)

                    For i = 0 To mypalleteWD.ListView1.Items.Count - 1
                        If mypalleteWD.ListView1.Items(i).SubItems(0).Text = broj_s1 Then
                            mypalleteWD.ListView1.Items(i).ImageIndex = 0
                            LISTA_slike_UZDUZNOG(i) = 0
                            Exit For
                        End If
                    Next
                    ' The shaft's position value is passed unchanged to the same position-update
                    ' helper used in the single-list case.
                    Dim podatak_sa_starog_kanala As String = stacionaza_okna
                    mjenjaj_podatke_stacionaze_i_tro_desnim_oibovima(podatak_sa_starog_kanala, podantd, broj_s1, broj_s)

                    'promjeni krug za lijevi kanal
                    Dim kanal As String = ""
                    ' Keys before the split position stay on the source circle. Example: list
                    ' "A;B;C;D" with split index 2 gives "A;B". With index 0 the loop does not run
                    ' and an empty string is passed.
                    Dim podantd_kriz As String = ""

                    For i = 0 To redni_broj_elem_od_podatak1_cijev - 1
                        If i = 0 Then
                            podantd_kriz = stacionaze_lista(i)
                        Else
                            podantd_kriz = podantd_kriz & ";" & stacionaze_lista(i)
                        End If
                    Next
                    kanal = podantd_kriz
                    promjeni_podatke_u_krugu_rekonekt(broj_s, kanal)
                    ' Resets the source channel's row and image entry to image 0, matching what
                    ' was done for the target.
                    For i = 0 To mypalleteWD.ListView1.Items.Count - 1
                        If mypalleteWD.ListView1.Items(i).SubItems(0).Text = broj_s Then
                            mypalleteWD.ListView1.Items(i).ImageIndex = 0
                            LISTA_slike_UZDUZNOG(i) = 0
                            Exit For
                        End If
                    Next


                End If

            End If

            ' Commit is reached whether or not the selection found anything, so the layer,
            ' geometry and XData edits above are saved together.
            tr.Commit()
            tr.Dispose()


        Finally

            ' Runs on every exit, including exceptions. Disposing a transaction that was never
            ' committed discards its drawing changes.
            If tr IsNot Nothing Then
                DirectCast(tr, IDisposable).Dispose()
            End If
        End Try


        ' Every normal exit returns False, this one and the early exit on a missing record alike,
        ' so callers cannot use the value to tell outcomes apart.
        Return False

    End Function


End Module
