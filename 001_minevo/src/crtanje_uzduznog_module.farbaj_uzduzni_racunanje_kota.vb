' Builds a channel's longitudinal profile inside one database transaction, in two stages. First it
' reads positional ESScad xdata from the drawing into parallel string arrays. Then it lays out the
' profile from those arrays in three passes: a table grid, one column per manhole and one span per
' pipe segment. The channel's ID list is read as alternating manholes and pipes, so list position
' 2k is manhole k (counting from 0) and 2k + 1 is the pipe leaving it; the drawing passes index
' the arrays on that basis. Module-level state is shared with the rest of the program:
' LISTA_OBJECT_ID is cleared and refilled, pokazatelj_pm and str_lejer_uzduzni are set, and
' vrati_tocku_uzduzni, round_posto, v19_postojeci_teren and LISTA_PAD_OB_ID are read. Every line
' and text added in the manhole and segment passes carries two xdata records: one under lejer &
' "_P" holding the owning ID and a short role tag, and one under an app named after that ID.
Imports Bricscad.ApplicationServices
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports System.Windows.Forms
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Math
Imports System.Security.Permissions
Imports System.Management
Imports Teigha.Colors
Imports System.IO.Ports
Imports Newtonsoft.Json


Partial Module crtanje_uzduznog_module
    ''' <summary>
    ''' Draws the longitudinal profile of one channel on layer lejer. It reads the channel list
    ''' from the circle tagged with the channel app and matches the drawing's manholes and pipes
    ''' to it. It then draws the table grid; the levels, depths and station of each manhole; and
    ''' for each segment the distance, slope, DN, pipe outline, trench bottom and terrain lines.
    ''' Returns False when no ElneVo block exists or a selected object lacks xdata for its
    ''' app, and True otherwise.
    ''' </summary>
    Public Function farbaj_uzduzni_racunanje_kota(lejer As String, skala As String, d_iskopa As Double, int_kote As Integer, pravi_broj_stupaca As Integer)

        Dim tocka_uzduzni As String = "0" ' tocka gdje lociram uzduzni profil
        ' Holds field 1 of each object's ESScad record, its ID. It is the only field left out of
        ' the decimal-separator rewrite further down, so it is compared with the channel list
        ' exactly as stored.
        Dim ESS_OB_ID As String = "0"

        ' Each of these strings takes one positional field of the ESScad record (oznaka_cijevi is
        ' field 10, ESS_ID_OD is field 30). They are declared outside the object loop. When an
        ' object's record has fewer than 30 fields, the missing ones keep the values read from the
        ' object before it.
        Dim oznaka_cijevi As String
        Dim ID_OD As String
        Dim tip_TV As String
        Dim escad_id_OD As String
        Dim STAJA As String
        Dim DULJINA As String
        Dim DULJINA_SIR As String
        Dim D_IZMJERE As String
        Dim KO As String
        Dim UK_PAD As String

        ' Field 2 is the object's kind. Only "REVIZIJSKO OKNO" (stored as a manhole) and "CIJEV"
        ' (stored as a pipe) lead to anything. An object of any other kind whose ID is listed is
        ' matched but stored nowhere.
        Dim ESS_VRSTA As String = "0"

        Dim CIJEVI_UKUPNO As String
        Dim ESS_KO_UP As String
        Dim ESS_KANALI As String
        Dim ESS_KOTE_ULJEVA As String
        Dim ESS_KOTA_DNA As String
        Dim VISINA_KORISNA As String
        Dim VISINA_REDUKCIJA_IS As String
        Dim ESS_Azimut As String
        Dim ESS_DULJINA As String
        Dim ESS_DEBLJINA As String

        Dim ESS_KOORDINATE As String = "0"
        Dim ESS_ID_OD As String
        Dim ESS_padovi As String = "0"
        Dim ESS_OZNAKA As String = "0"
        Dim ESS_KOTA_TERENA As String = "0"
        Dim ESS_KOTA_POKLOPCA As String = "0"
        Dim ESS_STACIONAZA As String = "0"
        Dim ESS_KOTA_IZLJEVA As String = "0"


        oznaka_cijevi = "0"
        ID_OD = "0"
        tip_TV = "0"
        escad_id_OD = "0"
        STAJA = "0"
        DULJINA = "0"
        DULJINA_SIR = "0"
        D_IZMJERE = "0"
        KO = "0"
        UK_PAD = "0"

        CIJEVI_UKUPNO = "0"
        ESS_KO_UP = "0"
        ESS_KANALI = "0"
        ESS_KOTE_ULJEVA = "0"
        ESS_KOTA_DNA = "0"
        VISINA_KORISNA = "0"
        VISINA_REDUKCIJA_IS = "0"
        ESS_Azimut = "0"
        ESS_DULJINA = "0"
        ESS_DEBLJINA = "0"

        ESS_ID_OD = "0"


        ' LISTA_OBJECT_ID is module-level and kept in step with the channel ID list. It is emptied
        ' here, padded with one ObjectId.Null per list entry once the list is read, and filled by
        ' position when an object matches. The segment pass later reads pipe entities from it by
        ' the same positions, so its order must stay aligned with the list.
        LISTA_OBJECT_ID.Clear()

        Dim lejer_za_usporedbu As Integer
        ' Placeholder bound only. No array is sized with it, because the function returns unless
        ' the block count below replaces it.
        lejer_za_usporedbu = 10

        Dim naziv_kanala_lejer As String
        ' The channel name is lejer without its first 10 characters; a 12-character lejer, for
        ' example, yields its last two. The name is appended to every channel-specific app name
        ' and compared with the entries of a manhole's ESS_KANALI list. A lejer shorter than 10
        ' characters makes the requested length negative, which Right rejects with an
        ' ArgumentException.
        naziv_kanala_lejer = Right(lejer, lejer.Length - 10)

        Dim tocka0 As Point3d
        Dim tocka1 As Point3d
        Dim tocka2 As Point3d
        Dim tocka3 As Point3d
        Dim tocka4 As Point3d
        Dim tocka5 As Point3d
        Dim tocka6 As Point3d
        Dim tocka7 As Point3d

        Dim CIJEV_X_ID As New ObjectIdCollection
        Dim aDbTypValue_k(1) As Teigha.DatabaseServices.TypedValue

        ' Counts every block reference that carries ElneVo xdata. That count, doubled, sizes
        ' the per-position arrays below.
        aDbTypValue_k(0) = New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "INSERT")
        aDbTypValue_k(1) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
        Dim oSelFilter_k As New SelectionFilter(aDbTypValue_k)
        Dim oEditor_k As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        Dim oPSR_k As PromptSelectionResult = oEditor_k.SelectAll(oSelFilter_k)

        ' Any status other than OK, including an empty selection, ends the call before the
        ' transaction opens, so the drawing is left untouched. Only LISTA_OBJECT_ID has been
        ' emptied by then.
        If oPSR_k.Status <> PromptStatus.OK Then
            Return False
        End If

        If oPSR_k.Status = PromptStatus.OK Then
            Dim oSSet_k As SelectionSet = oPSR_k.Value
            ' Two slots per block: 6 blocks give an upper bound of 12, so each array below holds
            ' 13 elements because VB array bounds are inclusive. Channel list positions and
            ' manhole indexes both address these arrays.
            lejer_za_usporedbu = oSSet_k.Count * 2
        End If

        ' ESS_OD, ESS_KM, ESS_LUK, ESS_LIK and ESS_CID are indexed by position in the channel ID
        ' list, where manholes and pipes both take slots. ESS_CID1, ESS_KM1, ESS_STA2 and the
        ' arrays ending in 10 are indexed by manhole order, which is the list position divided by
        ' 2.
        Dim ESS_OD(lejer_za_usporedbu) As String
        Dim ESS_KM(lejer_za_usporedbu) As String
        Dim ESS_LUK(lejer_za_usporedbu) As String
        Dim ESS_LIK(lejer_za_usporedbu) As String
        Dim ESS_CID(lejer_za_usporedbu) As String
        Dim ESS_STA2(lejer_za_usporedbu) As String
        Dim ESS_KOTA4_TERENA10(lejer_za_usporedbu) As String
        Dim ESS_CID1(lejer_za_usporedbu) As String
        Dim ESS_KM1(lejer_za_usporedbu) As String
        Dim ESS_KOTA_IZLJEVA10(lejer_za_usporedbu) As String
        Dim ESS_KOTA_ULJEVA10(lejer_za_usporedbu) As String
        Dim ESS_KOTA_DNA10(lejer_za_usporedbu) As String
        Dim ESS_STA10(lejer_za_usporedbu) As String
        Dim ESS_KOTA4_POKLOPAC10(lejer_za_usporedbu) As String

        ' Ends as the number of manholes and pipes matched in the last channel circle where any
        ' match occurred. The segment pass searches ESS_OD only up to this count.
        Dim pozicija_objet_id_lista As Integer
        Dim brojac As Integer
        pozicija_objet_id_lista = 0
        brojac = 0

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim aktivni_dokument As Document ''' ovo sprecava ERROR prilikom importa CIJEV podataka

        aktivni_dokument = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument ''' ovo sprecava ERROR prilikom importa CIJEV podataka

        Dim db As Database = aktivni_dokument.Database

        pokazatelj_pm = 0 ' mora biti prije crtanja profila, gleda razmak prije kreiranja profila nastaje pravi bug

        str_lejer_uzduzni = lejer

        ' All reads and every new object go through this single transaction. The early False
        ' returns dispose it without Commit, so nothing done inside it is kept. Only the brojac =
        ' 0 exit and the normal end commit.
        Using trans As Transaction = db.TransactionManager.StartTransaction()

            Dim CIJEVI_X_ID_new As New ObjectIdCollection

            Dim aDbTypValue_kanal(1) As Teigha.DatabaseServices.TypedValue
            aDbTypValue_kanal(0) = New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "Circle,")
            aDbTypValue_kanal(1) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_U" & naziv_kanala_lejer)
            Dim oSelFilter_k_1 As New SelectionFilter(aDbTypValue_kanal)
            Dim oEditor_k_1 As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            Dim oPSR_k_1 As PromptSelectionResult = oEditor_k_1.SelectAll(oSelFilter_k_1)

            Dim CIJEVI_KANAL As New ObjectIdCollection

            Dim aDbTypValue_kanalX(1) As Teigha.DatabaseServices.TypedValue
            aDbTypValue_kanalX(0) = New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "Circle,")
            ' Only circles whose xdata sits under "ESScad_KANAL" plus the channel name are
            ' read. Each such circle carries this channel's ordered list of object IDs.
            aDbTypValue_kanalX(1) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & naziv_kanala_lejer)
            Dim oSelFilter_k_1X As New SelectionFilter(aDbTypValue_kanalX)
            Dim oEditor_k_1X As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            Dim oPSR_k_1X As PromptSelectionResult = oEditor_k_1X.SelectAll(oSelFilter_k_1X)

            ' When no circle carries this channel's ESScad_KANAL xdata, the whole read-and-draw
            ' block is skipped. The transaction is then committed empty and the function returns
            ' True with no profile drawn.
            If oPSR_k_1X.Status = PromptStatus.OK Then
                Dim oSSet_k1X As SelectionSet = oPSR_k_1X.Value
                CIJEVI_KANAL = New ObjectIdCollection(oSSet_k1X.GetObjectIds)


                For Each obj As Object In CIJEVI_KANAL

                    Dim oEnt As Entity = CType(trans.GetObject(obj, OpenMode.ForRead), Entity)
                    Dim pozicija_pad_id_granica As Integer
                    pozicija_pad_id_granica = 0


                    ' The selection filter already demands this app, so the record is expected
                    ' here. If it is absent, the transaction is dropped uncommitted and False is
                    ' returned.
                    Dim xRegBuf As ResultBuffer = oEnt.GetXDataForApplication("ESScad_KANAL" & naziv_kanala_lejer)
                    If xRegBuf Is Nothing Then
                        trans.Dispose()
                        Return False
                    End If

                    ' Both counters restart for each channel circle. This is why brojac and
                    ' pozicija_objet_id_lista end up describing the last circle in which something
                    ' matched.
                    Dim rbCounter_id As Integer = 0
                    Dim rbCounter_el As Integer = 0

                    ' Position 0 of the record is the app name itself. Position 1 holds the
                    ' channel's IDs as one ";"-separated string and is the only value acted on;
                    ' later positions only advance the counter.
                    For Each td As TypedValue In xRegBuf
                        '##########
                        If pozicija_pad_id_granica = 1 Then  ' Faza 5 staviti u listu sve pad id od granica
                            Dim stComment As String
                            stComment = td.Value.ToString

                            ' A list such as "A1;P1;A2" splits into three entries. Each entry's
                            ' index is the list position ss used for matching and for the
                            ' position-indexed arrays.
                            Dim vstr() As String = stComment.Split(";"c)

                            ' Receives the raw ID list and a key built from the channel name
                            ' before any matching happens. LISTA_PAD_OB_ID, which the segment pass
                            ' reads by the same list positions, is checked there for size before
                            ' use.
                            PAD_CIJEVI_STAVI_U_LISTU_OBJECT_ID(stComment, "ESS_KANAL_" & naziv_kanala_lejer)
                            ' One null placeholder per entry lets LISTA_OBJECT_ID(ss) be assigned
                            ' by position. An entry that never matches stays ObjectId.Null and is
                            ' passed on as such later.
                            For i As Integer = 0 To UBound(vstr)
                                LISTA_OBJECT_ID.Add(ObjectId.Null)
                            Next

                            Dim CIJEVI_X_ID_NOVI As New ObjectIdCollection

                            ' Selects every block reference or line that carries ElneVo
                            ' xdata. All of them are scanned once per channel circle, and each
                            ' one is compared with every listed ID.
                            Dim aDbTypValue(4) As Teigha.DatabaseServices.TypedValue
                            aDbTypValue(0) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                            aDbTypValue(1) = New Teigha.DatabaseServices.TypedValue(DxfCode.Operator, "<or")
                            aDbTypValue(2) = New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "INSERT")
                            aDbTypValue(3) = New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "Line,")
                            aDbTypValue(4) = New Teigha.DatabaseServices.TypedValue(DxfCode.Operator, "or>")
                            Dim oSelFilter As New SelectionFilter(aDbTypValue)
                            Dim oEditor As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                            Dim oPSR As PromptSelectionResult = oEditor.SelectAll(oSelFilter)

                            If oPSR.Status = PromptStatus.OK Then
                                Dim oSSet As SelectionSet = oPSR.Value
                                CIJEVI_X_ID_NOVI = New ObjectIdCollection(oSSet.GetObjectIds)


                                For Each obj_cijev As Object In CIJEVI_X_ID_NOVI

                                    Dim oEnt_cijev As Entity = CType(trans.GetObject(obj_cijev, OpenMode.ForRead), Entity)
                                    Dim pozicija_xdata As Integer
                                    pozicija_xdata = 0


                                    ' A selected object without ElneVo xdata returns False
                                    ' and drops everything done so far.
                                    Dim xRegBuf_cijev As ResultBuffer = oEnt_cijev.GetXDataForApplication("ESScad")
                                    If xRegBuf_cijev Is Nothing Then
                                        trans.Dispose()
                                        Return False
                                    End If

                                    ' Fields are taken purely by their index in the record, not by
                                    ' any key. The profile is built from field 1 (ID), 2 (kind), 5
                                    ' (designation, or DN for a pipe), 6 (terrain level), 7 (cover
                                    ' level), 8 (station), 9 (ESS_KOTA_IZLJEVA), 22 and 23
                                    ' (channel list and matching ULJEVA levels), 24 (bottom
                                    ' level), 29 (wall thickness) and 30 (ID/OD flag). Each value
                                    ' is turned into text with ToString.
                                    For Each td_cijev As TypedValue In xRegBuf_cijev
                                        '##########
                                        If pozicija_xdata = 1 Then
                                            ESS_OB_ID = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 2 Then
                                            ESS_VRSTA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 3 Then
                                            ESS_KOORDINATE = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 4 Then
                                            ESS_padovi = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 5 Then
                                            ESS_OZNAKA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 6 Then
                                            ESS_KOTA_TERENA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 7 Then
                                            ESS_KOTA_POKLOPCA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 8 Then
                                            ESS_STACIONAZA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 9 Then
                                            ESS_KOTA_IZLJEVA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 10 Then
                                            oznaka_cijevi = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 11 Then
                                            ID_OD = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 12 Then
                                            tip_TV = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 13 Then
                                            escad_id_OD = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 14 Then
                                            STAJA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 15 Then
                                            DULJINA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 16 Then
                                            DULJINA_SIR = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 17 Then
                                            D_IZMJERE = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 18 Then
                                            KO = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 19 Then
                                            UK_PAD = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 20 Then
                                            CIJEVI_UKUPNO = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 21 Then
                                            ESS_KO_UP = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 22 Then
                                            ESS_KANALI = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 23 Then
                                            ESS_KOTE_ULJEVA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 24 Then
                                            ESS_KOTA_DNA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 25 Then
                                            VISINA_KORISNA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 26 Then
                                            VISINA_REDUKCIJA_IS = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 27 Then
                                            ESS_Azimut = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 28 Then
                                            ESS_DULJINA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 29 Then
                                            ESS_DEBLJINA = td_cijev.Value.ToString
                                        End If
                                        If pozicija_xdata = 30 Then
                                            ESS_ID_OD = td_cijev.Value.ToString
                                        End If

                                        ' The counter starts at 0 on the app-name entry, so the
                                        ' field numbers tested above equal each typed value's
                                        ' index in the record.
                                        pozicija_xdata = pozicija_xdata + 1

                                        '##########
                                    Next


                                    'travanj 2025. kod stvaranja lejera rade problemi kad su zarez i tocka viseznacni
                                    Dim tocka_zarez As Double
                                    ' 0.6 formatted in the current culture shows the decimal
                                    ' separator as its second character, giving "0.6" or "0,6".
                                    ' Every field except ESS_OB_ID is then rewritten to that
                                    ' separator, so later CDbl and Format calls parse the values
                                    ' under the same culture. Under a comma culture, for example,
                                    ' a stored "100.35" becomes "100,35". The rewrite applies to
                                    ' text fields too, so any dot or comma in a name or list
                                    ' changes with it.
                                    tocka_zarez = 0.6
                                    If Mid(tocka_zarez.ToString, 2, 1) = "." Then
                                        ESS_VRSTA = ESS_VRSTA.Replace(",", ".")
                                        ESS_KOORDINATE = ESS_KOORDINATE.Replace(",", ".")
                                        ESS_padovi = ESS_padovi.Replace(",", ".")
                                        ESS_OZNAKA = ESS_OZNAKA.Replace(",", ".")
                                        ESS_KOTA_TERENA = ESS_KOTA_TERENA.Replace(",", ".")
                                        ESS_KOTA_POKLOPCA = ESS_KOTA_POKLOPCA.Replace(",", ".")
                                        ESS_STACIONAZA = ESS_STACIONAZA.Replace(",", ".")
                                        ESS_KOTA_IZLJEVA = ESS_KOTA_IZLJEVA.Replace(",", ".")
                                        oznaka_cijevi = oznaka_cijevi.Replace(",", ".")
                                        ID_OD = ID_OD.Replace(",", ".")
                                        tip_TV = tip_TV.Replace(",", ".")
                                        escad_id_OD = escad_id_OD.Replace(",", ".")
                                        STAJA = STAJA.Replace(",", ".")
                                        DULJINA = DULJINA.Replace(",", ".")
                                        DULJINA_SIR = DULJINA_SIR.Replace(",", ".")
                                        D_IZMJERE = D_IZMJERE.Replace(",", ".")
                                        KO = KO.Replace(",", ".")
                                        UK_PAD = UK_PAD.Replace(",", ".")
                                        CIJEVI_UKUPNO = CIJEVI_UKUPNO.Replace(",", ".")
                                        ESS_KO_UP = ESS_KO_UP.Replace(",", ".")
                                        ESS_KANALI = ESS_KANALI.Replace(",", ".")
                                        ESS_KOTE_ULJEVA = ESS_KOTE_ULJEVA.Replace(",", ".")
                                        ESS_KOTA_DNA = ESS_KOTA_DNA.Replace(",", ".")
                                        VISINA_KORISNA = VISINA_KORISNA.Replace(",", ".")
                                        VISINA_REDUKCIJA_IS = VISINA_REDUKCIJA_IS.Replace(",", ".")
                                        ESS_Azimut = ESS_Azimut.Replace(",", ".")
                                        ESS_DULJINA = ESS_DULJINA.Replace(",", ".")
                                        ESS_DEBLJINA = ESS_DEBLJINA.Replace(",", ".")
                                        ESS_ID_OD = ESS_ID_OD.Replace(",", ".")
                                    End If

                                    If Mid(tocka_zarez.ToString, 2, 1) = "," Then
                                        ' hrvatski broj 0,6
                                        ESS_VRSTA = ESS_VRSTA.Replace(".", ",")
                                        ESS_KOORDINATE = ESS_KOORDINATE.Replace(".", ",")
                                        ESS_padovi = ESS_padovi.Replace(".", ",")
                                        ESS_OZNAKA = ESS_OZNAKA.Replace(".", ",")
                                        ESS_KOTA_TERENA = ESS_KOTA_TERENA.Replace(".", ",")
                                        ESS_KOTA_POKLOPCA = ESS_KOTA_POKLOPCA.Replace(".", ",")
                                        ESS_STACIONAZA = ESS_STACIONAZA.Replace(".", ",")
                                        ESS_KOTA_IZLJEVA = ESS_KOTA_IZLJEVA.Replace(".", ",")
                                        oznaka_cijevi = oznaka_cijevi.Replace(".", ",")
                                        ID_OD = ID_OD.Replace(".", ",")
                                        tip_TV = tip_TV.Replace(".", ",")
                                        escad_id_OD = escad_id_OD.Replace(".", ",")
                                        STAJA = STAJA.Replace(".", ",")
                                        DULJINA = DULJINA.Replace(".", ",")
                                        DULJINA_SIR = DULJINA_SIR.Replace(".", ",")
                                        D_IZMJERE = D_IZMJERE.Replace(".", ",")
                                        KO = KO.Replace(".", ",")
                                        UK_PAD = UK_PAD.Replace(".", ",")
                                        CIJEVI_UKUPNO = CIJEVI_UKUPNO.Replace(".", ",")
                                        ESS_KO_UP = ESS_KO_UP.Replace(".", ",")
                                        ESS_KANALI = ESS_KANALI.Replace(".", ",")
                                        ESS_KOTE_ULJEVA = ESS_KOTE_ULJEVA.Replace(".", ",")
                                        ESS_KOTA_DNA = ESS_KOTA_DNA.Replace(".", ",")
                                        VISINA_KORISNA = VISINA_KORISNA.Replace(".", ",")
                                        VISINA_REDUKCIJA_IS = VISINA_REDUKCIJA_IS.Replace(".", ",")
                                        ESS_Azimut = ESS_Azimut.Replace(".", ",")
                                        ESS_DULJINA = ESS_DULJINA.Replace(".", ",")
                                        ESS_DEBLJINA = ESS_DEBLJINA.Replace(".", ",")
                                        ESS_ID_OD = ESS_ID_OD.Replace(".", ",")
                                    End If


                                    ' popunjava LEVU stranu

                                    Dim pozicija As Integer
                                    pozicija = 0

                                    ' Each object is compared with every list entry. An ID listed
                                    ' twice therefore fills both positions, and each manhole
                                    ' occurrence raises brojac again.
                                    For ss As Integer = 0 To UBound(vstr)
                                        If ESS_OB_ID = vstr(ss) Then

                                            ' Manhole at list position ss. ESS_KM takes its
                                            ' station, except at position 0, which is forced to
                                            ' "0" so the profile starts at station 0 whatever the
                                            ' first manhole stores. ESS_LUK "0", ESS_LIK "ID" and
                                            ' ESS_CID "0" fill the pipe-oriented slots with
                                            ' neutral values, so a lookup that lands on a manhole
                                            ' reads DN 0 and zero thickness.
                                            If ESS_VRSTA = "REVIZIJSKO OKNO" Then

                                                LISTA_OBJECT_ID(ss) = oEnt_cijev.ObjectId

                                                ESS_OD(ss) = ESS_OB_ID
                                                If ss = 0 Then
                                                    ESS_KM(ss) = "0"
                                                Else
                                                    ESS_KM(ss) = ESS_STACIONAZA
                                                End If

                                                ESS_LUK(ss) = "0"
                                                ESS_LIK(ss) = "ID"
                                                ESS_CID(ss) = "0"

                                                rbCounter_el = rbCounter_el + 1
                                                pozicija_objet_id_lista = rbCounter_el
                                            End If ' REVIZIJSKO OKNO

                                            ' Pipe at list position ss. Its designation field goes
                                            ' into ESS_LUK, which the segment pass prints after
                                            ' "DN" and multiplies by 0.001 to get the pipe's
                                            ' height in drawing units. ESS_LIK and ESS_CID receive
                                            ' the ID/OD flag and the wall thickness only when
                                            ' field 30 is exactly "ID" or "OD"; any other value
                                            ' gives "ID" and "0".
                                            If ESS_VRSTA = "CIJEV" Then
                                                LISTA_OBJECT_ID(ss) = oEnt_cijev.ObjectId

                                                ESS_OD(ss) = ESS_OB_ID
                                                ESS_KM(ss) = "0"

                                                ESS_LUK(ss) = ESS_OZNAKA

                                                Dim debljina_cijevi As String
                                                Dim id_od_cijevi As String
                                                debljina_cijevi = "0"
                                                id_od_cijevi = "ID"

                                                If ESS_ID_OD = "ID" Then
                                                    id_od_cijevi = "ID"
                                                End If
                                                If ESS_ID_OD = "OD" Then
                                                    id_od_cijevi = "OD"
                                                End If

                                                If ESS_ID_OD = "ID" Or ESS_ID_OD = "OD" Then
                                                    debljina_cijevi = ESS_DEBLJINA
                                                Else
                                                    debljina_cijevi = "0"
                                                End If

                                                ESS_LIK(ss) = id_od_cijevi
                                                ESS_CID(ss) = debljina_cijevi

                                                rbCounter_el = rbCounter_el + 1
                                                pozicija_objet_id_lista = rbCounter_el
                                            End If ' CIJEV


                                            ' Maps a list position to a manhole index. Manholes at
                                            ' positions 0, 2 and 4 land in slots 0, 1 and 2. Were
                                            ' a manhole at an odd position, CInt would round the
                                            ' half to even: ss 1 gives 0, ss 3 gives 2, and ss 5
                                            ' also gives 2.
                                            If ESS_VRSTA = "REVIZIJSKO OKNO" Then
                                                If ss < 1 Then
                                                    pozicija = 0
                                                Else
                                                    pozicija = CInt(ss / 2)
                                                End If

                                                ' The manhole ID becomes slot 1 of every _P record
                                                ' drawn in this manhole's column. It is also the
                                                ' name of the second xdata app attached to those
                                                ' objects.
                                                ESS_CID1(pozicija) = ESS_OB_ID
                                                If ss = 0 Then
                                                    ESS_KM1(pozicija) = "0"
                                                Else
                                                    ESS_KM1(pozicija) = ESS_STACIONAZA
                                                End If

                                                ESS_KOTA_IZLJEVA10(pozicija) = ESS_KOTA_IZLJEVA

                                                ' ESS_KOTE_ULJEVA may hold one level per connected
                                                ' channel. With a ";" present, the level at the same
                                                ' index as this channel's name in ESS_KANALI is
                                                ' taken: levels "100.40;100.90" with channels
                                                ' "K1;K2" give "100.90" for channel K2. If the name
                                                ' is not in the list, the slot keeps whatever it
                                                ' held before (Nothing on first use).
                                                If InStr(1, ESS_KOTE_ULJEVA, ";") = 0 Then
                                                    ESS_KOTA_ULJEVA10(pozicija) = ESS_KOTE_ULJEVA
                                                Else
                                                    Dim kote_uljeva() As String = ESS_KOTE_ULJEVA.Split(";"c)
                                                    Dim kanali() As String = ESS_KANALI.Split(";"c)

                                                    For kk As Integer = 0 To UBound(kanali)
                                                        If naziv_kanala_lejer = kanali(kk) Then
                                                            ESS_KOTA_ULJEVA10(pozicija) = kote_uljeva(kk)
                                                        End If
                                                    Next
                                                End If

                                                ' For a manhole, field 30 is kept in ESS_STA2. A ";"
                                                ' in it later hides the manhole's depth text and
                                                ' wall lines, and tags the first and last manhole
                                                ' FIXEDFIRST and FIXEDLAST.
                                                ESS_STA2(pozicija) = ESS_ID_OD
                                                ESS_KOTA4_TERENA10(pozicija) = ESS_KOTA_TERENA
                                                ESS_KOTA_DNA10(pozicija) = ESS_KOTA_DNA
                                                ESS_STA10(pozicija) = ESS_OZNAKA
                                                ESS_KOTA4_POKLOPAC10(pozicija) = ESS_KOTA_POKLOPCA

                                                ' brojac ends as the number of matched manholes and
                                                ' sets how many are drawn. With none matched the
                                                ' function returns before drawing, as ESS_KM1(brojac
                                                ' - 1) is read below.
                                                rbCounter_id = rbCounter_id + 1
                                                brojac = rbCounter_id
                                            End If ' REVIZIJSKO OKNO

                                        End If
                                    Next

                                Next ' CIJELA LISTA
                            End If
                        End If
                        pozicija_pad_id_granica = pozicija_pad_id_granica + 1

                        '##########
                    Next

                Next
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If brojac = 0 Then
                    ' Committing instead of disposing keeps whatever the calls above changed. The
                    ' caller gets True although no profile was drawn.
                    trans.Commit()
                    Return True
                End If
                ' These layer helpers run before the first entity is created. Every entity below
                ' is given Layer = lejer.
                provjera_GL_lejera()
                kreiraj_lejer("ESS_RO")
                provjera_SP_lejera("ESS_RO")
                kreiraj_lejer(lejer)
                provjera_SP_lejera(lejer)

                Dim PI_POLA As Double
                ' Approximately π/2. It is used as text rotation in radians, so the manhole column
                ' texts read vertically.
                PI_POLA = 1.57079633

                Dim BlocksTbl As BlockTable = CType(trans.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                ' Model space is opened for write once. Every entity below is appended to it and
                ' registered with the transaction through AddNewlyCreatedDBObject.
                Dim BlockDef As BlockTableRecord = CType(trans.GetObject(BlocksTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)


                ' tocka0 is the top-left corner of the table. A column's X is tocka0.X + 2 +
                ' distance / skala, so distances are scaled; with skala "100", station 40 lies at
                ' tocka0.X + 2.4. skala arrives as a String and is converted to a number by VB in
                ' each division, so a non-numeric value throws at the first use.
                tocka0 = New Point3d(vrati_tocku_uzduzni.X, vrati_tocku_uzduzni.Y, 0)
                tocka2 = New Point3d(vrati_tocku_uzduzni.X - 11, vrati_tocku_uzduzni.Y, 0)

                Dim pomak_linije_y As Double
                Dim ij As Integer
                pomak_linije_y = 0
                ij = 1

                ' Right end of the top border: 2 units of margin, the scaled last station, and 2
                ' more units. A last station of 120 with skala "100" gives tocka0.X + 5.2.
                ' ESS_KM1(brojac - 1) is the station of the last matched manhole.
                tocka1 = New Point3d(vrati_tocku_uzduzni.X + 2 + (ESS_KM1(brojac - 1) * 1 / skala) + 2, vrati_tocku_uzduzni.Y, 0)

                ''' upisujem lejere
                Dim tv As RegAppTable = CType(trans.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                ' xdata can be attached only under an app name already in the RegApp table. lejer
                ' & "_P" is registered once here and reused for every object; the table is
                ' upgraded to write only when the record is missing.
                If Not tv.Has(lejer & "_P") Then

                    tv.UpgradeOpen()
                    Dim regAppTblRec As New RegAppTableRecord
                    regAppTblRec.Name = lejer & "_P"
                    tv.Add(regAppTblRec)
                    trans.AddNewlyCreatedDBObject(regAppTblRec, True)
                End If
                ''' kraj lejeri xdata


                Dim aDbTypValue_kanal_xx(6) As Teigha.DatabaseServices.TypedValue
                ' Shared seven-slot template for the _P record. Slot 0 is the app name, slot 1 the
                ' owning manhole or pipe ID, slot 2 a role tag such as TKN or DLC, and slots 3 to
                ' 5 hold role-specific values; slot 6 is empty. Each ResultBuffer copies the slots
                ' as they stand when it is built, so slots 1 to 6 are rewritten before each use.
                aDbTypValue_kanal_xx(0) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, lejer & "_P")

                Dim ln4 As Line
                Dim ln4A As Line
                Dim rb4 As ResultBuffer

                pomak_linije_y = 0
                ' Draws ten pairs of horizontal table lines, 0.2 apart. pomak_linije_y grows by 1.3 for
                ' the first eight steps, then by 1.5. The pairs therefore start at 0, -1.3,
                ' -2.6, -3.9, -5.2, -6.5, -7.8, -9.1, -10.4 and -11.9 below tocka0, and the
                ' last lower line sits at -12.1.
                For prf As Integer = 0 To 9

                    ' The upper line of each pair runs from tocka4 to tocka3 at the current
                    ' offset, and the lower one from tocka6 to tocka5, 0.2 below it. Both span
                    ' from tocka0.X to the same right end as tocka1. Grid lines carry only the _P
                    ' record, with empty slots.
                    tocka3 = New Point3d(tocka0.X + 2 + (ESS_KM1(brojac - 1) * 1 / skala) + 2, tocka0.Y - pomak_linije_y, tocka0.Z)
                    tocka4 = New Point3d(tocka0.X, tocka0.Y - pomak_linije_y, tocka0.Z)

                    tocka5 = New Point3d(tocka0.X + 2 + (ESS_KM1(brojac - 1) * 1 / skala) + 2, tocka0.Y - 0.2 - pomak_linije_y, tocka0.Z)
                    tocka6 = New Point3d(tocka0.X, tocka0.Y - 0.2 - pomak_linije_y, tocka0.Z)


                    ' crtanje vodoravnih linija profila
                    'vodoravne linije pri dnu profila
                    ln4 = New Line(tocka3, tocka4)
                    ln4.SetDatabaseDefaults(db)
                    ln4.Visible = True
                    ln4.Layer = lejer
                    ln4.ColorIndex = 50
                    BlockDef.AppendEntity(ln4)
                    trans.AddNewlyCreatedDBObject(ln4, True)

                    aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                    rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                    ln4.XData = rb4


                    'vodoravne linije pri vrhu profila
                    ln4A = New Line(tocka5, tocka6)
                    ln4A.SetDatabaseDefaults(db)
                    ln4A.Visible = True
                    ln4A.Layer = lejer
                    ln4A.ColorIndex = 50
                    BlockDef.AppendEntity(ln4A)
                    trans.AddNewlyCreatedDBObject(ln4A, True)

                    aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                    rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                    ln4A.XData = rb4
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    If prf < 8 Then
                        pomak_linije_y = pomak_linije_y + 1.3
                    Else
                        pomak_linije_y = pomak_linije_y + 1.5
                    End If


                    ' On the last pass the offset has already grown, but tocka5 and tocka6 still
                    ' hold the lowest line at tocka0.Y − 12.1. The two verticals close the frame:
                    ' tocka1 to tocka5 on the right and tocka0 to tocka6 on the left.
                    If prf = 9 Then
                        ln4 = New Line(tocka1, tocka5)
                        ln4.SetDatabaseDefaults(db)
                        ln4.Visible = True
                        ln4.Layer = lejer
                        ln4.ColorIndex = 50
                        BlockDef.AppendEntity(ln4)
                        trans.AddNewlyCreatedDBObject(ln4, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ln4.XData = rb4

                        ' ***************************
                        ln4A = New Line(tocka0, tocka6)
                        ln4A.SetDatabaseDefaults(db)
                        ln4A.Visible = True
                        ln4A.Layer = lejer
                        ln4A.ColorIndex = 50
                        BlockDef.AppendEntity(ln4A)
                        trans.AddNewlyCreatedDBObject(ln4A, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ln4A.XData = rb4

                    End If

                Next

                ' Distance of the current manhole from the first one, in station units. It is 0
                ' for i = 0 and grows by each station difference, so it equals ESS_KM1(i) −
                ' ESS_KM1(0), which is ESS_KM1(i) because slot 0 holds "0".
                Dim KM_X As Double
                KM_X = 0

                ' One column per manhole. Texts sit at tocka0.Y + 0.65 minus a row offset, which
                ' places them in table rows; row k lies between the lines at −1.3k − 0.2 and
                ' −1.3(k + 1) for k up to 7. Row 3 (centre −4.65) holds the levels, row 4 (−5.95)
                ' the trench bottoms, row 5 (−7.25) the excavation depths, row 6 (−8.55) the
                ' manhole depth and row 7 (−9.85) the cover level. Row 8 (between −10.6 and −11.9,
                ' centre −11.25) holds the station.
                For i As Integer = 0 To brojac - 1


                    ' The first manhole has its own branch. It keeps KM_X at 0, draws only
                    ' right-hand excavation texts, taken from the pipe at list position 1, and
                    ' reads index 0 directly for several values.
                    If i = 0 Then


                        tocka7 = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + 0.65 - 5.2, tocka0.Z)


                        ' profil tlocrtne udaljenosti

                        Dim tocka8 As Point3d
                        ' The ESS_KOTA_IZLJEVA10 level goes 0.2 left of the column line and the
                        ' ESS_KOTA_ULJEVA10 level 0.2 right of it. Both sit 0.1 below tocka7, at
                        ' tocka0.Y − 4.65 in row 3.
                        tocka8 = New Point3d(tocka7.X - 0.2, tocka7.Y - 0.1, 0)
                        Dim tocka8A As Point3d
                        tocka8A = New Point3d(tocka7.X + 0.2, tocka7.Y - 0.1, 0)


                        Dim ktstM1 As New DBText
                        ktstM1.SetDatabaseDefaults(db)
                        ktstM1.HorizontalMode = TextHorizontalMode.TextMid
                        ktstM1.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktstM1.AlignmentPoint = tocka8

                        ktstM1.Rotation = PI_POLA

                        ktstM1.Height = 0.2
                        ktstM1.WidthFactor = 0.8

                        ' CDbl parses under the current culture, which the separator rewrite
                        ' already matched. Format then rounds to two decimals, so 100.346 shows as
                        ' "100.35".
                        ktstM1.TextString = Format(CDbl(ESS_KOTA_IZLJEVA10(i)), "0.00")

                        ktstM1.Layer = lejer
                        ktstM1.ColorIndex = 1
                        BlockDef.AppendEntity(ktstM1)
                        trans.AddNewlyCreatedDBObject(ktstM1, True)

                        ' Slot 1 ties the text to its manhole, and slot 2, "TKN", marks it as the
                        ' ESS_KOTA_IZLJEVA10 level text. The text to its right is tagged "TKU".
                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TKN")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktstM1.XData = rb4


                        ' The manhole ID itself becomes an app name and is registered only if
                        ' missing. A later manhole with the same ID reuses the record.
                        Dim naziv_reg_appA1 As String
                        naziv_reg_appA1 = ESS_CID1(i)

                        Dim oRegTable1 As RegAppTable = CType(trans.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)


                        ' Create and add a new RegApp if not found
                        If Not oRegTable1.Has(naziv_reg_appA1) Then

                            oRegTable1.UpgradeOpen()
                            Dim oRegAppTblRec11 As New RegAppTableRecord
                            oRegAppTblRec11.Name = naziv_reg_appA1
                            oRegTable1.Add(oRegAppTblRec11)
                            trans.AddNewlyCreatedDBObject(oRegAppTblRec11, True)

                        End If


                        Dim aDbTypVK_ESM1(1) As Teigha.DatabaseServices.TypedValue
                        aDbTypVK_ESM1(0) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, naziv_reg_appA1)
                        aDbTypVK_ESM1(1) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataAsciiString, naziv_reg_appA1)
                        Dim rb11 As New ResultBuffer(aDbTypVK_ESM1)

                        ' Assigning a buffer under a different app adds that record and keeps the
                        ' _P record set just before it, so the text ends up with both. This
                        ' two-step assignment recurs for each text and line in the manhole and
                        ' segment passes.
                        ktstM1.XData = rb11


                        ' profil tlocrtne udaljenosti uljeva

                        Dim ktstM As New DBText
                        ktstM.SetDatabaseDefaults(db)
                        ktstM.HorizontalMode = TextHorizontalMode.TextMid
                        ktstM.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktstM.AlignmentPoint = tocka8A

                        ktstM.Rotation = PI_POLA

                        ktstM.Height = 0.2
                        ktstM.WidthFactor = 0.8

                        ktstM.TextString = Format(CDbl(ESS_KOTA_ULJEVA10(i)), "0.00")

                        ktstM.Layer = lejer
                        ktstM.ColorIndex = 5
                        BlockDef.AppendEntity(ktstM)
                        trans.AddNewlyCreatedDBObject(ktstM, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TKU")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktstM.XData = rb4
                        ktstM.XData = rb11


                        '######################  POKLOPAC KOTA ###############################

                        ' profil tlocrtne udaljenosti POKLOPACA

                        Dim tocka81A As Point3d
                        ' Cover level in row 7, at tocka0.Y − 9.85. Index 0 here is the same slot
                        ' that i addresses in this branch.
                        tocka81A = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + 0.65 - 5.2 * 2 - 0.1, tocka0.Z)

                        Dim ktstM5 As New DBText
                        ktstM5.SetDatabaseDefaults(db)
                        ktstM5.HorizontalMode = TextHorizontalMode.TextMid
                        ktstM5.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktstM5.AlignmentPoint = tocka81A

                        ktstM5.Rotation = PI_POLA

                        ktstM5.Height = 0.2
                        ktstM5.WidthFactor = 0.8

                        ktstM5.TextString = Format(CDbl(ESS_KOTA4_POKLOPAC10(0)), "0.00")

                        ktstM5.Layer = lejer
                        ktstM5.ColorIndex = 3
                        BlockDef.AppendEntity(ktstM5)
                        trans.AddNewlyCreatedDBObject(ktstM5, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TKT")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktstM5.XData = rb4
                        ktstM5.XData = rb11

                        ''#########################################################################

                        ' profil tlocrtne udaljenosti DUBINA ISKOPA

                        Dim tocka8AX As Point3d
                        tocka8AX = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + 0.65 - 5.2 * 1.75 - 0.1, tocka0.Z)

                        Dim ktstM2 As New DBText
                        ktstM2.SetDatabaseDefaults(db)
                        ktstM2.HorizontalMode = TextHorizontalMode.TextMid
                        ktstM2.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktstM2.AlignmentPoint = tocka8AX

                        ktstM2.Rotation = PI_POLA

                        ktstM2.Height = 0.2
                        ktstM2.WidthFactor = 0.8
                        Dim BOOL_1 As Boolean
                        BOOL_1 = True

                        ' When ESS_STA2 contains ";" the depth text is still created and tagged,
                        ' but made invisible.
                        If InStr(1, ESS_STA2(i), ";") = 0 Then
                            BOOL_1 = True
                        Else
                            BOOL_1 = False
                        End If

                        ktstM2.Visible = BOOL_1
                        ' Manhole depth is cover minus bottom: 102.50 − 100.35 = 2.15. The rounded
                        ' Double becomes text and is reparsed by Format on the next line.
                        ktstM2.TextString = Math.Round(CDbl(ESS_KOTA4_POKLOPAC10(0)) - CDbl(ESS_KOTA_DNA10(0)), 2)

                        ktstM2.TextString = Format(CDbl(ktstM2.TextString), "0.00")

                        ktstM2.Layer = lejer
                        ktstM2.ColorIndex = 111
                        BlockDef.AppendEntity(ktstM2)
                        trans.AddNewlyCreatedDBObject(ktstM2, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TDI")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktstM2.XData = rb4
                        ktstM2.XData = rb11


                        ' dubina ISKOPA USPOREDBENI ID OD

                        Dim escad_od_ID As String
                        Dim escad_od_OD As String
                        ' List position 1 is the pipe leaving the first manhole. Its ID/OD flag
                        ' and wall thickness feed the two excavation texts and are copied into
                        ' slots 4 and 5 of their records.
                        escad_od_ID = ESS_LIK(1)
                        escad_od_OD = ESS_CID(1)


                        Dim tocka8PP1 As Point3d
                        tocka8PP1 = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala) + 0.2, tocka0.Y + 0.65 - 5.2 * 1.5 - 0.1, tocka0.Z)

                        Dim ktestPP As New DBText
                        ktestPP.SetDatabaseDefaults(db)
                        ktestPP.HorizontalMode = TextHorizontalMode.TextMid
                        ktestPP.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktestPP.AlignmentPoint = tocka8PP1

                        ktestPP.Rotation = PI_POLA

                        ktestPP.Height = 0.2
                        ktestPP.WidthFactor = 0.8

                        ' Excavation depth right of the first manhole: cover − ESS_KOTA_ULJEVA10 +
                        ' d_iskopa + thickness × 0.001. With 102.50, 100.40, 0.10 and 12 this is
                        ' 2.212, shown as "2.21" at +0.2 in row 5.
                        ktestPP.TextString = Math.Round(CDbl(ESS_KOTA4_POKLOPAC10(0)) - CDbl(ESS_KOTA_ULJEVA10(0)) + d_iskopa + CDbl(escad_od_OD) * 0.001, 2)

                        ktestPP.TextString = Format(CDbl(ktestPP.TextString), "0.00")

                        ktestPP.Layer = lejer
                        ktestPP.ColorIndex = 5
                        BlockDef.AppendEntity(ktestPP)
                        trans.AddNewlyCreatedDBObject(ktestPP, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TDID")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, escad_od_ID)
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, escad_od_OD)
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktestPP.XData = rb4
                        ktestPP.XData = rb11

                        ' dubina ISKOPA USPOREDBENI ULJEVA KOTA

                        Dim tocka8PP As Point3d
                        tocka8PP = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala) + 0.2, tocka0.Y + 0.65 - 6.5 - 0.1, tocka0.Z)

                        Dim ktestP As New DBText
                        ktestP.SetDatabaseDefaults(db)
                        ktestP.HorizontalMode = TextHorizontalMode.TextMid
                        ktestP.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktestP.AlignmentPoint = tocka8PP

                        ktestP.Rotation = PI_POLA

                        ktestP.Height = 0.2
                        ktestP.WidthFactor = 0.8

                        ' Trench bottom level on the same side: ESS_KOTA_ULJEVA10 − d_iskopa −
                        ' thickness × 0.001. Thus 100.40 − 0.10 − 0.012 = 100.288, shown as
                        ' "100.29". It equals the start of the DEBS line drawn under the first
                        ' pipe in the segment pass.
                        ktestP.TextString = Math.Round(CDbl(ESS_KOTA_ULJEVA10(0)) - d_iskopa - CDbl(escad_od_OD) * 0.001, 2)

                        ktestP.TextString = Format(CDbl(ktestP.TextString), "0.00")

                        ktestP.Layer = lejer
                        ktestP.ColorIndex = 5
                        BlockDef.AppendEntity(ktestP)
                        trans.AddNewlyCreatedDBObject(ktestP, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "KTDID")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, escad_od_ID)
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, escad_od_OD)
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktestP.XData = rb4
                        ktestP.XData = rb11


                        'UKUPNI PADOVI NA DOLE

                        Dim tocka8PP5 As Point3d
                        tocka8PP5 = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + 0.65 - 5.2 * 2.25 - 0.2, tocka0.Z)

                        Dim PADA1 As Double
                        ' Station text as thousands + remainder. The whole part divided by 1000
                        ' gives the leading number, and Mod 1000 formatted with "000.00" gives the
                        ' rest: 1234.5 shows as "1+234.50" and 85.3 as "0+085.30", with the
                        ' culture's decimal separator. The first manhole's station is forced to
                        ' "0", so it shows "0+000.00".
                        PADA1 = CDbl(ESS_KM1(0))
                        Dim prva_znamenka As String
                        prva_znamenka = "0"
                        Dim poslijed_zn As String
                        poslijed_zn = "0"

                        If CLng(Math.Truncate(PADA1)) \ 1000 = 0 Then
                            prva_znamenka = "0"
                            poslijed_zn = Math.Round(PADA1 Mod 1000, 2)

                            poslijed_zn = Format(PADA1 Mod 1000, "000.00")
                        Else
                            prva_znamenka = CLng(Math.Truncate(PADA1)) \ 1000
                            poslijed_zn = Math.Round(PADA1 Mod 1000, 2)

                            poslijed_zn = Format(PADA1 Mod 1000, "000.00")
                        End If


                        Dim ktestN As New DBText
                        ktestN.SetDatabaseDefaults(db)
                        ktestN.HorizontalMode = TextHorizontalMode.TextMid
                        ktestN.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktestN.AlignmentPoint = tocka8PP5

                        ktestN.Rotation = PI_POLA

                        ktestN.Height = 0.2
                        ktestN.WidthFactor = 0.8

                        ktestN.TextString = prva_znamenka & "+" & poslijed_zn

                        ktestN.Layer = lejer
                        ktestN.ColorIndex = 111
                        BlockDef.AppendEntity(ktestN)
                        trans.AddNewlyCreatedDBObject(ktestN, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TST")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktestN.XData = rb4
                        ktestN.XData = rb11


                        Dim BOOL_1Z As Boolean
                        BOOL_1Z = True

                        If InStr(1, ESS_STA2(i), ";") = 0 Then
                            BOOL_1Z = True
                        Else
                            BOOL_1Z = False
                        End If

                        ' FIXED_VAR is set only when ESS_STA2 contains ";": "FIXEDFIRST" for i = 0
                        ' and "FIXEDLAST" for i = brojac − 1. With a single manhole both tests
                        ' hold and the second overrides the first, giving "FIXEDLAST".
                        Dim FIXED_VAR As String
                        FIXED_VAR = ""


                        If InStr(1, ESS_STA2(i), ";") = 0 Then
                            FIXED_VAR = ""
                        Else

                            If i = 0 Then
                                FIXED_VAR = "FIXEDFIRST"
                            End If
                            If i = brojac - 1 Then
                                FIXED_VAR = "FIXEDLAST"
                            End If

                        End If

                        Dim TOCKA_KOTA_DNO As Point3d
                        ' Level strings are added to Doubles and converted by VB at run time, and
                        ' heights are not scaled. A bottom level of 100.35 with int_kote 95 gives
                        ' tocka0.Y + 5.35, so int_kote is the level that falls exactly at
                        ' tocka0.Y.
                        TOCKA_KOTA_DNO = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + ESS_KOTA_DNA10(i) - int_kote, tocka0.Z)

                        ' The four level markers are drawn by separate helpers in the order
                        ' bottom, ESS_KOTA_ULJEVA10, ESS_KOTA_IZLJEVA10, cover. Each receives the
                        ' point, the manhole ID, the visibility flag and FIXED_VAR.
                        Call KOTA_DNA(TOCKA_KOTA_DNO, ESS_CID1(i), BOOL_1Z, FIXED_VAR)

                        Dim TOCKA_KOTA_ULJEV As Point3d
                        TOCKA_KOTA_ULJEV = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + ESS_KOTA_ULJEVA10(i) - int_kote, tocka0.Z)

                        Call KOTA_ULJEVA(TOCKA_KOTA_ULJEV, ESS_CID1(i), BOOL_1Z, FIXED_VAR)

                        Dim TOCKA_KOTA_IZLJEV As Point3d
                        TOCKA_KOTA_IZLJEV = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + ESS_KOTA_IZLJEVA10(i) - int_kote, tocka0.Z)

                        Call KOTA_IZLJEVA(TOCKA_KOTA_IZLJEV, ESS_CID1(i), BOOL_1Z, FIXED_VAR)

                        Dim TOCKA_KOTA_POKLOPAC As Point3d
                        TOCKA_KOTA_POKLOPAC = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + ESS_KOTA4_POKLOPAC10(i) - int_kote, tocka0.Z)

                        Call KOTA_TERENA(TOCKA_KOTA_POKLOPAC, ESS_CID1(i), BOOL_1Z, FIXED_VAR)


                        ' pravac uzduzne kote
                        Dim tocka_11 As Point3d
                        Dim tocka_12 As Point3d

                        ' The manhole is drawn as two verticals 0.2 apart, running from the bottom
                        ' level up to 0.15 below the cover level. Both are tagged LLS and DLS and
                        ' follow the same visibility rule as the depth text.
                        tocka_11 = New Point3d(TOCKA_KOTA_DNO.X - 0.1, TOCKA_KOTA_DNO.Y, 0)
                        tocka_12 = New Point3d(TOCKA_KOTA_POKLOPAC.X - 0.1, TOCKA_KOTA_POKLOPAC.Y - 0.15, 0)

                        ' dna prvog okna
                        ln4 = New Line(tocka_11, tocka_12)
                        ln4.SetDatabaseDefaults(db)
                        ln4.Visible = True
                        ln4.Layer = lejer
                        ln4.ColorIndex = 111
                        BlockDef.AppendEntity(ln4)
                        trans.AddNewlyCreatedDBObject(ln4, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "LLS")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ln4.XData = rb4
                        ln4.XData = rb11

                        ' promjena vidljivosti
                        ln4.Visible = BOOL_1Z


                        ' uljev okna
                        Dim tocka_11A As Point3d
                        Dim tocka_12A As Point3d

                        tocka_11A = New Point3d(TOCKA_KOTA_DNO.X + 0.1, TOCKA_KOTA_DNO.Y, 0)
                        tocka_12A = New Point3d(TOCKA_KOTA_POKLOPAC.X + 0.1, TOCKA_KOTA_POKLOPAC.Y - 0.15, 0)

                        ln4 = New Line(tocka_11A, tocka_12A)
                        ln4.SetDatabaseDefaults(db)
                        ln4.Visible = True
                        ln4.Layer = lejer
                        ln4.ColorIndex = 111
                        BlockDef.AppendEntity(ln4)
                        trans.AddNewlyCreatedDBObject(ln4, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "DLS")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ln4.XData = rb4
                        ln4.XData = rb11

                        ' promjena vidljivosti
                        ln4.Visible = BOOL_1Z

                        ' pravac terena

                        Dim tocka_11AS As Point3d
                        Dim tocka_12AS As Point3d

                        ' Vertical from the table line at tocka0.Y − 7.8 up to the cover-level
                        ' point at the manhole's X, tagged SLS. It stays visible whatever ESS_STA2
                        ' holds, and ends at the same Y as the TER cover lines of the segment
                        ' pass.
                        tocka_11AS = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y - 5.2 * 1.5, tocka0.Z)
                        tocka_12AS = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), TOCKA_KOTA_POKLOPAC.Y, tocka0.Z)

                        ln4 = New Line(tocka_11AS, tocka_12AS)
                        ln4.SetDatabaseDefaults(db)
                        ln4.Visible = True
                        ln4.Layer = lejer
                        ln4.ColorIndex = 50
                        BlockDef.AppendEntity(ln4)
                        trans.AddNewlyCreatedDBObject(ln4, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "SLS")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ln4.XData = rb4
                        ln4.XData = rb11


                        ' ISPUNA IZMEĐU TEKST

                        Dim TOCKA_TEXT_IME As Point3d
                        ' The manhole's designation (field 5) starts 0.1 above the table top.
                        ' Rotated by PI_POLA and left-aligned, it runs upward from the border in
                        ' height 0.3, larger than the 0.2 of the table texts.
                        TOCKA_TEXT_IME = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + 0.1, 0)


                        Dim dbTxt_ime As New DBText
                        dbTxt_ime.SetDatabaseDefaults(db)
                        dbTxt_ime.HorizontalMode = TextHorizontalMode.TextLeft
                        dbTxt_ime.VerticalMode = TextVerticalMode.TextBottom
                        dbTxt_ime.AlignmentPoint = TOCKA_TEXT_IME

                        dbTxt_ime.Rotation = PI_POLA

                        dbTxt_ime.Height = 0.3
                        dbTxt_ime.WidthFactor = 0.8

                        dbTxt_ime.TextString = ESS_STA10(0)

                        dbTxt_ime.Layer = lejer
                        dbTxt_ime.ColorIndex = 111
                        BlockDef.AppendEntity(dbTxt_ime)
                        trans.AddNewlyCreatedDBObject(dbTxt_ime, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "IME")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        dbTxt_ime.XData = rb4
                        dbTxt_ime.XData = rb11

                    Else

                        ' With stations 0, 40 and 95, KM_X becomes 40 and then 95. The third
                        ' column therefore lies at tocka0.X + 2 + 95 / skala.
                        KM_X = KM_X + (CDbl(ESS_KM1(i)) - CDbl(ESS_KM1(i - 1)))

                        ' From here the column repeats the first-manhole layout with index i. It
                        ' adds a second pair of excavation texts for the pipe leaving the manhole,
                        ' and swaps the single right-hand pair for a left-hand pair for the
                        ' arriving pipe.
                        tocka7 = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + 0.65 - 5.2, tocka0.Z)


                        ' profil tlocrtne udaljenosti

                        Dim tocka11A3 As Point3d
                        tocka11A3 = New Point3d(tocka7.X - 0.2, tocka7.Y - 0.1, 0)
                        Dim tocka8A3 As Point3d
                        tocka8A3 = New Point3d(tocka7.X + 0.2, tocka7.Y - 0.1, 0)


                        Dim ktstM1A3 As New DBText
                        ktstM1A3.SetDatabaseDefaults(db)
                        ktstM1A3.HorizontalMode = TextHorizontalMode.TextMid
                        ktstM1A3.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktstM1A3.AlignmentPoint = tocka11A3

                        ktstM1A3.Rotation = PI_POLA

                        ktstM1A3.Height = 0.2
                        ktstM1A3.WidthFactor = 0.8

                        ktstM1A3.TextString = Format(CDbl(ESS_KOTA_IZLJEVA10(i)), "0.00")

                        ktstM1A3.Layer = lejer
                        ktstM1A3.ColorIndex = 1
                        BlockDef.AppendEntity(ktstM1A3)
                        trans.AddNewlyCreatedDBObject(ktstM1A3, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TKN")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktstM1A3.XData = rb4

                        Dim naziv_reg_appA As String
                        naziv_reg_appA = ESS_CID1(i)

                        Dim oRegTableA3 As RegAppTable = CType(trans.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)


                        ' Create and add a new RegApp if not found
                        If Not oRegTableA3.Has(naziv_reg_appA) Then

                            oRegTableA3.UpgradeOpen()
                            Dim oRegAppTblRecA3 As New RegAppTableRecord
                            oRegAppTblRecA3.Name = naziv_reg_appA
                            oRegTableA3.Add(oRegAppTblRecA3)
                            trans.AddNewlyCreatedDBObject(oRegAppTblRecA3, True)

                        End If


                        Dim aDbTypVK_ESMA3(1) As Teigha.DatabaseServices.TypedValue
                        aDbTypVK_ESMA3(0) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, naziv_reg_appA)
                        aDbTypVK_ESMA3(1) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataAsciiString, naziv_reg_appA)
                        Dim rbA3 As New ResultBuffer(aDbTypVK_ESMA3)

                        ' As in the first branch, the text keeps the _P record set above and gains
                        ' a second record under the manhole ID. rbA3 is then reused for every
                        ' object of this column.
                        ktstM1A3.XData = rbA3


                        ' profil tlocrtne udaljenosti uljeva

                        Dim ktstMA3 As New DBText
                        ktstMA3.SetDatabaseDefaults(db)
                        ktstMA3.HorizontalMode = TextHorizontalMode.TextMid
                        ktstMA3.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktstMA3.AlignmentPoint = tocka8A3

                        ktstMA3.Rotation = PI_POLA

                        ktstMA3.Height = 0.2
                        ktstMA3.WidthFactor = 0.8

                        ktstMA3.TextString = Format(CDbl(ESS_KOTA_ULJEVA10(i)), "0.00")

                        ktstMA3.Layer = lejer
                        ktstMA3.ColorIndex = 5
                        BlockDef.AppendEntity(ktstMA3)
                        trans.AddNewlyCreatedDBObject(ktstMA3, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TKU")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktstMA3.XData = rb4
                        ktstMA3.XData = rbA3


                        '######################  POKLOPAC KOTA ###############################

                        ' profil tlocrtne udaljenosti POKLOPACA

                        Dim tocka81AA As Point3d
                        tocka81AA = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + 0.65 - 5.2 * 2 - 0.1, tocka0.Z)

                        Dim ktstM51 As New DBText
                        ktstM51.SetDatabaseDefaults(db)
                        ktstM51.HorizontalMode = TextHorizontalMode.TextMid
                        ktstM51.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktstM51.AlignmentPoint = tocka81AA

                        ktstM51.Rotation = PI_POLA

                        ktstM51.Height = 0.2
                        ktstM51.WidthFactor = 0.8

                        ktstM51.TextString = Format(CDbl(ESS_KOTA4_POKLOPAC10(i)), "0.00")

                        ktstM51.Layer = lejer
                        ktstM51.ColorIndex = 3
                        BlockDef.AppendEntity(ktstM51)
                        trans.AddNewlyCreatedDBObject(ktstM51, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TKT")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktstM51.XData = rb4
                        ktstM51.XData = rbA3


                        ''#########################################################################

                        ' profil tlocrtne udaljenosti DUBINA ISKOPA

                        Dim tocka8AX1 As Point3d
                        tocka8AX1 = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + 0.65 - 5.2 * 1.75 - 0.1, tocka0.Z)

                        Dim ktstM21 As New DBText
                        ktstM21.SetDatabaseDefaults(db)
                        ktstM21.HorizontalMode = TextHorizontalMode.TextMid
                        ktstM21.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktstM21.AlignmentPoint = tocka8AX1

                        ktstM21.Rotation = PI_POLA

                        ktstM21.Height = 0.2
                        ktstM21.WidthFactor = 0.8

                        Dim BOOL_1A As Boolean
                        BOOL_1A = True

                        If InStr(1, ESS_STA2(i), ";") = 0 Then
                            BOOL_1A = True
                        Else
                            BOOL_1A = False
                        End If

                        ktstM21.Visible = BOOL_1A

                        ' Same depth rule as for the first manhole, now with this manhole's own
                        ' cover and bottom levels.
                        ktstM21.TextString = Math.Round(CDbl(ESS_KOTA4_POKLOPAC10(i)) - CDbl(ESS_KOTA_DNA10(i)), 2)
                        ktstM21.TextString = Format(CDbl(ktstM21.TextString), "0.00")

                        ktstM21.Layer = lejer
                        ktstM21.ColorIndex = 111
                        BlockDef.AppendEntity(ktstM21)
                        trans.AddNewlyCreatedDBObject(ktstM21, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TDI")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktstM21.XData = rb4
                        ktstM21.XData = rbA3

                        ' dubina ISKOPA USPOREDBENI

                        Dim escad_od_ID1 As String
                        Dim escad_od_OD1 As String
                        ' Position i × 2 − 1 is the pipe arriving at this manhole; manhole 2, for
                        ' example, reads list position 3. Its flag and thickness drive the
                        ' left-hand excavation texts.
                        escad_od_ID1 = ESS_LIK(i * 2 - 1)
                        escad_od_OD1 = ESS_CID(i * 2 - 1)


                        Dim tocka8PP11 As Point3d
                        tocka8PP11 = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala) - 0.2, tocka0.Y + 0.65 - 5.2 * 1.5 - 0.1, tocka0.Z)

                        Dim ktestPP11 As New DBText
                        ktestPP11.SetDatabaseDefaults(db)
                        ktestPP11.HorizontalMode = TextHorizontalMode.TextMid
                        ktestPP11.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktestPP11.AlignmentPoint = tocka8PP11

                        ktestPP11.Rotation = PI_POLA

                        ktestPP11.Height = 0.2
                        ktestPP11.WidthFactor = 0.8

                        ' Left excavation depth uses ESS_KOTA_IZLJEVA10, the level at which the
                        ' arriving pipe ends: cover − that level + d_iskopa + thickness × 0.001.
                        ' It sits 0.2 left of the column, tagged TDIL and coloured like the level
                        ' text above it.
                        ktestPP11.TextString = Math.Round(CDbl(ESS_KOTA4_POKLOPAC10(i)) - CDbl(ESS_KOTA_IZLJEVA10(i)) + d_iskopa + CDbl(escad_od_OD1) * 0.001, 2)

                        ktestPP11.TextString = Format(CDbl(ktestPP11.TextString), "0.00")

                        ktestPP11.Layer = lejer
                        ktestPP11.ColorIndex = 1
                        BlockDef.AppendEntity(ktestPP11)
                        trans.AddNewlyCreatedDBObject(ktestPP11, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TDIL")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, escad_od_ID1)
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, escad_od_OD1)
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktestPP11.XData = rb4
                        ktestPP11.XData = rbA3


                        ' The last manhole has no leaving pipe, so the right-hand texts, which
                        ' read position i × 2 + 1, are drawn only for earlier manholes. With 4
                        ' manholes, manhole 3 would have read position 7.
                        If Not i = brojac - 1 Then
                            ' dubina ISKOPA USPOREDBENI

                            Dim escad_od_ID2 As String
                            Dim escad_od_OD2 As String
                            escad_od_ID2 = ESS_LIK(i * 2 + 1)
                            escad_od_OD2 = ESS_CID(i * 2 + 1)


                            Dim tocka8PP111 As Point3d
                            tocka8PP111 = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala) + 0.2, tocka0.Y + 0.65 - 5.2 * 1.5 - 0.1, tocka0.Z)

                            Dim ktestPP111 As New DBText
                            ktestPP111.SetDatabaseDefaults(db)
                            ktestPP111.HorizontalMode = TextHorizontalMode.TextMid
                            ktestPP111.VerticalMode = TextVerticalMode.TextVerticalMid
                            ktestPP111.AlignmentPoint = tocka8PP111

                            ktestPP111.Rotation = PI_POLA

                            ktestPP111.Height = 0.2
                            ktestPP111.WidthFactor = 0.8

                            ' Right excavation depth: cover − ESS_KOTA_ULJEVA10 + d_iskopa + the
                            ' leaving pipe's thickness × 0.001. It sits at +0.2 and is tagged
                            ' TDID, like the first manhole's.
                            ktestPP111.TextString = Math.Round(CDbl(ESS_KOTA4_POKLOPAC10(i)) - CDbl(ESS_KOTA_ULJEVA10(i)) + d_iskopa + CDbl(escad_od_OD2) * 0.001, 2)

                            ktestPP111.TextString = Format(CDbl(ktestPP111.TextString), "0.00")

                            ktestPP111.Layer = lejer
                            ktestPP111.ColorIndex = 5
                            BlockDef.AppendEntity(ktestPP111)
                            trans.AddNewlyCreatedDBObject(ktestPP111, True)

                            aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                            aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TDID")
                            aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                            aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, escad_od_ID2)
                            aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, escad_od_OD2)
                            aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                            rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                            ktestPP111.XData = rb4
                            ktestPP111.XData = rbA3
                        End If

                        ' dubina ISKOPA USPOREDBENI

                        Dim tocka8PP11A As Point3d
                        tocka8PP11A = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala) - 0.2, tocka0.Y + 0.65 - 6.5 - 0.1, tocka0.Z)

                        Dim ktestPP1111 As New DBText
                        ktestPP1111.SetDatabaseDefaults(db)
                        ktestPP1111.HorizontalMode = TextHorizontalMode.TextMid
                        ktestPP1111.VerticalMode = TextVerticalMode.TextVerticalMid
                        ktestPP1111.AlignmentPoint = tocka8PP11A

                        ktestPP1111.Rotation = PI_POLA

                        ktestPP1111.Height = 0.2
                        ktestPP1111.WidthFactor = 0.8

                        ' Trench bottom under the end of the arriving pipe: ESS_KOTA_IZLJEVA10 −
                        ' d_iskopa − its thickness × 0.001, at −0.2 in row 4. It equals the end of
                        ' the previous segment's DEBS line.
                        ktestPP1111.TextString = Math.Round(CDbl(ESS_KOTA_IZLJEVA10(i)) - d_iskopa - CDbl(escad_od_OD1) * 0.001, 2)

                        ktestPP1111.TextString = Format(CDbl(ktestPP1111.TextString), "0.00")

                        ktestPP1111.Layer = lejer
                        ktestPP1111.ColorIndex = 1
                        BlockDef.AppendEntity(ktestPP1111)
                        trans.AddNewlyCreatedDBObject(ktestPP1111, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "KTDIL")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, escad_od_ID1)
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, escad_od_OD1)
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ktestPP1111.XData = rb4
                        ktestPP1111.XData = rbA3


                        If Not i = brojac - 1 Then
                            ' dubina ISKOPA USPOREDBENI

                            Dim escad_od_ID2 As String
                            Dim escad_od_OD2 As String
                            escad_od_ID2 = ESS_LIK(i * 2 + 1)
                            escad_od_OD2 = ESS_CID(i * 2 + 1)

                            Dim tocka8PP1112 As Point3d
                            tocka8PP1112 = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala) + 0.2, tocka0.Y + 0.65 - 6.5 - 0.1, tocka0.Z)

                            Dim ktestPP11121 As New DBText
                            ktestPP11121.SetDatabaseDefaults(db)
                            ktestPP11121.HorizontalMode = TextHorizontalMode.TextMid
                            ktestPP11121.VerticalMode = TextVerticalMode.TextVerticalMid
                            ktestPP11121.AlignmentPoint = tocka8PP1112

                            ktestPP11121.Rotation = PI_POLA

                            ktestPP11121.Height = 0.2
                            ktestPP11121.WidthFactor = 0.8

                            ' Trench bottom under the start of the leaving pipe. It equals the
                            ' start of the next segment's DEBS line.
                            ktestPP11121.TextString = Math.Round(CDbl(ESS_KOTA_ULJEVA10(i)) - d_iskopa - CDbl(escad_od_OD2) * 0.001, 2)

                            ktestPP11121.TextString = Format(CDbl(ktestPP11121.TextString), "0.00")

                            ktestPP11121.Layer = lejer
                            ktestPP11121.ColorIndex = 5
                            BlockDef.AppendEntity(ktestPP11121)
                            trans.AddNewlyCreatedDBObject(ktestPP11121, True)

                            aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                            aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "KTDID")
                            aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                            aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, escad_od_ID2)
                            aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, escad_od_OD2)
                            aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                            rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                            ktestPP11121.XData = rb4
                            ktestPP11121.XData = rbA3
                        End If

                        'UKUPNI PADOVI NA DOLE
                        Dim TOCKA_TEXT_IME1 As Point3d
                        TOCKA_TEXT_IME1 = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + 0.65 - 5.2 * 2.25 - 0.2, tocka0.Z)
                        Dim pad_KANALA As Double
                        Dim prva_znamenka_pada As String
                        Dim poslijed_zn_pada As String
                        ' Same thousands format as the first column, now with this manhole's own
                        ' station, so 40 shows as "0+040.00".
                        pad_KANALA = CDbl(ESS_KM1(i))
                        prva_znamenka_pada = "0"
                        poslijed_zn_pada = "0"
                        If CLng(Math.Truncate(pad_KANALA)) \ 1000 = 0 Then
                            prva_znamenka_pada = "0"
                            poslijed_zn_pada = Math.Round(pad_KANALA Mod 1000, 2)

                            poslijed_zn_pada = Format(pad_KANALA Mod 1000, "000.00")
                        Else
                            prva_znamenka_pada = CLng(Math.Truncate(pad_KANALA)) \ 1000
                            poslijed_zn_pada = Math.Round(pad_KANALA Mod 1000, 2)

                            poslijed_zn_pada = Format(pad_KANALA Mod 1000, "000.00")
                        End If

                        Dim dbTxt_ime_pad As New DBText
                        dbTxt_ime_pad.SetDatabaseDefaults(db)
                        dbTxt_ime_pad.HorizontalMode = TextHorizontalMode.TextMid
                        dbTxt_ime_pad.VerticalMode = TextVerticalMode.TextVerticalMid
                        dbTxt_ime_pad.AlignmentPoint = TOCKA_TEXT_IME1

                        dbTxt_ime_pad.Rotation = PI_POLA

                        dbTxt_ime_pad.Height = 0.2
                        dbTxt_ime_pad.WidthFactor = 0.8

                        dbTxt_ime_pad.TextString = prva_znamenka_pada & "+" & poslijed_zn_pada

                        dbTxt_ime_pad.Layer = lejer
                        dbTxt_ime_pad.ColorIndex = 111
                        BlockDef.AppendEntity(dbTxt_ime_pad)
                        trans.AddNewlyCreatedDBObject(dbTxt_ime_pad, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TST")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        dbTxt_ime_pad.XData = rb4
                        dbTxt_ime_pad.XData = rbA3

                        ' prikaz kote u UPRAVNI PROFIL

                        Dim fixed_kota As Boolean
                        fixed_kota = True

                        If InStr(1, ESS_STA2(i), ";") = 0 Then
                            fixed_kota = True
                        Else
                            fixed_kota = False
                        End If


                        Dim kota_sta As String
                        kota_sta = ""


                        ' Same rule as for the first manhole. Because i is at least 1 here, only
                        ' the last manhole can be tagged, with "FIXEDLAST".
                        If InStr(1, ESS_STA2(i), ";") = 0 Then
                            kota_sta = ""
                        Else

                            If i = 0 Then
                                kota_sta = "FIXEDFIRST"
                            End If
                            If i = brojac - 1 Then
                                kota_sta = "FIXEDLAST"
                            End If

                        End If

                        Dim TOCKA_KOTA_DNO As Point3d
                        ' Same marker points and the same helper order as in the first-manhole
                        ' branch, now using index i and fixed_kota.
                        TOCKA_KOTA_DNO = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + ESS_KOTA_DNA10(i) - int_kote, tocka0.Z)

                        Call KOTA_DNA(TOCKA_KOTA_DNO, ESS_CID1(i), fixed_kota, kota_sta)

                        Dim TOCKA_KOTA_ULJEV As Point3d
                        TOCKA_KOTA_ULJEV = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + ESS_KOTA_ULJEVA10(i) - int_kote, tocka0.Z)

                        Call KOTA_ULJEVA(TOCKA_KOTA_ULJEV, ESS_CID1(i), fixed_kota, kota_sta)

                        Dim TOCKA_KOTA_IZLJEV As Point3d
                        TOCKA_KOTA_IZLJEV = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + ESS_KOTA_IZLJEVA10(i) - int_kote, tocka0.Z)

                        Call KOTA_IZLJEVA(TOCKA_KOTA_IZLJEV, ESS_CID1(i), fixed_kota, kota_sta)

                        Dim TOCKA_KOTA_POKLOPAC As Point3d
                        TOCKA_KOTA_POKLOPAC = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + ESS_KOTA4_POKLOPAC10(i) - int_kote, tocka0.Z)

                        Call KOTA_TERENA(TOCKA_KOTA_POKLOPAC, ESS_CID1(i), fixed_kota, kota_sta)


                        ' pravac uzduzne kote
                        Dim tocka_11 As Point3d
                        Dim tocka_12 As Point3d

                        tocka_11 = New Point3d(TOCKA_KOTA_DNO.X - 0.1, TOCKA_KOTA_DNO.Y, 0)
                        tocka_12 = New Point3d(TOCKA_KOTA_POKLOPAC.X - 0.1, TOCKA_KOTA_POKLOPAC.Y - 0.15, 0)

                        ln4 = New Line(tocka_11, tocka_12)
                        ln4.SetDatabaseDefaults(db)
                        ln4.Visible = True
                        ln4.Layer = lejer
                        ln4.ColorIndex = 111
                        BlockDef.AppendEntity(ln4)
                        trans.AddNewlyCreatedDBObject(ln4, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "LLS")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ln4.XData = rb4
                        ln4.XData = rbA3

                        ' promjena vidljivosti
                        ln4.Visible = fixed_kota


                        ' uljev okna
                        Dim tocka_11A As Point3d
                        Dim tocka_12A As Point3d

                        tocka_11A = New Point3d(TOCKA_KOTA_DNO.X + 0.1, TOCKA_KOTA_DNO.Y, 0)
                        tocka_12A = New Point3d(TOCKA_KOTA_POKLOPAC.X + 0.1, TOCKA_KOTA_POKLOPAC.Y - 0.15, 0)

                        ln4 = New Line(tocka_11A, tocka_12A)
                        ln4.SetDatabaseDefaults(db)
                        ln4.Visible = True
                        ln4.Layer = lejer
                        ln4.ColorIndex = 111
                        BlockDef.AppendEntity(ln4)
                        trans.AddNewlyCreatedDBObject(ln4, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "DLS")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ln4.XData = rb4
                        ln4.XData = rbA3

                        ' promjena vidljivosti
                        ln4.Visible = fixed_kota

                        ' pravac terena

                        Dim tocka_11AS As Point3d
                        Dim tocka_12AS As Point3d

                        tocka_11AS = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y - 5.2 * 1.5, tocka0.Z)
                        tocka_12AS = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), TOCKA_KOTA_POKLOPAC.Y, tocka0.Z)

                        ln4 = New Line(tocka_11AS, tocka_12AS)
                        ln4.SetDatabaseDefaults(db)
                        ln4.Visible = True
                        ln4.Layer = lejer
                        ln4.ColorIndex = 50
                        BlockDef.AppendEntity(ln4)
                        trans.AddNewlyCreatedDBObject(ln4, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "SLS")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ln4.XData = rb4
                        ln4.XData = rbA3


                        ' ISPUNA IZMEĐU TEKST
                        Dim TOCKA_TEXT_IME As Point3d
                        TOCKA_TEXT_IME = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala), tocka0.Y + 0.1, 0)


                        Dim dbTxt_ime As New DBText
                        dbTxt_ime.SetDatabaseDefaults(db)
                        dbTxt_ime.HorizontalMode = TextHorizontalMode.TextLeft
                        dbTxt_ime.VerticalMode = TextVerticalMode.TextBottom
                        dbTxt_ime.AlignmentPoint = TOCKA_TEXT_IME

                        dbTxt_ime.Rotation = PI_POLA

                        dbTxt_ime.Height = 0.3
                        dbTxt_ime.WidthFactor = 0.8

                        ' The designation text here reads index i. Besides this, the branch
                        ' differs from the first one only where noted above.
                        dbTxt_ime.TextString = ESS_STA10(i)

                        dbTxt_ime.Layer = lejer
                        dbTxt_ime.ColorIndex = 111
                        BlockDef.AppendEntity(dbTxt_ime)
                        trans.AddNewlyCreatedDBObject(dbTxt_ime, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "IME")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        dbTxt_ime.XData = rb4
                        dbTxt_ime.XData = rbA3

                    End If

                Next


                ' UPISIVANJE POLJA IZMEĐU POZICIJA

                Dim ESCAD_CID_kanal As String
                Dim BROJ_O As Double
                Dim ID_VRIJ As String
                Dim DEBLJINA As String
                Dim PROMJER_O_ As Double
                Dim razmak_sirina As Double
                Dim delta_MM_ks As Double

                ' These values carry over between segments. If a segment's end manhole is not
                ' found in ESS_OD, the segment keeps the previous segment's pipe ID, height, flag
                ' and thickness, and only its DN text is blank.
                ESCAD_CID_kanal = ""
                BROJ_O = 0
                ID_VRIJ = "ID"
                DEBLJINA = "0"
                PROMJER_O_ = 0
                KM_X = 0
                razmak_sirina = 0
                delta_MM_ks = 0

                ' One pass per pipe segment, between manholes i − 1 and i. With a single manhole
                ' the loop does not run.
                For i As Integer = 1 To brojac - 1

                    Dim d_x As Double
                    ' Half the segment length in drawing units. Subtracting it from the end
                    ' manhole's X centres the segment texts: stations 0 and 40 with skala "100"
                    ' give d_x 0.2 and text X tocka0.X + 2.2.
                    d_x = (CDbl(ESS_KM1(i)) - CDbl(ESS_KM1(i - 1))) / 2 * (1 / skala)

                    KM_X = KM_X + (CDbl(ESS_KM1(i)) - CDbl(ESS_KM1(i - 1)))


                    ' Row 0, at tocka0.Y − 0.65. The slope follows in row 1 (−1.95) and the DN in
                    ' row 2 (−3.25).
                    tocka7 = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala) - d_x, tocka0.Y + 0.65 - 1.3, tocka0.Z)


                    ' profil tlocrtne udaljenosti
                    Dim ktstD As New DBText
                    ktstD.SetDatabaseDefaults(db)
                    ktstD.HorizontalMode = TextHorizontalMode.TextMid
                    ktstD.VerticalMode = TextVerticalMode.TextVerticalMid
                    ktstD.AlignmentPoint = tocka7

                    ' Segment texts are horizontal (rotation 0), unlike the vertical manhole
                    ' column texts.
                    ktstD.Rotation = 0

                    ktstD.Height = 0.2
                    ktstD.WidthFactor = 0.8

                    ' Segment length as a station difference with two decimals, so 95 − 40 shows
                    ' as "55.00".
                    ktstD.TextString = CDbl(ESS_KM1(i)) - CDbl(ESS_KM1(i - 1))

                    ktstD.TextString = Format(CDbl(ktstD.TextString), "0.00")

                    ktstD.Layer = lejer
                    ktstD.ColorIndex = 111
                    BlockDef.AppendEntity(ktstD)
                    trans.AddNewlyCreatedDBObject(ktstD, True)

                    aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                    aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "RIP")
                    aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                    rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                    ktstD.XData = rb4
                    ' ******** stvaranje sloja za oznaka kanala ***************
                    Dim naziv_reg_app As String
                    naziv_reg_app = ESS_CID1(i)

                    Dim oRegTable As RegAppTable = CType(trans.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)


                    ' Create and add a new RegApp if not found
                    If Not oRegTable.Has(naziv_reg_app) Then

                        oRegTable.UpgradeOpen()
                        Dim oRegAppTblRec As New RegAppTableRecord
                        oRegAppTblRec.Name = naziv_reg_app
                        oRegTable.Add(oRegAppTblRec)
                        trans.AddNewlyCreatedDBObject(oRegAppTblRec, True)

                    End If


                    Dim aDbTypVK_ESM(1) As Teigha.DatabaseServices.TypedValue
                    aDbTypVK_ESM(0) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, naziv_reg_app)
                    aDbTypVK_ESM(1) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataAsciiString, naziv_reg_app)
                    Dim rb As New ResultBuffer(aDbTypVK_ESM)

                    ' The length text is tagged RIP under the end manhole's ID, and its second
                    ' xdata record is also named after that ID.
                    ktstD.XData = rb
                    '*******************************************
                    tocka7 = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala) - d_x, tocka0.Y + 0.65 - 2.6, tocka0.Z)


                    Dim razmak_spojnice_kanala As Double
                    razmak_spojnice_kanala = CDbl(ESS_KM1(i)) - CDbl(ESS_KM1(i - 1))

                    Dim tekst_razmak_spojnice_kanala As String

                    ' Slope in percent: 100 × (end manhole's ESS_KOTA_IZLJEVA10 − start manhole's
                    ' ESS_KOTA_ULJEVA10) / length, rounded to round_posto decimals. Levels 100.00
                    ' and 100.40 over 40 give −1. The difference passes through CStr and CDbl in
                    ' the current culture before the division.
                    tekst_razmak_spojnice_kanala = Math.Round(100 * CDbl(CStr(CDbl(ESS_KOTA_IZLJEVA10(i)) - CDbl(ESS_KOTA_ULJEVA10(i - 1)))) / razmak_spojnice_kanala, round_posto)


                    Dim ktstAd As New DBText
                    ktstAd.SetDatabaseDefaults(db)
                    ktstAd.HorizontalMode = TextHorizontalMode.TextMid
                    ktstAd.VerticalMode = TextVerticalMode.TextVerticalMid
                    ktstAd.AlignmentPoint = tocka7

                    ktstAd.Rotation = 0

                    ktstAd.Height = 0.2
                    ktstAd.WidthFactor = 0.8
                    Dim trenutni_kanal_sn As String

                    ' When UTVRDIVANJE_FLIP_KANALA returns "1" for this channel, the sign is
                    ' inverted, so the example above shows 1. The result is kept as text through
                    ' ToString.
                    trenutni_kanal_sn = UTVRDIVANJE_FLIP_KANALA(naziv_kanala_lejer)

                    If trenutni_kanal_sn = "1" Then
                        Dim tekst_razmak_spojnice_kanalaDZ As Double
                        tekst_razmak_spojnice_kanalaDZ = CDbl(tekst_razmak_spojnice_kanala) * (-1)
                        tekst_razmak_spojnice_kanala = tekst_razmak_spojnice_kanalaDZ.ToString
                    End If


                    ktstAd.TextString = tekst_razmak_spojnice_kanala

                    ktstAd.Layer = lejer
                    ktstAd.ColorIndex = 111
                    BlockDef.AppendEntity(ktstAd)
                    trans.AddNewlyCreatedDBObject(ktstAd, True)

                    Dim prethodni_CID As String
                    prethodni_CID = ""
                    ' i starts at 1, so this branch runs on every pass. Slot 3 of the slope text's
                    ' record holds the start manhole's ID next to the end manhole's ID in slot 1.
                    If i > 0 Then
                        prethodni_CID = ESS_CID1(i - 1)
                    End If

                    aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESS_CID1(i))
                    aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "PC")
                    aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, prethodni_CID)
                    aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                    rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                    ktstAd.XData = rb4
                    ktstAd.XData = rb

                    ' stvaranje teksta za za visinu  PAD - CIJEV
                    Dim ESCAD_PAD_cijev As Double
                    ' The slope, after any sign flip, is kept as a number because it is passed to
                    ' both pipe update calls below.
                    ESCAD_PAD_cijev = CDbl(tekst_razmak_spojnice_kanala)

                    ' The DN text goes to row 2. It stays empty unless the search below finds the
                    ' end manhole.
                    tocka7 = New Point3d(tocka0.X + 2 + (KM_X * 1 / skala) - d_x, tocka0.Y + 0.65 - 1.3 * 3, tocka0.Z)

                    tekst_razmak_spojnice_kanala = ""

                    ' Looks for the end manhole's list position j and takes the entry before it, j
                    ' − 1, as this segment's pipe; manhole 2 at position 4 gives pipe position 3.
                    ' Only the first pozicija_objet_id_lista positions are searched, and if the ID
                    ' occurs more than once the last match wins.
                    For j As Integer = 0 To pozicija_objet_id_lista - 1

                        If ESS_CID1(i) = ESS_OD(j) Then
                            tekst_razmak_spojnice_kanala = "DN" & ESS_LUK(j - 1)
                            ' The pipe height in drawing units is DN × 0.001, so "300" gives 0.3.
                            ' An empty DN gives 0.
                            PROMJER_O_ = If(ESS_LUK(j - 1) = "", 0, CDec(ESS_LUK(j - 1)) * 0.001)
                            ESCAD_CID_kanal = ESS_OD(j - 1)

                            ' A non-empty DN also brings the pipe's flag and thickness. An empty
                            ' one resets them to "ID" and "0" so the outline lines below get
                            ' defined offsets.
                            If Not ESS_LUK(j - 1) = "" Then

                                BROJ_O = CDbl(ESS_LUK(j - 1))
                                ID_VRIJ = ESS_LIK(j - 1)

                                DEBLJINA = ESS_CID(j - 1)

                            Else
                                BROJ_O = 0
                                ID_VRIJ = "ID"

                                DEBLJINA = "0"

                            End If

                            ' The pipe entity at LISTA_OBJECT_ID(j − 1) is passed together with
                            ' its ID, the slope and lejer. A position that never matched passes
                            ' ObjectId.Null.
                            promjeni_podatke_CIJEVI_object_ID(ESCAD_CID_kanal, ESCAD_PAD_cijev, lejer, LISTA_OBJECT_ID(j - 1))

                            ' Count ≥ j makes index j − 1 valid; j = 4 needs at least 4 entries.
                            ' The call passes lejer & "_T_CIJEVI" instead of lejer.
                            If LISTA_PAD_OB_ID.Count >= j Then
                                promjeni_podatke_tekst_CIJEVI_OBJECT_ID(ESCAD_CID_kanal, ESCAD_PAD_cijev, lejer & "_T_CIJEVI", LISTA_PAD_OB_ID(j - 1))
                            End If

                        End If

                    Next


                    Dim ktestPNN As New DBText
                    ktestPNN.SetDatabaseDefaults(db)
                    ktestPNN.HorizontalMode = TextHorizontalMode.TextMid
                    ktestPNN.VerticalMode = TextVerticalMode.TextVerticalMid
                    ktestPNN.AlignmentPoint = tocka7

                    ktestPNN.Rotation = 0

                    ktestPNN.Height = 0.2
                    ktestPNN.WidthFactor = 0.8

                    ' The text is "DN" followed by the stored designation, such as "DN300", or
                    ' empty when no pipe was found for this segment.
                    ktestPNN.TextString = tekst_razmak_spojnice_kanala
                    ktestPNN.Layer = lejer

                    ktestPNN.ColorIndex = 111
                    BlockDef.AppendEntity(ktestPNN)
                    trans.AddNewlyCreatedDBObject(ktestPNN, True)

                    ' The DN text is owned by the pipe, not a manhole: slot 1 holds the pipe ID,
                    ' and slots 4 and 5 hold its flag and thickness. The second record is also
                    ' named after the pipe ID.
                    aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESCAD_CID_kanal)
                    aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TDN")
                    aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, ID_VRIJ)
                    aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, DEBLJINA)
                    aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                    rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                    ktestPNN.XData = rb4


                    Dim naziv_reg_appAA As String
                    naziv_reg_appAA = ESCAD_CID_kanal

                    Dim oRegTableAA As RegAppTable = CType(trans.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)


                    ' Create and add a new RegApp if not found
                    If Not oRegTableAA.Has(naziv_reg_appAA) Then

                        oRegTableAA.UpgradeOpen()
                        Dim oRegAppTblRecAAN As New RegAppTableRecord
                        oRegAppTblRecAAN.Name = naziv_reg_appAA
                        oRegTableAA.Add(oRegAppTblRecAAN)
                        trans.AddNewlyCreatedDBObject(oRegAppTblRecAAN, True)

                    End If


                    Dim aDbTypVK_ESMAAN(1) As Teigha.DatabaseServices.TypedValue
                    aDbTypVK_ESMAAN(0) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, naziv_reg_appAA)
                    aDbTypVK_ESMAAN(1) = New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataAsciiString, naziv_reg_appAA)
                    Dim rbAAN As New ResultBuffer(aDbTypVK_ESMAAN)

                    ktestPNN.XData = rbAAN


                    ' delta_MM_ks is the start manhole's distance from the first one and
                    ' razmak_sirina the end manhole's. Stations 0, 40 and 95 give 0 and 40 for i =
                    ' 1, then 40 and 95 for i = 2.
                    If i = 1 Then
                        delta_MM_ks = 0
                    Else
                        delta_MM_ks += CDbl(ESS_KM1(i - 1)) - CDbl(ESS_KM1(i - 2))
                    End If
                    razmak_sirina += CDbl(ESS_KM1(i)) - CDbl(ESS_KM1(i - 1))


                    ' dno cijevi
                    Dim tocka_cijev_poc As Point3d
                    Dim tocka_cijev_kraj As Point3d

                    ' Invert line from the start manhole's ESS_KOTA_ULJEVA10 to the end manhole's
                    ' ESS_KOTA_IZLJEVA10. The four outline lines get no ColorIndex here, so they
                    ' keep the colour set by SetDatabaseDefaults. Their records carry DN, flag and
                    ' thickness in slots 3 to 5.
                    tocka_cijev_poc = New Point3d(tocka0.X + 2 + (delta_MM_ks * 1 / skala), tocka0.Y + ESS_KOTA_ULJEVA10(i - 1) - int_kote, tocka0.Z)
                    tocka_cijev_kraj = New Point3d(tocka0.X + 2 + (razmak_sirina * 1 / skala), tocka0.Y + ESS_KOTA_IZLJEVA10(i) - int_kote, tocka0.Z)

                    ln4 = New Line(tocka_cijev_poc, tocka_cijev_kraj)
                    ln4.SetDatabaseDefaults(db)
                    ln4.Visible = True
                    ln4.Layer = lejer
                    BlockDef.AppendEntity(ln4)
                    trans.AddNewlyCreatedDBObject(ln4, True)

                    aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESCAD_CID_kanal)
                    aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "DLC")
                    aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, BROJ_O.ToString)
                    aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, ID_VRIJ)
                    aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, DEBLJINA)
                    aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                    rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                    ln4.XData = rb4
                    ln4.XData = rbAAN

                    ' debljina stijenke pri dnu
                    Dim tocka_cijev_poc1 As Point3d
                    Dim tocka_cijev_kraj1 As Point3d

                    ' Outer bottom wall, thickness × 0.001 below the invert; 12 gives 0.012.
                    tocka_cijev_poc1 = New Point3d(tocka_cijev_poc.X, tocka_cijev_poc.Y - CDbl(DEBLJINA) * 0.001, tocka_cijev_poc.Z)
                    tocka_cijev_kraj1 = New Point3d(tocka_cijev_kraj.X, tocka_cijev_kraj.Y - CDbl(DEBLJINA) * 0.001, tocka_cijev_kraj.Z)

                    ln4 = New Line(tocka_cijev_poc1, tocka_cijev_kraj1)
                    ln4.SetDatabaseDefaults(db)
                    ln4.Visible = True
                    ln4.Layer = lejer
                    BlockDef.AppendEntity(ln4)
                    trans.AddNewlyCreatedDBObject(ln4, True)

                    aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESCAD_CID_kanal)
                    aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "DLC1")
                    aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, BROJ_O.ToString)
                    aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, ID_VRIJ)
                    aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, DEBLJINA)
                    aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                    rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                    ln4.XData = rb4
                    ln4.XData = rbAAN

                    ' vrh cijevi
                    Dim tocka_vrh_poc As Point3d
                    Dim tocka_vrh_kraj As Point3d

                    ' Inner top is invert + height for "ID" (and for any flag other than "OD") and
                    ' invert + height − 2 × thickness for "OD". DN 300 with thickness 12 gives
                    ' +0.300 or +0.276. The invert line is therefore the inner bottom in both
                    ' cases, with DN taken as the inner or the outer diameter.
                    tocka_vrh_poc = New Point3d(tocka_cijev_poc.X, tocka_cijev_poc.Y + PROMJER_O_, tocka_cijev_poc.Z)
                    tocka_vrh_kraj = New Point3d(tocka_cijev_kraj.X, tocka_cijev_kraj.Y + PROMJER_O_, tocka_cijev_kraj.Z)

                    If ID_VRIJ = "ID" Then
                        tocka_vrh_poc = New Point3d(tocka_cijev_poc.X, tocka_cijev_poc.Y + PROMJER_O_, tocka_cijev_poc.Z)
                        tocka_vrh_kraj = New Point3d(tocka_cijev_kraj.X, tocka_cijev_kraj.Y + PROMJER_O_, tocka_cijev_kraj.Z)
                    End If

                    If ID_VRIJ = "OD" Then
                        tocka_vrh_poc = New Point3d(tocka_cijev_poc.X, tocka_cijev_poc.Y + PROMJER_O_ - CDbl(DEBLJINA) * 2 * 0.001, tocka_cijev_poc.Z)
                        tocka_vrh_kraj = New Point3d(tocka_cijev_kraj.X, tocka_cijev_kraj.Y + PROMJER_O_ - CDbl(DEBLJINA) * 2 * 0.001, tocka_cijev_kraj.Z)
                    End If

                    ln4 = New Line(tocka_vrh_poc, tocka_vrh_kraj)
                    ln4.SetDatabaseDefaults(db)
                    ln4.Visible = True
                    ln4.Layer = lejer
                    BlockDef.AppendEntity(ln4)
                    trans.AddNewlyCreatedDBObject(ln4, True)

                    aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESCAD_CID_kanal)
                    aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "GLC")
                    aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, BROJ_O.ToString)
                    aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, ID_VRIJ)
                    aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, DEBLJINA)
                    aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                    rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                    ln4.XData = rb4
                    ln4.XData = rbAAN

                    ' debljina stijenke pri vrhu
                    Dim tocka_vrh_poc1 As Point3d
                    Dim tocka_vrh_kraj1 As Point3d

                    ' Outer top is one wall above the inner top: +0.312 for "ID" and +0.288 for
                    ' "OD" with the same numbers.
                    tocka_vrh_poc1 = New Point3d(tocka_cijev_poc.X, tocka_cijev_poc.Y + PROMJER_O_ + CDbl(DEBLJINA) * 0.001, tocka_cijev_poc.Z)
                    tocka_vrh_kraj1 = New Point3d(tocka_cijev_kraj.X, tocka_cijev_kraj.Y + PROMJER_O_ + CDbl(DEBLJINA) * 0.001, tocka_cijev_kraj.Z)

                    If ID_VRIJ = "ID" Then
                        tocka_vrh_poc1 = New Point3d(tocka_cijev_poc.X, tocka_cijev_poc.Y + PROMJER_O_ + CDbl(DEBLJINA) * 0.001, tocka_cijev_poc.Z)
                        tocka_vrh_kraj1 = New Point3d(tocka_cijev_kraj.X, tocka_cijev_kraj.Y + PROMJER_O_ + CDbl(DEBLJINA) * 0.001, tocka_cijev_kraj.Z)
                    End If

                    If ID_VRIJ = "OD" Then
                        tocka_vrh_poc1 = New Point3d(tocka_cijev_poc.X, tocka_cijev_poc.Y + PROMJER_O_ - CDbl(DEBLJINA) * 0.001, tocka_cijev_poc.Z)
                        tocka_vrh_kraj1 = New Point3d(tocka_cijev_kraj.X, tocka_cijev_kraj.Y + PROMJER_O_ - CDbl(DEBLJINA) * 0.001, tocka_cijev_kraj.Z)
                    End If

                    ln4 = New Line(tocka_vrh_poc1, tocka_vrh_kraj1)
                    ln4.SetDatabaseDefaults(db)
                    ln4.Visible = True
                    ln4.Layer = lejer
                    BlockDef.AppendEntity(ln4)
                    trans.AddNewlyCreatedDBObject(ln4, True)

                    aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESCAD_CID_kanal)
                    aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "GLC1")
                    aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, BROJ_O.ToString)
                    aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, ID_VRIJ)
                    aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, DEBLJINA)
                    aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                    rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                    ln4.XData = rb4
                    ln4.XData = rbAAN

                    ' dno iskopa
                    Dim tocka_iskop_poc As Point3d
                    Dim tocka_iskop_kraj As Point3d

                    ' Trench bottom: invert − d_iskopa − thickness × 0.001, so 100.40 − 0.10 −
                    ' 0.012 = 100.288 at the start. The line's ends match the trench-bottom texts
                    ' of the two manholes.
                    tocka_iskop_poc = New Point3d(tocka_cijev_poc.X, tocka_cijev_poc.Y - d_iskopa - CDbl(DEBLJINA) * 0.001, 0)
                    tocka_iskop_kraj = New Point3d(tocka_cijev_kraj.X, tocka_cijev_kraj.Y - d_iskopa - CDbl(DEBLJINA) * 0.001, 0)

                    ln4 = New Line(tocka_iskop_poc, tocka_iskop_kraj)
                    ln4.SetDatabaseDefaults(db)
                    ln4.Visible = True
                    ln4.Layer = lejer
                    ln4.ColorIndex = 111
                    BlockDef.AppendEntity(ln4)
                    trans.AddNewlyCreatedDBObject(ln4, True)

                    aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESCAD_CID_kanal)
                    aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "DEBS")
                    aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, ID_VRIJ)
                    aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, DEBLJINA)
                    aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                    rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                    ln4.XData = rb4
                    ln4.XData = rbAAN


                    '######################  IZBOR PRIKAZA POSTOJECEG TERENA

                    If v19_postojeci_teren = 1 Then
                        Dim oXPoint4Rz As Point3d
                        Dim oXPoint4Rz1 As Point3d

                        ' Drawn only when the module setting v19_postojeci_teren is 1. It is the
                        ' existing terrain between the two manholes' terrain levels (field 6),
                        ' tagged TERP.
                        oXPoint4Rz = New Point3d(tocka0.X + 2 + (delta_MM_ks * 1 / skala), tocka0.Y + ESS_KOTA4_TERENA10(i - 1) - int_kote, 0)
                        oXPoint4Rz1 = New Point3d(tocka0.X + 2 + (razmak_sirina * 1 / skala), tocka0.Y + ESS_KOTA4_TERENA10(i) - int_kote, 0)

                        ln4 = New Line(oXPoint4Rz, oXPoint4Rz1)
                        ln4.SetDatabaseDefaults(db)
                        ln4.Visible = True
                        ln4.Layer = lejer
                        ln4.ColorIndex = 7
                        BlockDef.AppendEntity(ln4)
                        trans.AddNewlyCreatedDBObject(ln4, True)

                        aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESCAD_CID_kanal)
                        aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TERP")
                        aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                        aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                        rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                        ln4.XData = rb4
                        ln4.XData = rbAAN

                    End If

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                    Dim oXPoint4R As Point3d
                    Dim oXPoint4R1 As Point3d

                    ' The cover-level line (field 7), tagged TER, is drawn for every segment. It
                    ' meets the SLS verticals of both manholes at their top ends.
                    oXPoint4R = New Point3d(tocka0.X + 2 + (delta_MM_ks * 1 / skala), tocka0.Y + ESS_KOTA4_POKLOPAC10(i - 1) - int_kote, 0)
                    oXPoint4R1 = New Point3d(tocka0.X + 2 + (razmak_sirina * 1 / skala), tocka0.Y + ESS_KOTA4_POKLOPAC10(i) - int_kote, 0)

                    ln4 = New Line(oXPoint4R, oXPoint4R1)
                    ln4.SetDatabaseDefaults(db)
                    ln4.Visible = True
                    ln4.Layer = lejer
                    ln4.ColorIndex = 3
                    BlockDef.AppendEntity(ln4)
                    trans.AddNewlyCreatedDBObject(ln4, True)

                    aDbTypValue_kanal_xx(1) = New Teigha.DatabaseServices.TypedValue(1000, ESCAD_CID_kanal)
                    aDbTypValue_kanal_xx(2) = New Teigha.DatabaseServices.TypedValue(1000, "TER")
                    aDbTypValue_kanal_xx(3) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(4) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(5) = New Teigha.DatabaseServices.TypedValue(1000, "")
                    aDbTypValue_kanal_xx(6) = New Teigha.DatabaseServices.TypedValue(1000, "")

                    rb4 = New ResultBuffer(aDbTypValue_kanal_xx)
                    ln4.XData = rb4
                    ln4.XData = rbAAN

                Next ' CIJELA LISTA END

            End If

            ' The normal path commits here, including the case where no channel circle was found.
            ' The Using block disposes the transaction again on exit.
            trans.Commit()
            trans.Dispose()

        End Using

        ' True is returned whether or not anything was drawn. False comes only from the
        ' missing-block and missing-xdata exits above.
        Return True
    End Function


End Module
