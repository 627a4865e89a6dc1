' Computes excavation quantities for one sewer channel and shows them in a table. It finds the
' channel's circle by an XData application name built from br_kanala and splits the semicolon list
' of element names stored there. For each name it reads the matching block's positional XData and
' fills parallel string arrays, one slot per manhole or pipe, in list order. A second pass
' combines each pipe slot with the manholes on either side to get trench depth, width, areas and
' volumes for the grid of Form_iskop2, and adds manhole shaft volumes to the manhole rows. It then
' sums selected columns into a SUMA row, takes the title from the channel settings circle and
' shows the form modally. Module-level settings such as kut_beta, pro_okna, pro_okna_sirina,
' OBLOGA_ISKOP, razupiranje and dbl_pros_RAZUPIRANJE shape the formulas and are only read here.
Imports System.Drawing
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.BoundaryRepresentation
Imports Teigha.DynamicBlockReferenceProperty
Imports System.Math

Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' Builds the earthworks report for channel br_kanala. It reads the channel's element list and
    ''' each element's ElneVo XData, then fills Form_iskop2 with one row per manhole and pipe and
    ''' shows it modally. It returns False when the drawing holds no ElneVo block or an element
    ''' lacks its XData, and True after the report (or when no channel circle exists, in which case
    ''' nothing is shown). lejer and int_kote are not read here.
    ''' </summary>
    Public Function izracun_iskopa(ByVal lejer As String, ByVal d_iskopa As Double, ByVal int_kote As Integer, ByVal br_kanala As String)
        ' The strings below hold one element's XData fields as text. They are declared once for
        ' the whole run and are not reset between elements. A field missing from an element's
        ' buffer therefore keeps the value read from the element before it, or "0" for the first
        ' element.
        Dim dValue0 As String = ("0")
        Dim dValue1 As String = ("0")
        Dim Id_string As String = ("0")
        Dim Tip As String = ("0")
        Dim Promjer As String = ("0")
        Dim br_cjevi_U As String = ("0")
        Dim Izr_cijevi_U As String = ("0")
        Dim Aksijalni_razmak As String = ("0")
        Dim Sirina_DNO_rova_1 As String = ("0")
        Dim Sirina_DNO_rova_2 As String = ("0")
        Dim sirina_rova As String = ("0")
        Dim tip_rova As String = ("0")
        Dim Sirina_ruske_cijevi As String = ("0")
        Dim Sirina_cijev_boxa As String = ("0")
        Dim H_visina_rova_BOX As String = ("0")
        Dim Veza As String = ("0")
        Dim Zastitna_cijev As String = ("0")
        Dim Visina_zast_cijevi As String = ("0")
        Dim Duz_zast_cijevi As String = ("0")
        Dim Duzina_ubacivanja As String = ("0")
        Dim H1_komore As String = ("0")
        Dim H1_revizije As String = ("0")
        Dim Visina_rubnjaka As String = ("0")
        Dim Sirina_rubnjaka As String = ("0")
        Dim D_kolnika As String = ("0")
        Dim D_nogostupa_tip As String = ("0")
        Dim Sirina_1tip As String = ("0")
        Dim Statusne_oznake As String = ("0")
        Dim Vrsta_oznake As String = ("0")
        Dim tip_cijevi As String = ("0")
        ' list_count is replaced by twice the number of matching blocks before any array is sized,
        ' because the function has already returned when that selection fails.
        Dim list_count As Integer = 10
        Dim ObjIdCol As New ObjectIdCollection
        Dim sfTv(1) As TypedValue
        ' The filter keeps block references (INSERT) that carry XData under the application name
        ' ESScad. SelectAll searches the whole drawing without prompting the user.
        sfTv.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 0)
        sfTv.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 1)
        Dim sf As SelectionFilter = New SelectionFilter(sfTv)
        Dim edd As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim prSr As PromptSelectionResult = edd.SelectAll(sf)
        ' Without any ElneVo block there is nothing to measure, so the function returns False
        ' before opening a transaction.
        If prSr.Status <> PromptStatus.OK Then
            izracun_iskopa = False
            Exit Function
        End If

        If prSr.Status = PromptStatus.OK Then
            Dim sSet As SelectionSet = prSr.Value
            ' Example: 7 matching blocks give list_count = 14, so every list2 array below has 15
            ' slots (0 to 14). That bounds the slot index a used in the first pass.
            list_count = sSet.Count * 2
        End If
        ' VB array bounds are inclusive, so each list holds list_count + 1 slots, twice the number
        ' of ElneVo blocks plus one. Unset slots stay Nothing.
        Dim list2_Prozor_predcijev(list_count) As String
        Dim list2_Prozor_predcijev_X(list_count) As String
        Dim list2_Prozor_predcijev_Y(list_count) As String
        Dim list2_x(list_count) As String
        Dim list2_Y_UKUPNO(list_count) As String
        Dim list2_Y_cijev(list_count) As String
        Dim list2_kote_cijev(list_count) As String
        Dim list2_q(list_count) As String
        Dim list2_r(list_count) As String
        Dim list2_kote_revizije(list_count) As String
        Dim list2_kote_revizije1(list_count) As String
        Dim list2_kote_cijev1(list_count) As String
        Dim list2_q1(list_count) As String
        Dim list2_r1(list_count) As String
        Dim list2_DN_cijev(list_count) As String
        Dim list2_revizijsko_okno(list_count) As String
        Dim list2_vrsta_oznake(list_count) As String
        Dim list2_VISINE(list_count) As String
        ' trenutna_y ends as the number of filled slots, manholes and pipes together. It drives
        ' the second pass, the totals loop and the position of the SUMA row.
        Dim trenutna_x, trenutna_y As Integer
        trenutna_y = 0
        trenutna_x = 0
        Dim doc As Document
        doc = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        ' pokazatelj_pm is module-level state shared with other code, and it is reset to 0 at the
        ' start of each report.
        pokazatelj_pm = 0
        ' A new form is built on each call, so rows and list items from an earlier report do not
        ' carry over. RadioButton1 is preselected.
        Dim Form_iskop2 As New Form_iskop2
        Form_iskop2.RadioButton1.Checked = True
        ' The list boxes collect values alongside the grid. ListBox1 to ListBox3 get two entries
        ' per manhole in the first pass, and ListBox4 and ListBox5 get one depth per pipe in the
        ' second.
        Form_iskop2.ListBox1.Items.Clear()
        Form_iskop2.ListBox2.Items.Clear()
        Form_iskop2.ListBox3.Items.Clear()
        Form_iskop2.ListBox4.Items.Clear()
        Form_iskop2.ListBox5.Items.Clear()
        ' Every entity below is opened ForRead inside this one transaction. It stays open until
        ' the modal dialog has been closed.
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim ObjIdCol_EV As New ObjectIdCollection
            Dim sfTv_EV(1) As TypedValue
            sfTv_EV.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            sfTv_EV.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_U" & br_kanala & ""), 1)
            Dim sf_EV As SelectionFilter = New SelectionFilter(sfTv_EV)
            Dim edd_EV As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim prSr_EV As PromptSelectionResult = edd_EV.SelectAll(sf_EV)
            Dim ObjIdCol_KAN As New ObjectIdCollection
            Dim sfTv_KAN(1) As TypedValue
            sfTv_KAN.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            ' The channel circle is found by an application name that ends in the channel number.
            ' Example: br_kanala "3" gives "ESScad_KANAL3".
            sfTv_KAN.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & br_kanala & ""), 1)
            Dim sf_KAN As SelectionFilter = New SelectionFilter(sfTv_KAN)
            Dim edd_KAN As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim prSr_KAN As PromptSelectionResult = edd_KAN.SelectAll(sf_KAN)
            If prSr_KAN.Status = PromptStatus.OK Then
                Dim set_ev As SelectionSet = prSr_KAN.Value
                ObjIdCol_KAN = New ObjectIdCollection(set_ev.GetObjectIds)
                ' The write index a is declared inside this loop, so it restarts at 0 for each
                ' matching channel circle and the slots always begin at index 0 of the list2
                ' arrays.
                For Each psuID In ObjIdCol_KAN
                    Dim psu As Entity = tr.GetObject(psuID, OpenMode.ForRead)
                    Dim pozicija_xdata As Integer = 0
                    ' PronaÄ‘i XData filter
                    Dim psu_rb As ResultBuffer = psu.GetXDataForApplication("ESScad_KANAL" & br_kanala & "")
                    If psu_rb Is Nothing Then
                        ' The transaction is disposed without Commit, which aborts it. Nothing has
                        ' been modified at this point, so only the open reads are dropped.
                        tr.Dispose()
                        izracun_iskopa = False
                        Exit Function
                    End If
                    Dim c As Integer = 0
                    ' a is the next free slot in every list2 array. Manholes and pipes share it,
                    ' so a slot index identifies one element whatever its kind.
                    Dim a As Integer = 0
                    ' Index 0 of an XData buffer is the application name itself, so pozicija_xdata = 1 is the
                    ' first stored value: the semicolon list of element names.
                    For Each tv In psu_rb
                        ' Ispisi XData Way
                        If pozicija_xdata = 1 Then
                            Dim psu_val As String
                            psu_val = tv.Value.ToString
                            ' Example: a stored value "A;B;C" yields three names, which are looked
                            ' up in that order. The order of this list becomes the order of slots
                            ' and therefore of the report rows.
                            Dim elementi_kanala() As String = psu_val.Split(";")
                            Dim i_elementa As Integer
                            ' A name that matches no entity adds no slot, and every element after
                            ' it moves down one index. A name that matches several entities adds
                            ' one slot for each.
                            For i_elementa = 0 To UBound(elementi_kanala)
                                Dim ObjIdCol1 As New ObjectIdCollection
                                Dim sfTv1(1) As TypedValue
                                sfTv1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                                ' Both application names sit in the filter, so only entities
                                ' carrying ElneVo XData and XData named after this list element
                                ' are selected.
                                sfTv1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, elementi_kanala(i_elementa)), 1)
                                Dim sf1 As SelectionFilter = New SelectionFilter(sfTv1)
                                Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                Dim prSr1 As PromptSelectionResult = ed.SelectAll(sf1)
                                If prSr1.Status = PromptStatus.OK Then
                                    Dim sSet As SelectionSet = prSr1.Value
                                    ObjIdCol1 = New ObjectIdCollection(sSet.GetObjectIds)
                                    For Each psuID1 In ObjIdCol1
                                        Dim psu1 As Entity = tr.GetObject(psuID1, OpenMode.ForRead)
                                        Dim b As Integer = 0
                                        ' Pronać XData filter;
                                        Dim psu_rb1 As ResultBuffer = psu1.GetXDataForApplication("ESScad")
                                        ' An element without ElneVo XData also ends the run with
                                        ' False. The lists filled so far are dropped.
                                        If psu_rb1 Is Nothing Then
                                            tr.Dispose()
                                            izracun_iskopa = False
                                            Exit Function
                                        End If
                                        ' The ElneVo fields are positional: b = 1 is the element
                                        ' name and b = 2 its kind, and b = 3..30 map one to one
                                        ' onto the variables below. Reordering them breaks every
                                        ' later read.
                                        For Each tv1 In psu_rb1
                                            If b = 1 Then
                                                ' Ispisi XData Way
                                                dValue0 = tv1.Value.ToString
                                            End If
                                            If b = 2 Then
                                                dValue1 = tv1.Value.ToString
                                            End If
                                            If b = 3 Then
                                                Id_string = tv1.Value.ToString
                                            End If
                                            If b = 4 Then
                                                Tip = tv1.Value.ToString
                                            End If
                                            If b = 5 Then
                                                Promjer = tv1.Value.ToString
                                            End If
                                            If b = 6 Then
                                                br_cjevi_U = tv1.Value.ToString
                                            End If
                                            If b = 7 Then
                                                Izr_cijevi_U = tv1.Value.ToString
                                            End If
                                            If b = 8 Then
                                                Aksijalni_razmak = tv1.Value.ToString
                                            End If
                                            If b = 9 Then
                                                Sirina_DNO_rova_1 = tv1.Value.ToString
                                            End If
                                            If b = 10 Then
                                                Sirina_DNO_rova_2 = tv1.Value.ToString
                                            End If
                                            If b = 11 Then
                                                sirina_rova = tv1.Value.ToString
                                            End If
                                            If b = 12 Then
                                                tip_rova = tv1.Value.ToString
                                            End If
                                            If b = 13 Then
                                                Sirina_ruske_cijevi = tv1.Value.ToString
                                            End If
                                            If b = 14 Then
                                                Sirina_cijev_boxa = tv1.Value.ToString
                                            End If
                                            If b = 15 Then
                                                H_visina_rova_BOX = tv1.Value.ToString
                                            End If
                                            If b = 16 Then
                                                Veza = tv1.Value.ToString
                                            End If
                                            If b = 17 Then
                                                Zastitna_cijev = tv1.Value.ToString
                                            End If
                                            If b = 18 Then
                                                Visina_zast_cijevi = tv1.Value.ToString
                                            End If
                                            If b = 19 Then
                                                Duz_zast_cijevi = tv1.Value.ToString
                                            End If
                                            If b = 20 Then
                                                Duzina_ubacivanja = tv1.Value.ToString
                                            End If
                                            If b = 21 Then
                                                H1_komore = tv1.Value.ToString
                                            End If
                                            If b = 22 Then
                                                H1_revizije = tv1.Value.ToString
                                            End If
                                            If b = 23 Then
                                                Visina_rubnjaka = tv1.Value.ToString
                                            End If
                                            If b = 24 Then
                                                Sirina_rubnjaka = tv1.Value.ToString
                                            End If
                                            If b = 25 Then
                                                D_kolnika = tv1.Value.ToString
                                            End If
                                            If b = 26 Then
                                                D_nogostupa_tip = tv1.Value.ToString
                                            End If
                                            If b = 27 Then
                                                Sirina_1tip = tv1.Value.ToString
                                            End If
                                            If b = 28 Then
                                                Statusne_oznake = tv1.Value.ToString
                                            End If
                                            If b = 29 Then
                                                Vrsta_oznake = tv1.Value.ToString
                                            End If
                                            If b = 30 Then
                                                tip_cijevi = tv1.Value.ToString
                                            End If
                                            ' b advances once per entry whatever its DXF type, so
                                            ' a field is identified only by its position in the
                                            ' buffer. Entries after position 30 are counted but
                                            ' ignored.
                                            b = b + 1
                                        Next
                                        Dim q1 As Double = (0.6)
                                        ' q1.ToString shows the current culture's decimal
                                        ' separator as its second character ("0.6" or "0,6").
                                        ' Every value is rewritten to that separator so CDbl
                                        ' parses it whichever separator the XData was saved with.
                                        ' dValue0 is not converted; it is compared verbatim with
                                        ' elementi_kanala(i_elementa) below.
                                        If Mid(q1.ToString, 2, 1) = "." Then
                                            dValue1 = dValue1.Replace(",", ".")
                                            Id_string = Id_string.Replace(",", ".")
                                            Tip = Tip.Replace(",", ".")
                                            Promjer = Promjer.Replace(",", ".")
                                            br_cjevi_U = br_cjevi_U.Replace(",", ".")
                                            Izr_cijevi_U = Izr_cijevi_U.Replace(",", ".")
                                            Aksijalni_razmak = Aksijalni_razmak.Replace(",", ".")
                                            Sirina_DNO_rova_1 = Sirina_DNO_rova_1.Replace(",", ".")
                                            Sirina_DNO_rova_2 = Sirina_DNO_rova_2.Replace(",", ".")
                                            sirina_rova = sirina_rova.Replace(",", ".")
                                            tip_rova = tip_rova.Replace(",", ".")
                                            Sirina_ruske_cijevi = Sirina_ruske_cijevi.Replace(",", ".")
                                            Sirina_cijev_boxa = Sirina_cijev_boxa.Replace(",", ".")
                                            H_visina_rova_BOX = H_visina_rova_BOX.Replace(",", ".")
                                            Veza = Veza.Replace(",", ".")
                                            Zastitna_cijev = Zastitna_cijev.Replace(",", ".")
                                            Visina_zast_cijevi = Visina_zast_cijevi.Replace(",", ".")
                                            Duz_zast_cijevi = Duz_zast_cijevi.Replace(",", ".")
                                            Duzina_ubacivanja = Duzina_ubacivanja.Replace(",", ".")
                                            H1_komore = H1_komore.Replace(",", ".")
                                            H1_revizije = H1_revizije.Replace(",", ".")
                                            Visina_rubnjaka = Visina_rubnjaka.Replace(",", ".")
                                            Sirina_rubnjaka = Sirina_rubnjaka.Replace(",", ".")
                                            D_kolnika = D_kolnika.Replace(",", ".")
                                            D_nogostupa_tip = D_nogostupa_tip.Replace(",", ".")
                                            Sirina_1tip = Sirina_1tip.Replace(",", ".")
                                            Statusne_oznake = Statusne_oznake.Replace(",", ".")
                                            Vrsta_oznake = Vrsta_oznake.Replace(",", ".")
                                            tip_cijevi = tip_cijevi.Replace(",", ".")
                                        End If
                                        ' This branch mirrors the one above for cultures whose
                                        ' decimal separator is a comma. Only one of the two runs
                                        ' for a culture that uses "." or ",".
                                        If Mid(q1.ToString, 2, 1) = "," Then
                                            dValue1 = dValue1.Replace(".", ",")
                                            Id_string = Id_string.Replace(".", ",")
                                            Tip = Tip.Replace(".", ",")
                                            Promjer = Promjer.Replace(".", ",")
                                            br_cjevi_U = br_cjevi_U.Replace(".", ",")
                                            Izr_cijevi_U = Izr_cijevi_U.Replace(".", ",")
                                            Aksijalni_razmak = Aksijalni_razmak.Replace(".", ",")
                                            Sirina_DNO_rova_1 = Sirina_DNO_rova_1.Replace(".", ",")
                                            Sirina_DNO_rova_2 = Sirina_DNO_rova_2.Replace(".", ",")
                                            sirina_rova = sirina_rova.Replace(".", ",")
                                            tip_rova = tip_rova.Replace(".", ",")
                                            Sirina_ruske_cijevi = Sirina_ruske_cijevi.Replace(".", ",")
                                            Sirina_cijev_boxa = Sirina_cijev_boxa.Replace(".", ",")
                                            H_visina_rova_BOX = H_visina_rova_BOX.Replace(".", ",")
                                            Veza = Veza.Replace(".", ",")
                                            Zastitna_cijev = Zastitna_cijev.Replace(".", ",")
                                            Visina_zast_cijevi = Visina_zast_cijevi.Replace(".", ",")
                                            Duz_zast_cijevi = Duz_zast_cijevi.Replace(".", ",")
                                            Duzina_ubacivanja = Duzina_ubacivanja.Replace(".", ",")
                                            H1_komore = H1_komore.Replace(".", ",")
                                            H1_revizije = H1_revizije.Replace(".", ",")
                                            Visina_rubnjaka = Visina_rubnjaka.Replace(".", ",")
                                            Sirina_rubnjaka = Sirina_rubnjaka.Replace(".", ",")
                                            D_kolnika = D_kolnika.Replace(".", ",")
                                            D_nogostupa_tip = D_nogostupa_tip.Replace(".", ",")
                                            Sirina_1tip = Sirina_1tip.Replace(".", ",")
                                            Statusne_oznake = Statusne_oznake.Replace(".", ",")
                                            Vrsta_oznake = Vrsta_oznake.Replace(".", ",")
                                            tip_cijevi = tip_cijevi.Replace(".", ",")
                                        End If
                                        ' Rješavanje PVC kanala;
                                        If dValue0 = elementi_kanala(i_elementa) Then
                                            If dValue1 = ("REVIZIJSKO OKNO") Then
                                                Dim b1_okno_H As Double
                                                Dim b2_okno_H As Double
                                                Dim a_sirina As Double
                                                Dim cijevi_DN As Double
                                                Dim br_razlika As Double
                                                ' CDbl parses with the current culture. A field that
                                                ' is not a number throws here, and the exception
                                                ' leaves through the Using block, which aborts the
                                                ' transaction before any form is shown.
                                                b1_okno_H = Math.Round(CDbl(Izr_cijevi_U), 2)
                                                b2_okno_H = Math.Round(CDbl(Sirina_rubnjaka), 2)
                                                cijevi_DN = Math.Round(CDbl(Sirina_DNO_rova_1), 2)

                                                ' list2_Y_UKUPNO keeps b1_okno_H minus b2_okno_H,
                                                ' rounded to two places. The second pass shows it in
                                                ' column 1 of this manhole's row.
                                                br_razlika = Math.Round(b1_okno_H - b2_okno_H, 2)
                                                list2_Y_UKUPNO(a) = br_razlika.ToString

                                                Dim p_razlika2 As Double
                                                ' Example: b1_okno_H 100.50, cijevi_DN 98.20 and
                                                ' d_iskopa 0.10 give 2.40. The value goes to
                                                ' list2_kote_revizije, which the second pass reads
                                                ' when this manhole comes after a pipe.
                                                p_razlika2 = Math.Round(b1_okno_H - cijevi_DN + d_iskopa, 2)
                                                list2_kote_revizije(a) = p_razlika2.ToString
                                                a_sirina = Math.Round(CDbl(br_cjevi_U), 2)
                                                ' A zero br_cjevi_U falls back to b1_okno_H, so
                                                ' list2_kote_revizije1 then equals
                                                ' list2_kote_revizije.
                                                If a_sirina = 0 Then : a_sirina = b1_okno_H : End If
                                                ' a_sirina ="0" pa me stavlja cijela visina; ima slucaj KAT iskop;
                                                Dim p_razlika As Double
                                                p_razlika = Math.Round(a_sirina - cijevi_DN + d_iskopa, 2)
                                                list2_kote_revizije1(a) = p_razlika.ToString
                                                ' Both values start from cijevi_DN and are replaced
                                                ' below by values measured from Visina_rubnjaka. In
                                                ' the multi-channel case they keep these defaults
                                                ' when no part of H1_revizije equals br_kanala.
                                                ' InStr returns 0 when no ";" is present.
                                                Dim p_razlika0 As Double = Math.Round(b1_okno_H - cijevi_DN + d_iskopa, 2)
                                                Dim p0_razlika0 As Double = Math.Round(a_sirina - cijevi_DN + d_iskopa, 2)
                                                If InStr(1, H1_revizije, ";") = 0 Then
                                                    p_razlika0 = Math.Round(b1_okno_H - CDbl(Visina_rubnjaka) + d_iskopa, 2)
                                                    p0_razlika0 = Math.Round(a_sirina - CDbl(Visina_rubnjaka) + d_iskopa, 2)
                                                Else
                                                    ' H1_revizije and Visina_rubnjaka are parallel
                                                    ' lists: the Visina_rubnjaka part at the index of
                                                    ' the matching channel number is subtracted.
                                                    ' Example: "2;5", "98.10;97.90" and br_kanala "5"
                                                    ' subtract 97.90. Visina_rubnjaka needs at least as
                                                    ' many parts as H1_revizije, or the index throws.
                                                    Dim akan55() As String = H1_revizije.Split(";")
                                                    Dim akan56() As String = Visina_rubnjaka.Split(";")
                                                    Dim j1 As Integer
                                                    For j1 = 0 To UBound(akan55)
                                                        If akan55(j1) = br_kanala Then
                                                            p_razlika0 = Math.Round(b1_okno_H - CDbl(akan56(j1)) + d_iskopa, 2)
                                                            p0_razlika0 = Math.Round(a_sirina - CDbl(akan56(j1)) + d_iskopa, 2)
                                                        End If
                                                    Next
                                                End If
                                                ' list2_q and list2_r are read in the second pass
                                                ' when this manhole comes before a pipe. They are
                                                ' its upstream depths for the averaged trench depth.
                                                list2_q(a) = p_razlika0.ToString
                                                list2_r(a) = p0_razlika0.ToString

                                                'Kanal lijevo-desno ili dvostrani kanal??
                                                If InStr(1, tip_cijevi, ";") = 0 Then
                                                    ' Monostrani KANAL
                                                    list2_vrsta_oznake(a) = ("1")
                                                    ' A tip_cijevi without ";" marks the manhole "1". In
                                                    ' the second pass that mark is the condition for
                                                    ' adding a manhole shaft volume. Each manhole adds
                                                    ' the mark twice to ListBox1.
                                                    Form_iskop2.ListBox1.Items.Add(list2_vrsta_oznake(a))
                                                    Form_iskop2.ListBox1.Items.Add(list2_vrsta_oznake(a))
                                                Else
                                                    'Dvostrani KANAL objekt
                                                    list2_vrsta_oznake(a) = ("0")
                                                    Form_iskop2.ListBox1.Items.Add(list2_vrsta_oznake(a))
                                                    Form_iskop2.ListBox1.Items.Add(list2_vrsta_oznake(a))
                                                End If

                                                ' list2_x becomes column 0 of the manhole's row.
                                                list2_x(a) = Promjer
                                                list2_revizijsko_okno(a) = dValue0
                                                ' i_elementa is the position in the name list, not a
                                                ' manhole count. Only an element named first gets
                                                ' "0", so a list that starts with a pipe gives its
                                                ' first manhole the stored Aksijalni_razmak. The
                                                ' second pass subtracts these values of neighbouring
                                                ' manholes to get the pipe length factor.
                                                If i_elementa = 0 Then
                                                    list2_DN_cijev(a) = ("0")
                                                Else
                                                    list2_DN_cijev(a) = (Aksijalni_razmak)
                                                End If

                                                ' Definiranje postavki- Cijev-OKRUGLO/PRAVOKUTNO;
                                                If Zastitna_cijev = ("OKRUGLO") Then
                                                    ' Okrugli cijevi; DN;
                                                    list2_Prozor_predcijev(a) = sirina_rova
                                                    ' For a round cross-section both plan dimensions are
                                                    ' sirina_rova. The shaft formulas later divide each
                                                    ' one by 100 and add pro_okna_sirina.
                                                    list2_Prozor_predcijev_X(a) = sirina_rova
                                                    Form_iskop2.ListBox2.Items.Add(list2_Prozor_predcijev(a))
                                                    Form_iskop2.ListBox3.Items.Add(list2_Prozor_predcijev_X(a))
                                                    Form_iskop2.ListBox2.Items.Add(list2_Prozor_predcijev(a))
                                                    Form_iskop2.ListBox3.Items.Add(list2_Prozor_predcijev_X(a))
                                                Else
                                                    ' Pravokutni cijevi; a x b;
                                                    list2_Prozor_predcijev(a) = sirina_rova
                                                    ' For a rectangular cross-section sirina_rova and
                                                    ' tip_rova are the two plan dimensions. As for round
                                                    ' ones, each is added twice to its list box.
                                                    list2_Prozor_predcijev_X(a) = tip_rova
                                                    Form_iskop2.ListBox2.Items.Add(list2_Prozor_predcijev(a))
                                                    Form_iskop2.ListBox3.Items.Add(list2_Prozor_predcijev_X(a))
                                                    Form_iskop2.ListBox2.Items.Add(list2_Prozor_predcijev(a))
                                                    Form_iskop2.ListBox3.Items.Add(list2_Prozor_predcijev_X(a))
                                                End If
                                                ' end OKRUGLO/PRAVOKUTNO cijevi;

                                                a = a + 1
                                                ' trenutna_y follows a after every written slot, so
                                                ' it ends equal to the total slot count.
                                                trenutna_y = a
                                            End If
                                            ' Rješavanje Cijevi- dodano zbog Promjena isečaka +-30 m
                                            If dValue1 = ("CIJEV") Then
                                                list2_kote_cijev(a) = (dValue0)
                                                ' korekcija_dn derives a value from the pipe's
                                                ' fields. The second pass passes it to both width
                                                ' functions, multiplies it by 0.001 for column 10
                                                ' and the pipe volume, and shows it in column 5. It
                                                ' must therefore parse with CDbl.
                                                list2_kote_cijev1(a) = korekcija_dn(Promjer, Tip, Vrsta_oznake, tip_cijevi)
                                                ' list2_q1 keeps Vrsta_oznake. The second pass
                                                ' scales it by 0.001 and adds it at both ends when
                                                ' it averages the trench depth.
                                                list2_q1(a) = (Vrsta_oznake)
                                                list2_Y_cijev(a) = (Promjer)
                                                a = a + 1
                                                trenutna_y = a
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                        End If
                        ' pozicija_xdata counts the entries of the channel buffer. Only entry 1 is
                        ' expanded, so any further channel XData is ignored.
                        pozicija_xdata = pozicija_xdata + 1
                    Next
                Next
                Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, _
                                      OpenMode.ForRead), BlockTable)
                Dim btr As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), _
                                             OpenMode.ForWrite), BlockTableRecord)
                Dim i_zbroj As Integer
                i_zbroj = 0
                ' The second pass assumes the slots alternate manhole, pipe, manhole and so on,
                ' with manholes at even and pipes at odd indices. Each odd index reads the manhole
                ' lists at the slot before and after it and the pipe lists at its own slot.
                Dim i As Integer = 0
                ' i and i_zbroj both start at 0 and both advance once per pass, so they are always
                ' equal and name the same slot and the same grid row.
                For i = 0 To (trenutna_y - 1)
                    If i = 0 Then
                        ' ProĹĄli cijev. rova 
                        Form_iskop2.DataGridView1.Rows.Add()
                        Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(0).Value = list2_x(i_zbroj)
                        Dim bp = Math.Round(CDbl(list2_Y_UKUPNO(i_zbroj)), 2)
                        Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(1).Value = bp.ToString
                        Form_iskop2.DataGridView1.Rows(0).DefaultCellStyle.BackColor = Color.Aqua
                    Else
                        ' nastali Rev;
                        Form_iskop2.DataGridView1.Rows.Add()
                        Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(0).Value = list2_x(i_zbroj)
                        Dim bp = Math.Round(CDbl(list2_Y_UKUPNO(i_zbroj)), 2)
                        Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(1).Value = bp.ToString

                        Form_iskop2.DataGridView1.Rows.Add()
                        ' Even rows from 2 onward, which are the manhole rows, are tinted Aqua
                        ' like row 0. Row 1, the first pipe, is skipped.
                        If i <> 1 Then
                            Dim parnost_reda As Integer = (i Mod 2)
                            If parnost_reda = 0 Then Form_iskop2.DataGridView1.Rows(i).DefaultCellStyle.BackColor = Color.Aqua
                        End If

                        Dim eff1 As Integer = 0
                        If i_zbroj > 1 Then eff1 = (i_zbroj Mod 2)
                        ' Example: i_zbroj 1 passes, 2 gives eff1 0 and is skipped, and 3 gives 1
                        ' and passes. The block therefore runs for odd slots, which are the pipes.
                        If i_zbroj = 1 Or eff1 = 1 Then

                            ' Column 1 is cleared on the pipe row because list2_Y_UKUPNO is
                            ' written only for manholes.
                            Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(1).Value = ("")
                            Dim crtaj_revizije As Double
                            Dim crtaj_revizije1 As Double
                            Dim cot As Double
                            ' Vrsta_oznake of the pipe is scaled by 0.001, so "200" gives 0.2.
                            ' Both variables hold the same value, and one is added at each end of
                            ' the pipe.
                            crtaj_revizije = Math.Round((CDbl(list2_q1(i)) * 0.001), 2)
                            crtaj_revizije1 = Math.Round((CDbl(list2_q1(i)) * 0.001), 2)
                            ' cot is the mean of the upstream manhole's list2_q and the downstream
                            ' manhole's list2_kote_revizije, each raised by crtaj_revizije.
                            ' Example: 2.40 and 2.80 with 0.2 give (2.60 + 3.00) / 2 = 2.80.
                            cot = (CDbl(list2_q(i_zbroj - 1)) + crtaj_revizije + (CDbl(list2_kote_revizije(i_zbroj + 1)) + crtaj_revizije1)) / 2
                            cot = Math.Round(cot, 3)
                            Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(2).Value = (cot.ToString)
                            Form_iskop2.ListBox4.Items.Add(cot.ToString)
                            Dim cot_rov As Double
                            ' cot_rov averages list2_r and list2_kote_revizije1 in the same way.
                            ' It goes only to ListBox5, while columns 2 and 3 of the grid both
                            ' show cot.
                            cot_rov = (CDbl(list2_r(i_zbroj - 1)) + crtaj_revizije + (CDbl(list2_kote_revizije1(i_zbroj + 1)) + crtaj_revizije1)) / 2
                            cot_rov = Math.Round(cot_rov, 3)
                            Form_iskop2.ListBox5.Items.Add(cot_rov.ToString)
                            Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(3).Value = (cot.ToString)
                            Dim razlika As Double
                            ' razlika is the difference between the list2_DN_cijev values of the
                            ' manholes on either side of the pipe. Example: 47.3 − 12.5 = 34.8. It
                            ' is the length factor of every area and volume that follows.
                            razlika = Math.Round((CDbl(list2_DN_cijev(i_zbroj + 1)) - CDbl(list2_DN_cijev(i_zbroj - 1))), 2)
                            Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(4).Value = razlika.ToString
                            Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(5).Value = list2_kote_cijev1(i)

                            ' Izracun revizijskog okna; and iskop za rev.
                            ' CELIJE
                            Dim SIRINA_CELIJE As Double = 0
                            'ELIM na temelju DN cijevi - KANAL;
                            Dim sirina_cel1, sirina_cel2 As Double
                            sirina_cel1 = 0
                            ' The trench width is the larger of the width from depth and the width
                            ' from the pipe value, plus dbl_pros_RAZUPIRANJE. Example: 0.9 and 1.1
                            ' with 0.2 give 1.3. The three tests below cover every ordering of two
                            ' numbers.
                            sirina_cel1 = sirina_iskopa_dubina_rova(cot, CDbl(list2_kote_cijev1(i)))
                            sirina_cel2 = 0
                            sirina_cel2 = sirina_iskopa_dn_cijevi(CDbl(list2_kote_cijev1(i)), cot)
                            ' Kontrola 
                            If sirina_cel1 > sirina_cel2 Then
                                Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(6).Value = CStr(sirina_cel1 + dbl_pros_RAZUPIRANJE)
                                SIRINA_CELIJE = sirina_cel1 + dbl_pros_RAZUPIRANJE
                            End If
                            If sirina_cel2 > sirina_cel1 Then
                                Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(6).Value = CStr(sirina_cel2 + dbl_pros_RAZUPIRANJE)
                                SIRINA_CELIJE = sirina_cel2 + dbl_pros_RAZUPIRANJE
                            End If
                            If sirina_cel2 = sirina_cel1 Then
                                Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(6).Value = CStr(sirina_cel2 + dbl_pros_RAZUPIRANJE)
                                SIRINA_CELIJE = sirina_cel2 + dbl_pros_RAZUPIRANJE
                            End If

                            ' Izracun ŠL (m2)
                            Dim SIRINA_CELIJE_x_RAZLIKA_IZMEDJU_CEV As Double = 0
                            ' The plan area of the trench over the pipe length goes to column 7.
                            ' Example: 1.3 × 34.8 = 45.24.
                            SIRINA_CELIJE_x_RAZLIKA_IZMEDJU_CEV = Math.Round((SIRINA_CELIJE * razlika), 2)
                            Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(7).Value = (SIRINA_CELIJE_x_RAZLIKA_IZMEDJU_CEV).ToString

                            Dim PLOSNA_FI1, PLOSNA_FI2 As Double
                            PLOSNA_FI1 = 0
                            PLOSNA_FI2 = 0
                            ' Za okna donjega okna
                            If cot <= 2 Then
                                If kut_beta = 90 Then
                                    ' Example: 45.24 × 1.8 = 81.43.
                                    PLOSNA_FI1 = (SIRINA_CELIJE_x_RAZLIKA_IZMEDJU_CEV * cot)
                                    PLOSNA_FI1 = Math.Round(PLOSNA_FI1, 2)
                                    Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(8).Value = (PLOSNA_FI1).ToString
                                    ' The shaft volume is added only when the manhole before this
                                    ' pipe is marked "1" and pro_okna is on. That same test also
                                    ' decides for the closing manhole after the last pipe.
                                    If list2_vrsta_oznake(i - 1) = "1" Then
                                        If pro_okna = True Then
                                            Dim pro_o, pro_okn As Double
                                            Dim pro_o_fi11, pro_o_fi22, pro_o_all As Double
                                            ' The shaft volume is the shaft plan times depth minus
                                            ' SIRINA_CELIJE squared times depth, floored at 0.
                                            ' Each plan side is divided by 100 and raised by
                                            ' pro_okna_sirina. Example: sides 150 and 150,
                                            ' pro_okna_sirina 0.5, cot 1.8 and width 1.3 give 7.20
                                            ' − 3.04 = 4.16, written to the upstream manhole's
                                            ' cells 8 and 16.
                                            pro_o = (CDbl(list2_Prozor_predcijev_X(i - 1)) / 100 + pro_okna_sirina) * ((CDbl(list2_Prozor_predcijev(i - 1)) / 100) + pro_okna_sirina) * cot
                                            pro_o_fi11 = SIRINA_CELIJE * SIRINA_CELIJE * cot
                                            pro_o_all = Math.Round((pro_o - pro_o_fi11), 2)
                                            If pro_o_all < 0 Then pro_o_all = 0
                                            Form_iskop2.DataGridView1.Rows(i_zbroj - 1).Cells(8).Value = (pro_o_all).ToString
                                            Form_iskop2.DataGridView1.Rows(i_zbroj - 1).Cells(16).Value = (pro_o_all).ToString
                                            ' Only the last pipe, at slot trenutna_y − 2, also
                                            ' computes the shaft of the closing manhole at
                                            ' trenutna_y − 1. Every other manhole gets its value
                                            ' from the pipe that follows it.
                                            If i = trenutna_y - 2 Then
                                                pro_okn = (CDbl(list2_Prozor_predcijev_X(i + 1)) / 100 + pro_okna_sirina) * ((CDbl(list2_Prozor_predcijev(i + 1)) / 100) + pro_okna_sirina) * cot
                                                pro_o_fi22 = SIRINA_CELIJE * SIRINA_CELIJE * cot
                                                pro_o_all = Math.Round((pro_okn - pro_o_fi22), 2)
                                                If pro_o_all < 0 Then pro_o_all = 0
                                                ' The closing manhole's row at i_zbroj + 1 exists
                                                ' because each earlier slot added a spare row.
                                                Form_iskop2.DataGridView1.Rows(i_zbroj + 1).Cells(8).Value = (pro_o_all).ToString
                                                Form_iskop2.DataGridView1.Rows(i_zbroj + 1).Cells(16).Value = (pro_o_all).ToString
                                            End If
                                        End If
                                    End If

                                Else
                                    ' Pod kutem; tj. nadsloj;
                                    Dim nadsloj_fi, nadsloj_B As Double
                                    Dim nadsloj_a, horz_dubina As Double
                                    nadsloj_fi = 0 : nadsloj_a = 0
                                    Dim kut_priprema As Double = (Math.PI / 180)
                                    ' For sloped walls nadsloj_B is tan(90° − kut_beta), the
                                    ' horizontal offset per metre of depth on each side. Example:
                                    ' kut_beta 60 gives tan 30° ≈ 0.577.
                                    nadsloj_B = Tan((90 - kut_beta) * kut_priprema)
                                    horz_dubina = cot
                                    nadsloj_a = horz_dubina * nadsloj_B
                                    ' The cross-section is a trapezoid with bottom width
                                    ' SIRINA_CELIJE, depth cot and both walls sloped: b·h +
                                    ' h²·tan. Example: 1.3, 1.8 and 0.577 give 2.34 + 1.87 = 4.21
                                    ' m², and 4.21 × 34.8 ≈ 146.53.
                                    nadsloj_fi = SIRINA_CELIJE * cot + cot * nadsloj_a
                                    PLOSNA_FI1 = razlika * nadsloj_fi
                                    PLOSNA_FI1 = Math.Round((PLOSNA_FI1), 2)
                                    Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(8).Value = PLOSNA_FI1.ToString

                                    ' Za pro_okna pod kutem; 
                                    If list2_vrsta_oznake(i - 1) = "1" Then
                                        If pro_okna = True Then
                                            Dim pro_o, pro_okn As Double
                                            Dim pro_o_fi11, pro_o_fi22, pro_o_all As Double
                                            ' For sloped walls the shaft volume keeps the
                                            ' vertical-wall formula; only the trench section
                                            ' changes.
                                            pro_o = ((pro_okna_sirina + CDbl(list2_Prozor_predcijev_X(i - 1)) / 100) * (pro_okna_sirina + (CDbl(list2_Prozor_predcijev(i - 1)) / 100)) * cot)
                                            pro_o_fi11 = SIRINA_CELIJE * SIRINA_CELIJE * cot
                                            pro_o_all = Math.Round((pro_o - pro_o_fi11), 2)
                                            If pro_o_all < 0 Then pro_o_all = 0
                                            Form_iskop2.DataGridView1.Rows(i_zbroj - 1).Cells(8).Value = (pro_o_all).ToString
                                            Form_iskop2.DataGridView1.Rows(i_zbroj - 1).Cells(16).Value = (pro_o_all).ToString
                                            If i = trenutna_y - 2 Then
                                                pro_okn = (pro_okna_sirina + CDbl(list2_Prozor_predcijev_X(i + 1)) / 100) * (pro_okna_sirina + (CDbl(list2_Prozor_predcijev(i + 1)) / 100)) * cot
                                                pro_o_fi22 = SIRINA_CELIJE * SIRINA_CELIJE * cot
                                                pro_o_all = Math.Round((pro_okn - pro_o_fi22), 2)
                                                If pro_o_all < 0 Then pro_o_all = 0
                                                Form_iskop2.DataGridView1.Rows(i_zbroj + 1).Cells(8).Value = (pro_o_all).ToString
                                                Form_iskop2.DataGridView1.Rows(i_zbroj + 1).Cells(16).Value = (pro_o_all).ToString
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            ' Depths over 2 m are split: the first 2 m go to cell 8 and the rest
                            ' to cell 9; a depth of exactly 2 is all in cell 8 (the branch above).
                            If cot > 2 Then
                                Dim pl_Fi_Fi As Double
                                pl_Fi_Fi = 0
                                If kut_beta = 90 Then
                                    ' Donja okna;
                                    PLOSNA_FI1 = SIRINA_CELIJE_x_RAZLIKA_IZMEDJU_CEV * 2
                                    PLOSNA_FI1 = Math.Round((PLOSNA_FI1), 2)
                                    Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(8).Value = (PLOSNA_FI1).ToString
                                    PLOSNA_FI2 = SIRINA_CELIJE_x_RAZLIKA_IZMEDJU_CEV * (cot - 2)
                                    PLOSNA_FI2 = Math.Round((PLOSNA_FI2), 2)
                                    Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(9).Value = (PLOSNA_FI2).ToString

                                    ' Za pro_okna donje i gornje ispod 2 m;
                                    If list2_vrsta_oznake(i - 1) = "1" Then
                                        If pro_okna = True Then
                                            Dim pro_o, pro_okn As Double
                                            Dim pro_o_fi11, pro_o_fi22, pro_o_all As Double
                                            ' The shaft volume is split at 2 m in the same way.
                                            ' The share for the first 2 m goes to cell 8 of the
                                            ' manhole row.
                                            pro_o = (CDbl(list2_Prozor_predcijev_X(i - 1)) / 100 + pro_okna_sirina) * ((CDbl(list2_Prozor_predcijev(i - 1)) / 100) + pro_okna_sirina) * 2
                                            pro_o_fi11 = SIRINA_CELIJE * SIRINA_CELIJE * 2
                                            pro_o_all = Math.Round((pro_o - pro_o_fi11), 2)
                                            If pro_o_all < 0 Then pro_o_all = 0
                                            Form_iskop2.DataGridView1.Rows(i_zbroj - 1).Cells(8).Value = (pro_o_all).ToString
                                            ' pl_Fi_Fi carries this first share to the next block,
                                            ' which adds the remaining share and writes the sum to
                                            ' cell 16.
                                            pl_Fi_Fi = pro_o_all
                                            If i = trenutna_y - 2 Then
                                                pro_okn = (CDbl(list2_Prozor_predcijev_X(i + 1)) / 100 + pro_okna_sirina) * ((CDbl(list2_Prozor_predcijev(i + 1)) / 100) + pro_okna_sirina) * 2
                                                pro_o_fi22 = SIRINA_CELIJE * SIRINA_CELIJE * 2
                                                pro_o_all = Math.Round((pro_okn - pro_o_fi22), 2)
                                                If pro_o_all < 0 Then pro_o_all = 0
                                                Form_iskop2.DataGridView1.Rows(i_zbroj + 1).Cells(8).Value = (pro_o_all).ToString
                                            End If
                                        End If
                                    End If
                                    ' This second test has the same condition and handles the
                                    ' share beyond 2 m in cell 9.
                                    If list2_vrsta_oznake(i - 1) = "1" Then
                                        If pro_okna = True Then
                                            Dim pro_o1, pro_okn1 As Double
                                            Dim pro_o_fi3, pro_o_fi4, pro_o_all2 As Double
                                            pro_o1 = (CDbl(list2_Prozor_predcijev_X(i - 1)) / 100 + pro_okna_sirina) * ((CDbl(list2_Prozor_predcijev(i - 1)) / 100) + pro_okna_sirina) * (cot - 2)
                                            pro_o_fi3 = SIRINA_CELIJE * SIRINA_CELIJE * (cot - 2)
                                            pro_o_all2 = Math.Round((pro_o1 - pro_o_fi3), 2)
                                            If pro_o_all2 < 0 Then pro_o_all2 = 0
                                            Form_iskop2.DataGridView1.Rows(i_zbroj - 1).Cells(9).Value = (pro_o_all2).ToString
                                            ' Cell 16 gets pl_Fi_Fi: the manhole's part above 2 m
                                            ' from the block above plus the part below 2 m.
                                            pl_Fi_Fi = pl_Fi_Fi + pro_o_all2
                                            Form_iskop2.DataGridView1.Rows(i_zbroj - 1).Cells(16).Value = (pl_Fi_Fi).ToString
                                            If i = trenutna_y - 2 Then
                                                pro_okn1 = (CDbl(list2_Prozor_predcijev_X(i + 1)) / 100 + pro_okna_sirina) * ((CDbl(list2_Prozor_predcijev(i + 1)) / 100) + pro_okna_sirina) * (cot - 2)
                                                pro_o_fi4 = SIRINA_CELIJE * SIRINA_CELIJE * (cot - 2)
                                                pro_o_all2 = Math.Round((pro_okn1 - pro_o_fi4), 2)
                                                If pro_o_all2 < 0 Then pro_o_all2 = 0
                                                Form_iskop2.DataGridView1.Rows(i_zbroj + 1).Cells(9).Value = (pro_o_all2).ToString
                                                ' For the closing manhole the first share is read
                                                ' back from its cell 8 text with CDbl. It parses
                                                ' because the same culture's Double.ToString wrote
                                                ' it.
                                                pl_Fi_Fi = CDbl(Form_iskop2.DataGridView1.Rows(i_zbroj + 1).Cells(8).Value) + pro_o_all2
                                                Form_iskop2.DataGridView1.Rows(i_zbroj + 1).Cells(16).Value = (pl_Fi_Fi).ToString
                                            End If
                                        End If
                                    End If

                                Else
                                    Dim nadsloj_fi, nadsloj_B As Double
                                    Dim nadsloj_a, dubina_2 As Double
                                    nadsloj_fi = 0 : nadsloj_a = 0
                                    Dim kut_priprema As Double = (Math.PI / 180)
                                    ' Sloped case over 2 m: column 8 takes the trapezoid of the
                                    ' first 2 m, and column 9 takes the full trapezoid of depth
                                    ' cot minus that part. Together they equal the whole section
                                    ' times razlika, up to rounding.
                                    nadsloj_B = Tan((90 - kut_beta) * kut_priprema)
                                    ' 1x
                                    dubina_2 = 2
                                    nadsloj_a = dubina_2 * nadsloj_B
                                    ' Example: width 1.3 and tan 0.577 give 2.6 + 2.31 = 4.91 m²
                                    ' for the first 2 m.
                                    nadsloj_fi = SIRINA_CELIJE * 2 + 2 * nadsloj_a
                                    PLOSNA_FI1 = razlika * nadsloj_fi
                                    PLOSNA_FI1 = Math.Round((PLOSNA_FI1), 2)
                                    Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(8).Value = (PLOSNA_FI1).ToString
                                    Dim nadsloj_fi1, nadsloj_fi2, nadl_fi, horz_dubina As Double
                                    nadsloj_fi1 = 0 : nadsloj_fi2 = 0 : nadl_fi = 0
                                    horz_dubina = cot
                                    ' 2x 
                                    nadsloj_fi2 = horz_dubina * nadsloj_B
                                    ' Example: cot 2.8 gives 3.64 + 2.8 × 1.617 ≈ 8.17 m² in all,
                                    ' so column 9 gets (8.17 − 4.91) × 34.8 ≈ 113.34.
                                    nadsloj_fi1 = SIRINA_CELIJE * cot + (cot * nadsloj_fi2)
                                    nadl_fi = (nadsloj_fi1 - nadsloj_fi)
                                    PLOSNA_FI2 = razlika * nadl_fi
                                    PLOSNA_FI2 = Math.Round((PLOSNA_FI2), 2)
                                    Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(9).Value = (PLOSNA_FI2).ToString

                                    ' Za pro_okna donje i gornje ispod 2 m;
                                    If list2_vrsta_oznake(i - 1) = "1" Then
                                        If pro_okna = True Then
                                            Dim pro_o, pro_okn As Double
                                            Dim pro_o_fi11, pro_o_fi22, pro_o_all As Double
                                            ' As with vertical walls, the shaft shares for sloped
                                            ' walls are plain prisms split at 2 m and ignore the
                                            ' slope.
                                            pro_o = ((pro_okna_sirina + CDbl(list2_Prozor_predcijev_X(i - 1)) / 100) * (pro_okna_sirina + (CDbl(list2_Prozor_predcijev(i - 1)) / 100)) * 2)
                                            pro_o_fi11 = SIRINA_CELIJE * SIRINA_CELIJE * 2
                                            pro_o_all = Math.Round((pro_o - pro_o_fi11), 2)
                                            If pro_o_all < 0 Then pro_o_all = 0
                                            Form_iskop2.DataGridView1.Rows(i_zbroj - 1).Cells(8).Value = (pro_o_all).ToString
                                            pl_Fi_Fi = pro_o_all
                                            If i = trenutna_y - 2 Then
                                                pro_okn = (pro_okna_sirina + CDbl(list2_Prozor_predcijev_X(i + 1)) / 100) * (pro_okna_sirina + (CDbl(list2_Prozor_predcijev(i + 1)) / 100)) * 2
                                                pro_o_fi22 = SIRINA_CELIJE * SIRINA_CELIJE * 2
                                                pro_o_all = Math.Round((pro_okn - pro_o_fi22), 2)
                                                If pro_o_all < 0 Then pro_o_all = 0
                                                Form_iskop2.DataGridView1.Rows(i_zbroj + 1).Cells(8).Value = (pro_o_all).ToString
                                            End If
                                        End If
                                    End If

                                    If list2_vrsta_oznake(i - 1) = "1" Then
                                        If pro_okna = True Then
                                            Dim pro_o1, pro_okn1 As Double
                                            Dim pro_o_fi3, pro_o_fi4, pro_o_all2 As Double
                                            pro_o1 = ((pro_okna_sirina + CDbl(list2_Prozor_predcijev_X(i - 1)) / 100) * (pro_okna_sirina + CDbl(list2_Prozor_predcijev(i - 1)) / 100) * (cot - 2))
                                            pro_o_fi3 = SIRINA_CELIJE * SIRINA_CELIJE * (cot - 2)
                                            pro_o_all2 = Math.Round((pro_o1 - pro_o_fi3), 2)
                                            If pro_o_all2 < 0 Then pro_o_all2 = 0
                                            Form_iskop2.DataGridView1.Rows(i_zbroj - 1).Cells(9).Value = (pro_o_all2).ToString
                                            pl_Fi_Fi = pl_Fi_Fi + pro_o_all2
                                            Form_iskop2.DataGridView1.Rows(i_zbroj - 1).Cells(16).Value = (pl_Fi_Fi).ToString
                                            If i = trenutna_y - 2 Then
                                                pro_okn1 = ((pro_okna_sirina + CDbl(list2_Prozor_predcijev_X(i + 1)) / 100) * (pro_okna_sirina + CDbl(list2_Prozor_predcijev(i + 1)) / 100) * (cot - 2))
                                                pro_o_fi4 = SIRINA_CELIJE * SIRINA_CELIJE * (cot - 2)
                                                pro_o_all2 = Math.Round((pro_okn1 - pro_o_fi4), 2)
                                                If pro_o_all2 < 0 Then pro_o_all2 = 0
                                                Form_iskop2.DataGridView1.Rows(i_zbroj + 1).Cells(9).Value = (pro_o_all2).ToString
                                                pl_Fi_Fi = CDbl(Form_iskop2.DataGridView1.Rows(i_zbroj + 1).Cells(8).Value) + pro_o_all2
                                                Form_iskop2.DataGridView1.Rows(i_zbroj + 1).Cells(16).Value = (pl_Fi_Fi).ToString
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            ' Izracuni za ukupne duzine kanala;
                            Dim uk_m As Double = 0
                            If kut_beta = 90 Then
                                ' Column 10 uses a height of the pipe value × 0.001 plus
                                ' OBLOGA_ISKOP, times the plan area. Example: 200 and OBLOGA_ISKOP
                                ' 0.3 give 0.5 × 45.24 = 22.62.
                                uk_m = Math.Round((CDbl(list2_kote_cijev1(i)) * 0.001 + OBLOGA_ISKOP) * SIRINA_CELIJE_x_RAZLIKA_IZMEDJU_CEV, 2)
                                Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(10).Value = (uk_m).ToString
                            Else
                                ' %%%%%%% POD KUTOM; NADSLOJ %%%%%%%
                                Dim nadsloj_fi, nadsloj_B As Double
                                Dim nadsloj_a, dubina_d As Double
                                nadsloj_fi = 0 : nadsloj_a = 0

                                Dim kut_priprema As Double = (Math.PI / 180)
                                nadsloj_B = Tan((90 - kut_beta) * kut_priprema)
                                dubina_d = d_iskopa
                                nadsloj_a = dubina_d * nadsloj_B
                                ' For sloped walls the bottom width is first reduced by the slope
                                ' offset over d_iskopa on both sides. Example: 0.1 × 0.577 × 2 ≈
                                ' 0.115, so 1.3 becomes 1.18. The trapezoid rule is then applied
                                ' with that width and the same height as the vertical case.
                                nadsloj_a = nadsloj_a * 2
                                nadsloj_fi = Math.Round(SIRINA_CELIJE - nadsloj_a, 2)
                                Dim nadsloj_fi1, nadsloj_fi2, horz_dubina As Double
                                nadsloj_fi1 = 0 : nadsloj_fi2 = 0

                                horz_dubina = CDbl(list2_kote_cijev1(i)) * 0.001 + OBLOGA_ISKOP
                                nadsloj_fi2 = horz_dubina * nadsloj_B
                                nadsloj_fi1 = nadsloj_fi * horz_dubina + horz_dubina * nadsloj_fi2
                                uk_m = nadsloj_fi1 * razlika
                                uk_m = Math.Round((uk_m), 2)
                                Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(10).Value = (uk_m).ToString
                            End If

                            Dim volum_cijev As Double = 0
                            ' The pipe volume over the length is π(d/2)²·razlika, with d the pipe
                            ' value × 0.001. Example: 200 gives π × 0.01 × 34.8 ≈ 1.09 in column
                            ' 11.
                            volum_cijev = CDbl(list2_kote_cijev1(i)) * 0.001 / 2
                            volum_cijev = volum_cijev * volum_cijev
                            volum_cijev = volum_cijev * Math.PI * razlika
                            volum_cijev = Math.Round((volum_cijev), 2)
                            Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(11).Value = (volum_cijev).ToString

                            Dim ENTERIERI_uk_m3 As Double = 0
                            ' Column 12 is column 10 minus the pipe volume, for example 22.62 −
                            ' 1.09 = 21.53.
                            ENTERIERI_uk_m3 = Math.Round(uk_m - volum_cijev, 2)
                            Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(12).Value = (ENTERIERI_uk_m3).ToString

                            Dim kubature_izmedju_cijevi As Double = 0
                            If kut_beta = 90 Then
                                ' Column 13 is a layer of depth d_iskopa over the plan area.
                                ' Example: 0.1 × 45.24 = 4.52.
                                kubature_izmedju_cijevi = Math.Round(d_iskopa * SIRINA_CELIJE_x_RAZLIKA_IZMEDJU_CEV, 2)
                                Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(13).Value = (kubature_izmedju_cijevi).ToString ' m3
                            Else
                                'POD KUTOM iskop; 
                                Dim kut_priprema As Double = (Math.PI / 180)
                                Dim nadsloj_B As Double = Tan((90 - kut_beta) * kut_priprema)
                                Dim nadsloj_fi1, nadsloj_fi2, horz_dubina As Double
                                nadsloj_fi1 = 0 : nadsloj_fi2 = 0

                                horz_dubina = d_iskopa
                                nadsloj_fi2 = horz_dubina * nadsloj_B
                                ' For sloped walls column 13 uses the trapezoid of height d_iskopa
                                ' at the full width SIRINA_CELIJE.
                                nadsloj_fi1 = SIRINA_CELIJE * horz_dubina + horz_dubina * nadsloj_fi2
                                kubature_izmedju_cijevi = nadsloj_fi1 * razlika
                                kubature_izmedju_cijevi = Math.Round((kubature_izmedju_cijevi), 2)
                                Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(13).Value = (kubature_izmedju_cijevi).ToString ' m3
                            End If
                            Dim sl_povrata As Double = 0
                            Dim sl_ukupno As Double = 0
                            If kut_beta = 90 Then
                                ' sl_ukupno is the whole trench volume, and column 14 is what
                                ' remains after columns 10 and 13. Example: 45.24 × 2.8 = 126.67,
                                ' minus 22.62 and 4.52, gives 99.53.
                                sl_ukupno = (SIRINA_CELIJE_x_RAZLIKA_IZMEDJU_CEV * cot)
                                sl_povrata = Math.Round((sl_ukupno - uk_m - kubature_izmedju_cijevi), 2)
                                Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(14).Value = (sl_povrata).ToString ' m2
                            Else
                                Dim nadsloj_fi, nadsloj_B As Double
                                ' 2x PLOSNA_FI_2;
                                Dim PLOSNA_FI_2 As Double
                                PLOSNA_FI_2 = 0 : nadsloj_fi = 0
                                Dim kut_priprema As Double = (Math.PI / 180)
                                nadsloj_B = Tan((90 - kut_beta) * kut_priprema)
                                Dim horz_dubina As Double = cot
                                nadsloj_fi = horz_dubina * nadsloj_B
                                ' For sloped walls the whole volume is the full-depth trapezoid
                                ' times razlika, the same section that columns 8 and 9 split.
                                PLOSNA_FI_2 = SIRINA_CELIJE * cot + cot * nadsloj_fi
                                sl_ukupno = (razlika * PLOSNA_FI_2)
                                sl_povrata = Math.Round((sl_ukupno - uk_m - kubature_izmedju_cijevi), 2)
                                Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(14).Value = (sl_povrata).ToString
                            End If
                            Dim SL_razupiranje As Double = 0
                            ' The bracing area is written only when razupiranje is on, the depth
                            ' exceeds min_razupiranja and the walls are vertical. It covers two
                            ' walls of razlika × cot, for example 34.8 × 2.8 × 2 = 194.88. Sloped
                            ' trenches leave column 15 empty.
                            If razupiranje = True And cot > min_razupiranja Then
                                If kut_beta = 90 Then
                                    SL_razupiranje = Math.Round((razlika * cot * 2), 2) ' m2
                                    Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(15).Value = (SL_razupiranje).ToString
                                End If
                            End If
                            Dim iskop_ostalo As Double = 0
                            ' Column 16 of the pipe row is the whole volume minus column 14, which
                            ' equals columns 10 and 13 together up to rounding: 126.672 − 99.53 =
                            ' 27.14. On manhole rows the same column holds the shaft volumes.
                            iskop_ostalo = sl_ukupno - sl_povrata
                            iskop_ostalo = Math.Round(iskop_ostalo, 2)
                            Form_iskop2.DataGridView1.Rows(i_zbroj).Cells(16).Value = (iskop_ostalo).ToString
                        End If
                    End If
                    i_zbroj = i_zbroj + 1
                Next
                ' Suma na kraju
                Dim ZB As Double = 0 : Dim ZB1 As Double = 0 : Dim ZB2 As Double = 0
                Dim ZB3 As Double = 0 : Dim ZB4 As Double = 0
                Dim ZB5 As Double = 0 : Dim ZB6 As Double = 0 : Dim ZB7 As Double = 0
                Dim ZB8 As Double = 0

                Dim j As Integer
                ' A channel of one or two manholes adds fewer rows than the totals need, so rows
                ' are added up to the SUMA row at trenutna_y + 2.
                Do While Form_iskop2.DataGridView1.Rows.Count - 1 < trenutna_y + 3
                    Form_iskop2.DataGridView1.Rows.Add()
                Loop
                ' j runs over rows 0 to trenutna_y. Columns 8, 9 and 16 add pipe rows and the
                ' manhole shaft values, columns 10 and 11 are not summed, and an empty cell jumps
                ' to the next label.
                For j = 0 To (trenutna_y)
                    ' ZBROJ 1;
                    If Form_iskop2.DataGridView1.Rows(j).Cells(4).Value = ("") Or Form_iskop2.DataGridView1.Rows(j).Cells(4).Value = VariantType.Empty Then GoTo meta_meta
                    ' Cell values are Objects. Assigning one to a String here, and comparing it
                    ' with "" above, rely on late binding.
                    Dim tekst_celije As String = Form_iskop2.DataGridView1.Rows(j).Cells(4).Value
                    Dim q1 As Double = (0.6)
                    ' The cell text was written with the current culture's separator, and the same
                    ' swap as in the first pass is applied before CDbl.
                    If Mid(q1.ToString, 2, 1) = "." Then tekst_celije = tekst_celije.Replace(",", ".")
                    If Mid(q1.ToString, 2, 1) = "," Then tekst_celije = tekst_celije.Replace(".", ",")
                    ZB = ZB + CDbl(tekst_celije)
meta_meta:
                    ' ZBROJ 2;
                    If Form_iskop2.DataGridView1.Rows(j).Cells(7).Value = ("") Or Form_iskop2.DataGridView1.Rows(j).Cells(7).Value = VariantType.Empty Then GoTo meta_meta1
                    Dim tekst_celije_1 As String = Form_iskop2.DataGridView1.Rows(j).Cells(7).Value
                    Dim q1_1 As Double = (0.6)
                    If Mid(q1_1.ToString, 2, 1) = "." Then tekst_celije_1 = tekst_celije_1.Replace(",", ".")
                    If Mid(q1_1.ToString, 2, 1) = "," Then tekst_celije_1 = tekst_celije_1.Replace(".", ",")
                    ZB1 = ZB1 + CDbl(tekst_celije_1)
meta_meta1:
                    'ZBROJ 3; 
                    If Form_iskop2.DataGridView1.Rows(j).Cells(8).Value = ("") Or Form_iskop2.DataGridView1.Rows(j).Cells(8).Value = VariantType.Empty Then GoTo meta_meta2
                    Dim tekst_celije_2 As String = Form_iskop2.DataGridView1.Rows(j).Cells(8).Value
                    Dim q1_2 As Double = (0.6)
                    If Mid(q1_2.ToString, 2, 1) = "." Then tekst_celije_2 = tekst_celije_2.Replace(",", ".")
                    If Mid(q1_2.ToString, 2, 1) = "," Then tekst_celije_2 = tekst_celije_2.Replace(".", ",")
                    ZB2 = ZB2 + CDbl(tekst_celije_2)
meta_meta2:
                    'ZBROJ 4;
                    If Form_iskop2.DataGridView1.Rows(j).Cells(9).Value = ("") Or Form_iskop2.DataGridView1.Rows(j).Cells(9).Value = VariantType.Empty Then GoTo meta_meta3
                    Dim tekst_celije_3 As String = Form_iskop2.DataGridView1.Rows(j).Cells(9).Value
                    Dim q1_3 As Double = (0.6)
                    If Mid(q1_3.ToString, 2, 1) = "." Then tekst_celije_3 = tekst_celije_3.Replace(",", ".")
                    If Mid(q1_3.ToString, 2, 1) = "," Then tekst_celije_3 = tekst_celije_3.Replace(".", ",")
                    ZB3 = ZB3 + CDbl(tekst_celije_3)
meta_meta3:
                    'ZBROJ 5;
                    If Form_iskop2.DataGridView1.Rows(j).Cells(12).Value = ("") Or Form_iskop2.DataGridView1.Rows(j).Cells(12).Value = VariantType.Empty Then GoTo meta_meta4
                    Dim tekst_celije_4 As String = Form_iskop2.DataGridView1.Rows(j).Cells(12).Value
                    Dim q1_4 As Double = (0.6)
                    If Mid(q1_4.ToString, 2, 1) = "." Then tekst_celije_4 = tekst_celije_4.Replace(",", ".")
                    If Mid(q1_4.ToString, 2, 1) = "," Then tekst_celije_4 = tekst_celije_4.Replace(".", ",")
                    ZB4 = ZB4 + CDbl(tekst_celije_4)
meta_meta4:
                    'ZBROJ 6;
                    If Form_iskop2.DataGridView1.Rows(j).Cells(13).Value = ("") Or Form_iskop2.DataGridView1.Rows(j).Cells(13).Value = VariantType.Empty Then GoTo meta_meta5
                    Dim tekst_celije_5 As String = Form_iskop2.DataGridView1.Rows(j).Cells(13).Value
                    Dim q1_5 As Double = (0.6)
                    If Mid(q1_5.ToString, 2, 1) = "." Then tekst_celije_5 = tekst_celije_5.Replace(",", ".")
                    If Mid(q1_5.ToString, 2, 1) = "," Then tekst_celije_5 = tekst_celije_5.Replace(".", ",")
                    ZB5 = ZB5 + CDbl(tekst_celije_5)
meta_meta5:
                    'ZBROJ 7;
                    If Form_iskop2.DataGridView1.Rows(j).Cells(14).Value = ("") Or Form_iskop2.DataGridView1.Rows(j).Cells(14).Value = VariantType.Empty Then GoTo meta_meta6
                    Dim tekst_celije_6 As String = Form_iskop2.DataGridView1.Rows(j).Cells(14).Value
                    Dim q1_6 As Double = (0.6)
                    If Mid(q1_6.ToString, 2, 1) = "." Then tekst_celije_6 = tekst_celije_6.Replace(",", ".")
                    If Mid(q1_6.ToString, 2, 1) = "," Then tekst_celije_6 = tekst_celije_6.Replace(".", ",")
                    ZB6 = ZB6 + CDbl(tekst_celije_6)
meta_meta6:
                    'ZBROJ 8;
                    If Form_iskop2.DataGridView1.Rows(j).Cells(15).Value = ("") Or Form_iskop2.DataGridView1.Rows(j).Cells(15).Value = VariantType.Empty Then GoTo meta_meta7
                    Dim tekst_celije_7 As String = Form_iskop2.DataGridView1.Rows(j).Cells(15).Value
                    Dim q1_7 As Double = (0.6)
                    If Mid(q1_7.ToString, 2, 1) = "." Then tekst_celije_7 = tekst_celije_7.Replace(",", ".")
                    If Mid(q1_7.ToString, 2, 1) = "," Then tekst_celije_7 = tekst_celije_7.Replace(".", ",")
                    ZB7 = ZB7 + CDbl(tekst_celije_7)
meta_meta7:
                    'ZBROJ 9;
                    If Form_iskop2.DataGridView1.Rows(j).Cells(16).Value = ("") Or Form_iskop2.DataGridView1.Rows(j).Cells(16).Value = VariantType.Empty Then GoTo meta_meta8
                    Dim tekst_celije_8 As String = Form_iskop2.DataGridView1.Rows(j).Cells(16).Value
                    Dim q1_8 As Double = (0.6)
                    If Mid(q1_8.ToString, 2, 1) = "." Then tekst_celije_8 = tekst_celije_8.Replace(",", ".")
                    If Mid(q1_8.ToString, 2, 1) = "," Then tekst_celije_8 = tekst_celije_8.Replace(".", ",")
                    ZB8 = ZB8 + CDbl(tekst_celije_8)
meta_meta8:
                Next

                ' The totals go in row trenutna_y + 2, a spare row of the grid loop or of the loop
                ' above.
                Form_iskop2.DataGridView1.Rows(trenutna_y + 2).Cells(0).Value = ("SUMA")
                ' ZB, the sum of column 4, totals the razlika of every pipe, which is the channel
                ' length from the first to the last manhole's station.
                Form_iskop2.DataGridView1.Rows(trenutna_y + 2).Cells(4).Value = ZB.ToString
                Form_iskop2.DataGridView1.Rows(trenutna_y + 2).Cells(7).Value = ZB1.ToString
                Form_iskop2.DataGridView1.Rows(trenutna_y + 2).Cells(8).Value = ZB2.ToString
                Form_iskop2.DataGridView1.Rows(trenutna_y + 2).Cells(9).Value = ZB3.ToString
                Form_iskop2.DataGridView1.Rows(trenutna_y + 2).Cells(12).Value = ZB4.ToString
                Form_iskop2.DataGridView1.Rows(trenutna_y + 2).Cells(13).Value = ZB5.ToString
                Form_iskop2.DataGridView1.Rows(trenutna_y + 2).Cells(14).Value = ZB6.ToString
                Form_iskop2.DataGridView1.Rows(trenutna_y + 2).Cells(15).Value = ZB7.ToString
                Form_iskop2.DataGridView1.Rows(trenutna_y + 2).Cells(16).Value = ZB8.ToString
                Form_iskop2.DataGridView1.Rows(trenutna_y + 2).DefaultCellStyle.BackColor = Color.Orange

                ' These defaults stay when no settings circle exists, so the title then reads
                ' "Kanal_" followed by the channel number.
                Dim kan As String = "Kanal_" & br_kanala
                Dim Vrsta_kanal As String = "Mjesoviti"
                Dim BREND As String = "0"
                Dim ObjIdCol_EV1 As New ObjectIdCollection
                Dim sfTv_EV1(1) As TypedValue
                sfTv_EV1.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                ' The settings circle's application name also ends in the channel number. Example:
                ' br_kanala "3" gives "ESScad_KANAL_POSTAVKE_3".
                sfTv_EV1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & br_kanala & ""), 1)

                Dim sf_EV1 As SelectionFilter = New SelectionFilter(sfTv_EV1)
                Dim edd_EV1 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                Dim prSr_EV1 As PromptSelectionResult = edd_EV1.SelectAll(sf_EV1)
                If prSr_EV1.Status = PromptStatus.OK Then
                    Dim set_ev1 As SelectionSet = prSr_EV1.Value
                    ObjIdCol_EV1 = New ObjectIdCollection(set_ev1.GetObjectIds)
                    For Each psuID In ObjIdCol_EV1
                        Dim psu As Entity = tr.GetObject(psuID, OpenMode.ForRead)
                        Dim c As Integer = 0
                        ' PronaÄ‘i XData filter
                        Dim psu_rb As ResultBuffer = psu.GetXDataForApplication("ESScad_KANAL_POSTAVKE_" & br_kanala & "")
                        ' A settings circle without its XData leaves through Exit Function before
                        ' any result is assigned. The caller then receives Nothing, and the form
                        ' is never shown.
                        If psu_rb Is Nothing Then
                            tr.Dispose()
                            Exit Function
                        End If
                        ' The entries are positional: entry 1 is the channel name used in the
                        ' title, and entries 2 and 3 go to Vrsta_kanal and BREND. With several
                        ' settings circles, the last one read wins.
                        For Each tv In psu_rb
                            ' Ispisi XData Way
                            If c = 1 Then
                                kan = tv.Value.ToString
                            End If
                            If c = 2 Then
                                Vrsta_kanal = tv.Value.ToString
                            End If
                            If c = 3 Then
                                BREND = tv.Value.ToString
                            End If
                            c = c + 1
                        Next
                    Next
                End If
                Form_iskop2.Text = "Dokaznica zemljanih masa (HRN EN 1610) - " & kan & ""
                ' The module-level PROMJENA_CELIJE and list2_count_za_iskop are set before the
                ' dialog opens, so code running while it is shown sees this channel's slot count.
                PROMJENA_CELIJE = 1
                list2_count_za_iskop = trenutna_y

                ' Columns 2, 3 and 6, which hold both depth columns and the trench width, are
                ' tinted yellow.
                Form_iskop2.DataGridView1.Columns(2).DefaultCellStyle.BackColor = Color.Yellow
                Form_iskop2.DataGridView1.Columns(3).DefaultCellStyle.BackColor = Color.Yellow
                Form_iskop2.DataGridView1.Columns(6).DefaultCellStyle.BackColor = Color.Yellow
                ' ShowModalDialog blocks until the form is closed. The read transaction remains
                ' open during that time and is committed only afterwards.
                Application.ShowModalDialog(Form_iskop2)
            End If
            tr.Commit()
            tr.Dispose()
        End Using
        izracun_iskopa = True
    End Function


End Module
