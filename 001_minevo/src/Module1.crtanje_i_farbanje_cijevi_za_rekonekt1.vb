' Reconnects one pipe of a channel to a shaft point and then splits or relinks the channel's data
' to match. The single function selects every entity on the two channel layers that carries the
' application's extended data, reads its 30 string fields, and compares the entity's id with its
' index in the semicolon-separated channel list. From that index it decides whether to move a pipe
' end, change a layer, erase a shaft or shorten its channel list, and each time it rewrites the
' full field set. After the loop it rewrites the channel lists through helper routines and updates
' the palette ListView together with its parallel image list LISTA_slike_UZDUZNOG. All drawing
' edits go through one transaction, which is committed only at the end.
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Runtime

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Partial Module Module1


    'REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala 
    'REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala 
    'REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala REKONEKT kanala 

    Public Function crtanje_i_farbanje_cijevi_za_rekonekt1(ByVal oibovi_kanala_cijev As String, ByVal podatak1_cijev As String, ByVal stacionaza_okna As String, ByVal broj_s As String, ByVal broj_s1 As String, ByVal tocka_okna As Point3d, ByVal oibovi_kanala_okna As String, ByVal broj_s2 As String, ByVal podatak1_okno As String)
        ' Reconnects pipe podatak1_cijev, whose channel ids are in oibovi_kanala_cijev, to the
        ' shaft at tocka_okna. Pipes and shafts on ESS_KANAL_<broj_s> or ESS_KANAL_<broj_s1> are
        ' moved, relayered or given new ElneVo data, then the channel lists and the palette are
        ' updated.
        Dim acCurDb As Database
        Dim acCurDoc As Bricscad.ApplicationServices.Document

        ' Set to 1 once the head shaft at list index 0 has been erased or rewritten. If it stays 0
        ' while the pipe sits at index 1, the head entry is updated through
        ' promjeni_podatke_ro_rekonekt after the loop instead.
        Dim pnt_brojac As Integer = 0
        ' Chooses the list update after the loop: 1 keeps channel broj_s with a new head, and 0
        ' splits off channel broj_s2. It is set only in branches that require podatak_cijev = 1,
        ' and every such run sets it, either at the head shaft or after the loop. It is therefore
        ' 1 exactly when the reconnected pipe is the entry at index 1.
        Dim ref_brojac As Integer = 0
        ' Per-block marker. It is 1 after a head shaft was erased, which triggers removal of that
        ' shaft's texts at the end of the block's pass, and 2 after a head shaft was kept. Both
        ' values are reset to 0 before the next entity.
        Dim potvrda_sa_punim_podatcima_na_kanal As Integer
        potvrda_sa_punim_podatcima_na_kanal = 0

        Dim vrijednost_pozicija_slova_lijevo As String = "0"

        ' All thirty field values are declared once for the whole function, not per entity. An
        ' entity whose extended data has fewer entries keeps the previous entity's values in the
        ' remaining fields, and those values are written back if that entity is rewritten. Only
        ' the first entity read starts from "0".
        Dim vrijednost_desno As String = "0"
        Dim vrijednost_lijevo As String = "0"
        Dim vrijednost_ro1 As String = "0"
        Dim vrijednost_ro_A1 As String = "0"
        Dim vrijednost_tekst_ro1 As String = "0"
        Dim vrijednost_tekst_ro_A1 As String = "0"
        Dim vrijednost_a_slova_desno As String = "0"
        Dim vrijednost_a_slova_lijevo As String = "0"
        Dim vrijednost_pozicija_slova_desno As String = "0"

        ' Fields 10 to 18 are only passed through. Field 18 is also handed to the text routines
        ' for shafts, together with the shaft id.
        Dim vrijednost_desno1 As String = "0"
        Dim vrijednost_lijevo1 As String = "0"
        Dim vrijednost_ro11 As String = "0"
        Dim vrijednost_ro_A11 As String = "0"
        Dim vrijednost_tekst_ro11 As String = "0"
        Dim vrijednost_tekst_ro_A11 As String = "0"
        Dim vrijednost_a_slova_desno1 As String = "0"
        Dim vrijednost_a_slova_lijevo1 As String = "0"
        Dim vrijednost_oib_okna1 As String = "0"

        ' Of fields 19 to 27, only 22 and 23 are ever given new content here; the rest are written
        ' back as read.
        Dim vrijednost_desno2 As String = "0"
        Dim vrijednost_lijevo2 As String = "0"
        Dim vrijednost_ro12 As String = "0"
        ' Field 22. Pipes get their channel number written here, either broj_s or broj_s2. Head
        ' shafts hold a semicolon-separated list of channel numbers here, kept index-aligned with
        ' the list in field 23 (vrijednost_oib_okna2).
        Dim vrijednost_tekst_ro12 As String = "0"
        Dim vrijednost_oib_okna2 As String = "0"
        Dim vrijednost_tekst_ro_A12 As String = "0"
        Dim vrijednost_a_slova_desno2 As String = "0"
        Dim vrijednost_a_slova_lijevo2 As String = "0"
        Dim vrijednost_pozicija_slova_desno2 As String = "0"

        ' Fields 28 to 30 are read and written back by every rewrite without other change, apart
        ' from the decimal separator swap.
        Dim vrijednost_crtati_TEKST_RO As String = "0"
        Dim vrijednost_crtati_TEKST_RO1 As String = "0"
        Dim vrijednost_lejer_ro1 As String = "0"

        ' Everything works on the drawing that is active when the function is called. The Editor
        ' used for the selection further down comes from the same document.
        acCurDoc = Application.DocumentManager.MdiActiveDocument
        acCurDb = acCurDoc.Database

        Dim oibovi_cijev As String = oibovi_kanala_cijev
        Dim vektor1() As String

        ' The channel list is split on semicolons. An empty list gives one empty entry, so UBound
        ' is 0 and every loop over vektor1 still runs once.
        vektor1 = oibovi_cijev.Split(";")

        Dim podatak_cijev, br_a As Integer

        ' podatak_cijev becomes the index of podatak1_cijev in the list and drives every branch
        ' below. Its value is 1, above 1, or 0 when the pipe is missing or is itself the first
        ' entry.
        podatak_cijev = 0
        br_a = 0


        ' The scan does not stop at the first hit, so a duplicated id yields its last index.
        ' Example: list A;B;C;D with podatak1_cijev = C gives podatak_cijev = 2.
        For r = 0 To UBound(vektor1)
            If vektor1(r) = podatak1_cijev Then
                podatak_cijev = r
            End If
        Next

        ' Every entity edit below is made through this transaction and becomes permanent only at
        ' the Commit near the end. The helper routines called inside the loop run while it is
        ' still open.
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim myarray As ObjectIdCollection = New ObjectIdCollection()
            ' The filter has five entries: the ElneVo application name AND (layer
            ' ESS_KANAL_<broj_s> OR layer ESS_KANAL_<broj_s1>). Top-level entries are combined
            ' with AND, so an entity must carry ElneVo data and lie on one of the two layers.
            Dim myfiltarray(4) As Teigha.DatabaseServices.TypedValue
            myfiltarray.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "ESScad"), 0)
            myfiltarray.SetValue(New TypedValue(CInt(DxfCode.Operator), "<or"), 1)
            myfiltarray.SetValue(New TypedValue(CInt(DxfCode.LayerName), "ESS_KANAL_" & broj_s), 2)
            myfiltarray.SetValue(New TypedValue(CInt(DxfCode.LayerName), "ESS_KANAL_" & broj_s1), 3)
            myfiltarray.SetValue(New TypedValue(CInt(DxfCode.Operator), "or>"), 4)
            Dim myfilter As SelectionFilter = New SelectionFilter(myfiltarray)
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            ' SelectAll searches the whole drawing without prompting the user. If nothing matches,
            ' the status is not OK, so the loop and all list and palette updates are skipped and
            ' an unchanged transaction is committed.
            Dim psr As PromptSelectionResult = ed.SelectAll(myfilter)
            If psr.Status = PromptStatus.OK Then
                Dim obj11 As SelectionSet = psr.Value

                ' The ids are copied out of the selection set before any entity is opened.
                ' Entities are then visited in selection order, not in channel-list order, and
                ' each one's branch is chosen from its own fields and its index in vektor1.
                myarray = New ObjectIdCollection(obj11.GetObjectIds)
                ' VARIJABLA_MOVE is a module-level value; it is cleared here and not read again in
                ' this function.
                VARIJABLA_MOVE = ""
                For Each acObjId As ObjectId In myarray


                    ' Every selected entity is opened for write, including those that are later
                    ' skipped, because the type and position tests come only after its data is
                    ' read.
                    Dim acEnt As Entity = acTrans.GetObject(acObjId, OpenMode.ForWrite)

                    Dim acBlkRef As BlockReference


                    Dim brojac_polje As Integer
                    Dim resbuf As Teigha.DatabaseServices.ResultBuffer
                    Dim resData As Teigha.DatabaseServices.TypedValue
                    ' The counter is reset per entity, so field numbering restarts at the
                    ' application-name entry of each entity's data.
                    brojac_polje = 0

                    ' Only the entries registered under the filter's application name are
                    ' returned, so entry 0 is that name and the data fields follow it.
                    resbuf = acEnt.GetXDataForApplication("ESScad")

                    ' The filter already requires ElneVo data. If an entity still has none, the
                    ' transaction is disposed without a commit, so changes made through acTrans to
                    ' earlier entities are not kept, and the function returns at once.
                    If resbuf Is Nothing Then
                        acTrans.Dispose()
                        Return False
                    End If

                    Dim enumerator1 As ResultBufferEnumerator
                    enumerator1 = resbuf.GetEnumerator

                    ' Fields are identified only by their order. The stored data must therefore
                    ' keep the same order that the rewrite blocks below use when writing it.
                    While enumerator1.MoveNext

                        ' Each entry is cast to TypedValue, and its value is kept only as text
                        ' through ToString, whatever type it was stored as.
                        resData = CType(enumerator1.Current, Teigha.DatabaseServices.TypedValue)



                        ' Entry 0 is the ElneVo application name, so counting from 1 keeps these
                        ' field numbers equal to the array indexes used when the data is written
                        ' back. Fields past 30 are ignored, and missing ones keep "0".
                        If brojac_polje = 1 Then vrijednost_desno = resData.Value.ToString
                        If brojac_polje = 2 Then vrijednost_lijevo = resData.Value.ToString
                        If brojac_polje = 3 Then vrijednost_ro1 = resData.Value.ToString
                        If brojac_polje = 4 Then vrijednost_ro_A1 = resData.Value.ToString
                        If brojac_polje = 5 Then vrijednost_tekst_ro1 = resData.Value.ToString
                        If brojac_polje = 6 Then vrijednost_tekst_ro_A1 = resData.Value.ToString
                        If brojac_polje = 7 Then vrijednost_a_slova_desno = resData.Value.ToString
                        If brojac_polje = 8 Then vrijednost_a_slova_lijevo = resData.Value.ToString
                        If brojac_polje = 9 Then vrijednost_pozicija_slova_desno = resData.Value.ToString
                        If brojac_polje = 10 Then vrijednost_desno1 = resData.Value.ToString
                        If brojac_polje = 11 Then vrijednost_lijevo1 = resData.Value.ToString
                        If brojac_polje = 12 Then vrijednost_ro11 = resData.Value.ToString
                        If brojac_polje = 13 Then vrijednost_ro_A11 = resData.Value.ToString
                        If brojac_polje = 14 Then vrijednost_tekst_ro11 = resData.Value.ToString
                        If brojac_polje = 15 Then vrijednost_tekst_ro_A11 = resData.Value.ToString
                        If brojac_polje = 16 Then vrijednost_a_slova_desno1 = resData.Value.ToString
                        If brojac_polje = 17 Then vrijednost_a_slova_lijevo1 = resData.Value.ToString
                        If brojac_polje = 18 Then vrijednost_oib_okna1 = resData.Value.ToString
                        If brojac_polje = 19 Then vrijednost_desno2 = resData.Value.ToString
                        If brojac_polje = 20 Then vrijednost_lijevo2 = resData.Value.ToString
                        If brojac_polje = 21 Then vrijednost_ro12 = resData.Value.ToString
                        If brojac_polje = 22 Then vrijednost_tekst_ro12 = resData.Value.ToString
                        If brojac_polje = 23 Then vrijednost_oib_okna2 = resData.Value.ToString
                        If brojac_polje = 24 Then vrijednost_tekst_ro_A12 = resData.Value.ToString
                        If brojac_polje = 25 Then vrijednost_a_slova_desno2 = resData.Value.ToString
                        If brojac_polje = 26 Then vrijednost_a_slova_lijevo2 = resData.Value.ToString
                        If brojac_polje = 27 Then vrijednost_pozicija_slova_desno2 = resData.Value.ToString
                        If brojac_polje = 28 Then vrijednost_crtati_TEKST_RO = resData.Value.ToString
                        If brojac_polje = 29 Then vrijednost_crtati_TEKST_RO1 = resData.Value.ToString
                        If brojac_polje = 30 Then vrijednost_lejer_ro1 = resData.Value.ToString


                        ' The counter advances after every entry, including entry 0 and any entry
                        ' past 30.
                        brojac_polje = brojac_polje + 1

                    End While

                    ' Detects the decimal separator of the current culture. 0.6 formats as "0.6"
                    ' or "0,6", and Mid takes the second character. Neither block below runs if
                    ' the culture uses some other separator.
                    Dim VrijednostOdZarezaTocka As Double = 0.6

                    ' In a dot culture, commas in fields 2 to 30 become dots; for example, "1,25"
                    ' becomes "1.25". Field 1 (vrijednost_desno) is left as read, so its
                    ' comparison with the channel list below sees the stored text. The semicolon
                    ' lists in fields 18, 22 and 23 keep their semicolons; only separators inside
                    ' their entries change.
                    If Mid(VrijednostOdZarezaTocka.ToString, 2, 1) = "." Then

                        vrijednost_lijevo = vrijednost_lijevo.Replace(",", ".")
                        vrijednost_ro1 = vrijednost_ro1.Replace(",", ".")
                        vrijednost_ro_A1 = vrijednost_ro_A1.Replace(",", ".")
                        vrijednost_tekst_ro1 = vrijednost_tekst_ro1.Replace(",", ".")
                        vrijednost_tekst_ro_A1 = vrijednost_tekst_ro_A1.Replace(",", ".")
                        vrijednost_a_slova_desno = vrijednost_a_slova_desno.Replace(",", ".")
                        vrijednost_a_slova_lijevo = vrijednost_a_slova_lijevo.Replace(",", ".")
                        vrijednost_pozicija_slova_desno = vrijednost_pozicija_slova_desno.Replace(",", ".")
                        vrijednost_desno1 = vrijednost_desno1.Replace(",", ".")
                        vrijednost_lijevo1 = vrijednost_lijevo1.Replace(",", ".")
                        vrijednost_ro11 = vrijednost_ro11.Replace(",", ".")
                        vrijednost_ro_A11 = vrijednost_ro_A11.Replace(",", ".")
                        vrijednost_tekst_ro11 = vrijednost_tekst_ro11.Replace(",", ".")
                        vrijednost_tekst_ro_A11 = vrijednost_tekst_ro_A11.Replace(",", ".")
                        vrijednost_a_slova_desno1 = vrijednost_a_slova_desno1.Replace(",", ".")
                        vrijednost_a_slova_lijevo1 = vrijednost_a_slova_lijevo1.Replace(",", ".")
                        vrijednost_oib_okna1 = vrijednost_oib_okna1.Replace(",", ".")
                        vrijednost_desno2 = vrijednost_desno2.Replace(",", ".")
                        vrijednost_lijevo2 = vrijednost_lijevo2.Replace(",", ".")
                        vrijednost_ro12 = vrijednost_ro12.Replace(",", ".")
                        vrijednost_tekst_ro12 = vrijednost_tekst_ro12.Replace(",", ".")
                        vrijednost_oib_okna2 = vrijednost_oib_okna2.Replace(",", ".")
                        vrijednost_tekst_ro_A12 = vrijednost_tekst_ro_A12.Replace(",", ".")
                        vrijednost_a_slova_desno2 = vrijednost_a_slova_desno2.Replace(",", ".")
                        vrijednost_a_slova_lijevo2 = vrijednost_a_slova_lijevo2.Replace(",", ".")
                        vrijednost_pozicija_slova_desno2 = vrijednost_pozicija_slova_desno2.Replace(",", ".")
                        vrijednost_crtati_TEKST_RO = vrijednost_crtati_TEKST_RO.Replace(",", ".")
                        vrijednost_crtati_TEKST_RO1 = vrijednost_crtati_TEKST_RO1.Replace(",", ".")
                        vrijednost_lejer_ro1 = vrijednost_lejer_ro1.Replace(",", ".")

                    End If

                    ' In a comma culture, the same fields have dots replaced by commas. Values
                    ' written back later therefore use the separator of the machine that ran this
                    ' code.
                    If Mid(VrijednostOdZarezaTocka.ToString, 2, 1) = "," Then


                        vrijednost_lijevo = vrijednost_lijevo.Replace(".", ",")
                        vrijednost_ro1 = vrijednost_ro1.Replace(".", ",")
                        vrijednost_ro_A1 = vrijednost_ro_A1.Replace(".", ",")
                        vrijednost_tekst_ro1 = vrijednost_tekst_ro1.Replace(".", ",")
                        vrijednost_tekst_ro_A1 = vrijednost_tekst_ro_A1.Replace(".", ",")
                        vrijednost_a_slova_desno = vrijednost_a_slova_desno.Replace(".", ",")
                        vrijednost_a_slova_lijevo = vrijednost_a_slova_lijevo.Replace(".", ",")
                        vrijednost_pozicija_slova_desno = vrijednost_pozicija_slova_desno.Replace(".", ",")
                        vrijednost_desno1 = vrijednost_desno1.Replace(".", ",")
                        vrijednost_lijevo1 = vrijednost_lijevo1.Replace(".", ",")
                        vrijednost_ro11 = vrijednost_ro11.Replace(".", ",")
                        vrijednost_ro_A11 = vrijednost_ro_A11.Replace(".", ",")
                        vrijednost_tekst_ro11 = vrijednost_tekst_ro11.Replace(".", ",")
                        vrijednost_tekst_ro_A11 = vrijednost_tekst_ro_A11.Replace(".", ",")
                        vrijednost_a_slova_desno1 = vrijednost_a_slova_desno1.Replace(".", ",")
                        vrijednost_a_slova_lijevo1 = vrijednost_a_slova_lijevo1.Replace(".", ",")
                        vrijednost_oib_okna1 = vrijednost_oib_okna1.Replace(".", ",")
                        vrijednost_desno2 = vrijednost_desno2.Replace(".", ",")
                        vrijednost_lijevo2 = vrijednost_lijevo2.Replace(".", ",")
                        vrijednost_ro12 = vrijednost_ro12.Replace(".", ",")
                        vrijednost_tekst_ro12 = vrijednost_tekst_ro12.Replace(".", ",")
                        vrijednost_oib_okna2 = vrijednost_oib_okna2.Replace(".", ",")
                        vrijednost_tekst_ro_A12 = vrijednost_tekst_ro_A12.Replace(".", ",")
                        vrijednost_a_slova_desno2 = vrijednost_a_slova_desno2.Replace(".", ",")
                        vrijednost_a_slova_lijevo2 = vrijednost_a_slova_lijevo2.Replace(".", ",")
                        vrijednost_pozicija_slova_desno2 = vrijednost_pozicija_slova_desno2.Replace(".", ",")
                        vrijednost_crtati_TEKST_RO = vrijednost_crtati_TEKST_RO.Replace(".", ",")
                        vrijednost_crtati_TEKST_RO1 = vrijednost_crtati_TEKST_RO1.Replace(".", ",")
                        vrijednost_lejer_ro1 = vrijednost_lejer_ro1.Replace(".", ",")


                    End If

                    ' Reset per entity. pozicija is this entity's index in vektor1, and nadjen
                    ' records whether its id (field 1) appears there at all. As in the first scan,
                    ' the last match wins.
                    Dim pozicija, nadjen As Integer
                    pozicija = 0
                    nadjen = 0

                    For i = 0 To UBound(vektor1)

                        If vektor1(i) = vrijednost_desno Then
                            pozicija = i
                            nadjen = 1
                        End If
                    Next


                    ' Entities whose id is not in the pipe's channel list are left unchanged,
                    ' although they remain opened for write.
                    If nadjen = 0 Then Continue For


                    ' Lines are treated as pipes. The variable is named polyline but the cast is
                    ' to Line, so other curve types on these layers fall outside this branch.
                    If TypeOf acEnt Is Line Then
                        Dim polyline As Line = acEnt
                        ' The start point and the shaft point are copied as Point3d values before
                        ' the end point moves. They are passed to crtaj_tekst_cijevi_rekonekt as
                        ' the two ends of the pipe's new span.
                        Dim startPoint As New Point3d(polyline.StartPoint.X, polyline.StartPoint.Y, polyline.StartPoint.Z)
                        Dim tocka As New Point3d(tocka_okna.X, tocka_okna.Y, tocka_okna.Z)

                        ' Only lines whose field 2 is exactly "CIJEV" are changed here.
                        If vrijednost_lijevo = "CIJEV" Then
                            ' Pipe at index 1: the channel keeps its number broj_s, so the pipe is
                            ' moved and relabelled on ESS_KANAL_<broj_s>. The pozicija = 1 test
                            ' and the id test both pin this to the reconnected pipe itself. No
                            ' other pipe of the channel is touched in this case.
                            If podatak_cijev = 1 Then
                                If pozicija = 1 Then
                                    If vrijednost_desno = podatak1_cijev Then
                                        ' Only the end point is moved to the shaft point. The
                                        ' start point stays, so the pipe now runs from its old
                                        ' start to the new shaft.
                                        polyline.EndPoint = tocka_okna
                                        polyline.Layer = "ESS_KANAL_" & broj_s
                                        ' The pipe's old text is removed from the channel layer
                                        ' before a new one is drawn between startPoint and tocka.
                                        ' The new text is built from fields 5, 9 and 8 as read.
                                        brisi_tekst_cijevi_rekonekt("ESS_KANAL_" & broj_s, podatak1_cijev)
                                        crtaj_tekst_cijevi_rekonekt("ESS_KANAL_" & broj_s, podatak1_cijev, vrijednost_tekst_ro1, vrijednost_pozicija_slova_desno, startPoint, tocka, vrijednost_a_slova_lijevo)
                                        Dim resbuf_novi As ResultBuffer
                                        ' The array holds 31 entries: index 0 is the application
                                        ' name and 1 to 30 are the fields in the order they were
                                        ' read. Assigning XData replaces the entity's ElneVo
                                        ' data, so every field must be written back even when
                                        ' unchanged.
                                        Dim resbuf1(30) As TypedValue
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno), 1)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo), 2)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro1), 3)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro_A1), 4)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro1), 5)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A1), 6)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno), 7)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo), 8)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_pozicija_slova_desno), 9)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno1), 10)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo1), 11)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro11), 12)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro_A11), 13)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro11), 14)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A11), 15)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno1), 16)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo1), 17)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_oib_okna1), 18)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno2), 19)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo2), 20)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro12), 21)
                                        ' Field 22 of the pipe is overwritten with its channel
                                        ' number broj_s. Every other field is written back from
                                        ' the values just read and culture-converted.
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, broj_s.ToString), 22)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_oib_okna2), 23)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A12), 24)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno2), 25)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo2), 26)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_pozicija_slova_desno2), 27)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_crtati_TEKST_RO), 28)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_crtati_TEKST_RO1), 29)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lejer_ro1), 30)

                                        resbuf_novi = New ResultBuffer(resbuf1)
                                        polyline.XData = resbuf_novi
                                    End If
                                End If
                            End If
                            ' Pipe further along the list (index 2 or more): the list is split at
                            ' this pipe. This pipe and every later one move to the new channel
                            ' broj_s2, while entries before it stay on broj_s.
                            If podatak_cijev > 1 Then
                                If vrijednost_desno = podatak1_cijev Then
                                    If pozicija = podatak_cijev Then
                                        ' Same edit as the index-1 case, except that the old text
                                        ' is deleted from ESS_KANAL_<broj_s> and the new one is
                                        ' drawn on ESS_KANAL_<broj_s2>, matching the pipe's move
                                        ' to that layer.
                                        polyline.EndPoint = tocka_okna
                                        polyline.Layer = "ESS_KANAL_" & broj_s2
                                        brisi_tekst_cijevi_rekonekt("ESS_KANAL_" & broj_s, podatak1_cijev)
                                        crtaj_tekst_cijevi_rekonekt("ESS_KANAL_" & broj_s2, podatak1_cijev, vrijednost_tekst_ro1, vrijednost_pozicija_slova_desno, startPoint, tocka, vrijednost_a_slova_lijevo)
                                        Dim resbuf_novi As ResultBuffer
                                        Dim resbuf1(30) As TypedValue
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno), 1)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo), 2)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro1), 3)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro_A1), 4)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro1), 5)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A1), 6)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno), 7)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo), 8)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_pozicija_slova_desno), 9)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno1), 10)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo1), 11)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro11), 12)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro_A11), 13)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro11), 14)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A11), 15)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno1), 16)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo1), 17)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_oib_okna1), 18)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno2), 19)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo2), 20)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro12), 21)
                                        ' Field 22 records the new channel broj_s2.
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, broj_s2.ToString), 22)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_oib_okna2), 23)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A12), 24)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno2), 25)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo2), 26)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_pozicija_slova_desno2), 27)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_crtati_TEKST_RO), 28)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_crtati_TEKST_RO1), 29)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lejer_ro1), 30)

                                        resbuf_novi = New ResultBuffer(resbuf1)
                                        polyline.XData = resbuf_novi
                                    End If
                                End If

                                ' Pipes after the reconnected one only change channel: their layer
                                ' and field 22 become broj_s2, while geometry and texts stay.
                                ' Example: for list A;B;C;D with podatak_cijev = 2, pipe C is
                                ' moved and D is relayered, and B stays on broj_s.
                                If pozicija > podatak_cijev Then
                                    polyline.Layer = "ESS_KANAL_" & broj_s2
                                    Dim resbuf_novi As ResultBuffer
                                    Dim resbuf1(30) As TypedValue
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno), 1)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo), 2)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro1), 3)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro_A1), 4)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro1), 5)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A1), 6)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno), 7)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo), 8)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_pozicija_slova_desno), 9)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno1), 10)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo1), 11)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro11), 12)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro_A11), 13)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro11), 14)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A11), 15)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno1), 16)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo1), 17)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_oib_okna1), 18)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno2), 19)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo2), 20)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro12), 21)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, broj_s2.ToString), 22)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_oib_okna2), 23)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A12), 24)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno2), 25)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo2), 26)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_pozicija_slova_desno2), 27)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_crtati_TEKST_RO), 28)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_crtati_TEKST_RO1), 29)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lejer_ro1), 30)

                                    resbuf_novi = New ResultBuffer(resbuf1)
                                    polyline.XData = resbuf_novi
                                End If
                            End If
                        End If
                    End If

                    ' Blocks are treated as shafts. How a shaft is handled depends on its layer
                    ' and on whether it is the list head (index 0) or lies after the reconnected
                    ' pipe.
                    If TypeOf acEnt Is BlockReference Then
                        acBlkRef = acEnt

                        ' Only blocks whose field 2 is "REVIZIJSKO OKNO" are handled. Other blocks
                        ' on these layers pass only through the marker checks below.
                        If vrijednost_lijevo = "REVIZIJSKO OKNO" Then
                            ' A shaft on the reconnected pipe's own channel layer.
                            If acBlkRef.Layer = "ESS_KANAL_" & broj_s Then
                                ' With the pipe at index 1, pozicija < podatak_cijev means
                                ' pozicija = 0. That is the shaft at the head of the channel,
                                ' which the pipe no longer reaches.
                                If podatak_cijev = 1 And pozicija < podatak_cijev Then
                                    ' No semicolon in field 22 means this shaft belongs to a
                                    ' single channel. It is erased outright, and both counters are
                                    ' set so that the fallback update after the loop is skipped.
                                    If InStr(1, vrijednost_tekst_ro12, ";") = 0 Then
                                        ' The erase goes through the open transaction. The shaft's
                                        ' id and field 18 are still held in variables and are used
                                        ' for the text cleanup after this pass.
                                        acBlkRef.Erase()
                                        potvrda_sa_punim_podatcima_na_kanal = 1
                                        ref_brojac = 1
                                        pnt_brojac = 1
                                    Else

                                        ' A shaft shared by several channels is kept, but broj_s
                                        ' is removed from its channel list in field 22 and from
                                        ' the list in field 23 at the same index. Example: field
                                        ' 22 "3;5;7", field 23 "a;b;c" and broj_s "5" give "3;7"
                                        ' and "a;c". Field 23 must have an entry for every entry
                                        ' of field 22.
                                        Dim vektor_okna1(), vektor_okna2() As String

                                        vektor_okna1 = vrijednost_tekst_ro12.Split(";")
                                        vektor_okna2 = vrijednost_oib_okna2.Split(";")

                                        Dim br_poz As Integer
                                        br_poz = 0
                                        ' If every entry equals broj_s, br_poz stays 0 and both
                                        ' fields keep their original text; for example, "5;5"
                                        ' stays "5;5".
                                        For i = 0 To UBound(vektor_okna1)
                                            If vektor_okna1(i) <> broj_s Then
                                                If br_poz = 0 Then

                                                    vrijednost_tekst_ro12 = vektor_okna1(i)
                                                    vrijednost_oib_okna2 = vektor_okna2(i)

                                                Else
                                                    vrijednost_tekst_ro12 = vrijednost_tekst_ro12 & ";" & vektor_okna1(i)
                                                    vrijednost_oib_okna2 = vrijednost_oib_okna2 & ";" & vektor_okna2(i)
                                                End If

                                                br_poz = br_poz + 1
                                            End If

                                        Next


                                        Dim resbuf_novi As ResultBuffer
                                        Dim resbuf1(30) As TypedValue
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno), 1)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo), 2)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro1), 3)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro_A1), 4)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro1), 5)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A1), 6)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno), 7)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo), 8)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_pozicija_slova_desno), 9)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno1), 10)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo1), 11)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro11), 12)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro_A11), 13)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro11), 14)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A11), 15)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno1), 16)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo1), 17)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_oib_okna1), 18)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno2), 19)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo2), 20)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro12), 21)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro12), 22)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_oib_okna2), 23)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A12), 24)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno2), 25)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo2), 26)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_pozicija_slova_desno2), 27)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_crtati_TEKST_RO), 28)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_crtati_TEKST_RO1), 29)
                                        resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lejer_ro1), 30)

                                        resbuf_novi = New ResultBuffer(resbuf1)
                                        ' The rewritten data replaces the shaft's previous data
                                        ' and carries the shortened lists in fields 22 and 23.
                                        acBlkRef.XData = resbuf_novi
                                        pnt_brojac = 1
                                        ref_brojac = 1

                                        ' The shaft moves to the channel that is now first in its
                                        ' list. A single remaining entry is used as it is;
                                        ' otherwise the first entry is taken. With "3;7" the shaft
                                        ' goes to ESS_KANAL_3.
                                        Dim okno_za_lejer As String = "1"

                                        If InStr(1, vrijednost_tekst_ro12, ";") = 0 Then
                                            okno_za_lejer = vrijednost_tekst_ro12
                                        Else
                                            Dim vrijednost_okno_ro_A_str() As String

                                            vrijednost_okno_ro_A_str = vrijednost_tekst_ro12.Split(";")
                                            okno_za_lejer = vrijednost_okno_ro_A_str(0)
                                        End If

                                        ' These calls come before the text moves and before the
                                        ' block's own layer change at the end of this branch. The
                                        ' block's Layer property can only be set to a layer
                                        ' present in the drawing.
                                        kreiraj_lejer("ESS_KANAL_" & okno_za_lejer & "_T_RO")
                                        kreiraj_lejer("ESS_KANAL_" & okno_za_lejer & "_T_RO1")
                                        kreiraj_lejer_rekonekt("ESS_KANAL_" & okno_za_lejer, okno_za_lejer)

                                        ' The shaft's texts are moved from ESS_KANAL_<broj_s> to
                                        ' the chosen channel. Each call identifies them by the
                                        ' shaft id (field 1), and two of the calls also pass the
                                        ' list in field 18.
                                        promjena_TEKST_RO_ime_RO_A_lejer("ESS_KANAL_" & broj_s, vrijednost_desno, vrijednost_oib_okna1, okno_za_lejer)
                                        mjenjaj_lejer_tekst_ro1_rekonekt(vrijednost_desno, broj_s, okno_za_lejer)
                                        mjenjaj_TEKST_RO_lejer("ESS_KANAL_" & broj_s, vrijednost_desno, vrijednost_oib_okna1, okno_za_lejer)

                                        ' The block itself is moved last, after its texts, onto
                                        ' the layer of the first remaining channel.
                                        acBlkRef.Layer = "ESS_KANAL_" & okno_za_lejer
                                    End If


                                End If
                            Else
                                ' The selection only holds the layers ESS_KANAL_<broj_s> and
                                ' ESS_KANAL_<broj_s1>, so this branch is a head shaft on
                                ' ESS_KANAL_<broj_s1>. It is kept. A single entry in field 22 is
                                ' replaced with broj_s1; a longer list has broj_s removed, as
                                ' above.
                                If podatak_cijev = 1 And pozicija < podatak_cijev Then
                                    ' Marker 2 means the shaft is kept; nothing further is done
                                    ' for it after the block pass.
                                    potvrda_sa_punim_podatcima_na_kanal = 2
                                    ref_brojac = 1

                                    ' A single entry is replaced by broj_s1, the channel named by
                                    ' this shaft's layer. A longer list has broj_s removed from
                                    ' fields 22 and 23 by the same rules and with the same edge
                                    ' case as above.
                                    If InStr(1, vrijednost_tekst_ro12, ";") = 0 Then

                                        vrijednost_tekst_ro12 = broj_s1

                                    Else
                                        Dim vektor_okna1(), vektor_okna2() As String

                                        vektor_okna1 = vrijednost_tekst_ro12.Split(";")
                                        vektor_okna2 = vrijednost_oib_okna2.Split(";")

                                        Dim br_poz As Integer
                                        br_poz = 0
                                        For i = 0 To UBound(vektor_okna1)
                                            If vektor_okna1(i) <> broj_s Then
                                                If br_poz = 0 Then

                                                    vrijednost_tekst_ro12 = vektor_okna1(i)
                                                    vrijednost_oib_okna2 = vektor_okna2(i)

                                                Else
                                                    vrijednost_tekst_ro12 = vrijednost_tekst_ro12 & ";" & vektor_okna1(i)
                                                    vrijednost_oib_okna2 = vrijednost_oib_okna2 & ";" & vektor_okna2(i)
                                                End If

                                                br_poz = br_poz + 1
                                            End If

                                        Next

                                    End If



                                    Dim resbuf_novi As ResultBuffer
                                    Dim resbuf1(30) As TypedValue
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno), 1)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo), 2)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro1), 3)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro_A1), 4)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro1), 5)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A1), 6)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno), 7)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo), 8)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_pozicija_slova_desno), 9)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno1), 10)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo1), 11)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro11), 12)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro_A11), 13)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro11), 14)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A11), 15)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno1), 16)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo1), 17)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_oib_okna1), 18)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_desno2), 19)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lijevo2), 20)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_ro12), 21)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro12), 22)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_oib_okna2), 23)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_tekst_ro_A12), 24)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_desno2), 25)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_a_slova_lijevo2), 26)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_pozicija_slova_desno2), 27)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_crtati_TEKST_RO), 28)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_crtati_TEKST_RO1), 29)
                                    resbuf1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrijednost_lejer_ro1), 30)

                                    resbuf_novi = New ResultBuffer(resbuf1)
                                    ' The shaft keeps its layer and only its data is replaced.
                                    ' pnt_brojac marks the head as handled.
                                    acBlkRef.XData = resbuf_novi
                                    pnt_brojac = 1

                                End If
                            End If


                            ' Shafts after the reconnected pipe change channel, whichever of the
                            ' two layers they were on. pozicija = 1 together with pozicija >
                            ' podatak_cijev only happens when podatak_cijev = 0, and then the
                            ' shaft goes to broj_s; in every other case it goes to broj_s2. Their
                            ' data is not rewritten.
                            If pozicija > podatak_cijev Then
                                If pozicija = 1 Then
                                    acBlkRef.Layer = "ESS_KANAL_" & broj_s
                                Else
                                    acBlkRef.Layer = "ESS_KANAL_" & broj_s2
                                End If
                            End If
                        End If


                        ' After a single-channel head shaft is erased, its texts on
                        ' ESS_KANAL_<broj_s> are removed too, using its id and field 18. The
                        ' marker is then cleared so the next block starts clean.
                        If potvrda_sa_punim_podatcima_na_kanal = 1 Then
                            brisanje_TEKST_RO("ESS_KANAL_" & broj_s, vrijednost_desno, vrijednost_oib_okna1)
                            BRISI_TEKST_RO1(vrijednost_desno, "ESS_KANAL_" & broj_s)
                            potvrda_sa_punim_podatcima_na_kanal = 0
                        End If

                        ' A kept head shaft needs no cleanup, so marker 2 is only cleared.
                        If potvrda_sa_punim_podatcima_na_kanal = 2 Then
                            potvrda_sa_punim_podatcima_na_kanal = 0
                        End If


                    End If


                Next


                ' Pipe at index 1, but no head shaft was erased or rewritten, for example because
                ' the first list entry is not a REVIZIJSKO OKNO block on these layers. The entry
                ' at index 0 is then updated by id through promjeni_podatke_ro_rekonekt, and
                ' ref_brojac selects the same-channel list update below.
                If pnt_brojac = 0 And podatak_cijev = 1 Then
                    potvrda_sa_punim_podatcima_na_kanal = 0
                    ref_brojac = 1

                    promjeni_podatke_ro_rekonekt(vektor1(0), broj_s)
                End If

                ' Same-channel update, reached exactly when podatak_cijev = 1. Channel broj_s
                ' keeps its number and its list from the pipe onward, with podatak1_okno as the
                ' new head.
                If ref_brojac = 1 Then

                    Dim novi_podaci_d_sa_podatcima_lijevo As String = ""
                    Dim novi_podaci_lijevo_samo_oib_okna As String = ""

                    ' Joins the entries from podatak_cijev to the end of the list. Example: list
                    ' A;B;C;D with podatak_cijev = 1 and podatak1_okno X gives B;C;D, and X;B;C;D
                    ' once the new head is added.
                    For ro As Integer = podatak_cijev To UBound(vektor1)

                        If ro = podatak_cijev Then
                            novi_podaci_lijevo_samo_oib_okna = vektor1(ro)

                        Else
                            novi_podaci_lijevo_samo_oib_okna = novi_podaci_lijevo_samo_oib_okna & ";" & vektor1(ro)

                        End If
                    Next

                    novi_podaci_d_sa_podatcima_lijevo = podatak1_okno & ";" & novi_podaci_lijevo_samo_oib_okna

                    ' The channel record of broj_s is replaced with the list headed by the new
                    ' shaft.
                    promjeni_podatke_u_krugu_rekonekt(broj_s, novi_podaci_d_sa_podatcima_lijevo)

                    ' The palette row whose first column is broj_s gets image 0, and the same
                    ' index in LISTA_slike_UZDUZNOG is set to match. The two must stay
                    ' index-aligned with the ListView rows. Only the first matching row is
                    ' changed.
                    For I = 0 To mypalleteWD.ListView1.Items.Count - 1
                        If mypalleteWD.ListView1.Items(I).SubItems(0).Text = broj_s Then
                            mypalleteWD.ListView1.Items(I).ImageIndex = 0
                            LISTA_slike_UZDUZNOG(I) = 0
                            Exit For
                        End If
                    Next

                    Dim podaci_prazni_lijevo As String = "0"
                    ' Called with "0" as the left value, the tail list without the new head, and
                    ' broj_s as both channel arguments.
                    Call mjenjaj_podatke_stacionaze_i_tro_desnim_oibovima(podaci_prazni_lijevo, novi_podaci_lijevo_samo_oib_okna, broj_s, broj_s)

                Else


                    ' Split update for podatak_cijev of 0 or of 2 and more. The new channel
                    ' broj_s2 takes podatak1_okno followed by the entries from podatak_cijev
                    ' onward.
                    Dim novi_podaci_d_sa_podatcima_lijevo1 As String = ""
                    Dim novi_podaci_lijevo_samo_oib_okna1 As String = ""

                    ' Example: list A;B;C;D with podatak_cijev = 2 and podatak1_okno X gives C;D,
                    ' and X;C;D with the head. With podatak_cijev = 0 the whole list A;B;C;D
                    ' moves.
                    For ro As Integer = podatak_cijev To UBound(vektor1)

                        If ro = podatak_cijev Then
                            novi_podaci_lijevo_samo_oib_okna1 = vektor1(ro)

                        Else
                            novi_podaci_lijevo_samo_oib_okna1 = novi_podaci_lijevo_samo_oib_okna1 & ";" & vektor1(ro)

                        End If
                    Next

                    novi_podaci_d_sa_podatcima_lijevo1 = podatak1_okno & ";" & novi_podaci_lijevo_samo_oib_okna1

                    promjeni_podatke_u_krugu_rekonekt(broj_s2, novi_podaci_d_sa_podatcima_lijevo1)

                    Dim podaci_prazni_lijevo As String = "0"
                    ' Here broj_s2 is the channel whose data changes, and broj_s is passed as the
                    ' second channel argument.
                    Call mjenjaj_podatke_stacionaze_i_tro_desnim_oibovima(podaci_prazni_lijevo, novi_podaci_lijevo_samo_oib_okna1, broj_s2, broj_s)


                    Dim novi_podaci_d_sa_podatcima_lijevo As String = ""
                    Dim novi_podaci_lijevo_samo_oib_okna As String = ""

                    ' Channel broj_s keeps the entries before the pipe, without a new head; in the
                    ' example above this is A;B. With podatak_cijev = 0 the loop does not run, and
                    ' broj_s is given an empty list.
                    For ro As Integer = 0 To podatak_cijev - 1

                        If ro = 0 Then
                            novi_podaci_lijevo_samo_oib_okna = vektor1(ro)

                        Else
                            novi_podaci_lijevo_samo_oib_okna = novi_podaci_lijevo_samo_oib_okna & ";" & vektor1(ro)

                        End If
                    Next

                    novi_podaci_d_sa_podatcima_lijevo = novi_podaci_lijevo_samo_oib_okna

                    promjeni_podatke_u_krugu_rekonekt(broj_s, novi_podaci_d_sa_podatcima_lijevo)

                    Dim litem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
                    ' A palette row for broj_s2 is added with image 0 and two subitems.
                    ' LISTA_slike_UZDUZNOG grows by one in step with it, so its indices keep
                    ' matching the rows.
                    litem = mypalleteWD.ListView1.Items.Add(broj_s2, 0)
                    litem.SubItems.Add("Kanal_" & broj_s2)
                    litem.SubItems.Add("Mjesoviti")
                    LISTA_slike_UZDUZNOG.Add(0)

                    ' The shortened channel broj_s also has its row image reset, as in the
                    ' same-channel case.
                    For I = 0 To mypalleteWD.ListView1.Items.Count - 1
                        If mypalleteWD.ListView1.Items(I).SubItems(0).Text = broj_s Then
                            mypalleteWD.ListView1.Items(I).ImageIndex = 0
                            LISTA_slike_UZDUZNOG(I) = 0
                            Exit For
                        End If
                    Next


                End If


            Else

            End If


            ' Commit makes every move, erase, layer change and data rewrite permanent together.
            ' When nothing was selected, this commits no change.
            acTrans.Commit()
            acTrans.Dispose()

        End Using
        ' The function returns False both here and on the early exit, so callers cannot tell from
        ' the result whether anything changed.
        Return False
    End Function

    'END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala 
    'END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala 
    'END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala END REKONEKT kanala 

End Module
