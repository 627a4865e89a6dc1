Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Module Module1

    ''' <summary>
    ''' ESScopy: copies a whole channel. The user picks a manhole or pipe of the channel and two
    ''' points; every object on the channel's list ("ESScad_KANAL" and the number) is copied by
    ''' the distance between them onto a new channel, numbered after the highest one in use. The
    ''' copies get new ids (the old id's letter, Timedate and their place in the
    ''' list); manholes and pipes belong to the new channel only (field 22; a manhole's field 23
    ''' keeps the inflow level of the copied channel). The new channel gets its list and its
    ''' palette marker.
    ''' </summary>
    Public Sub kopiranjekanala()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim lejer As String = lejer_objekta_kanala(vbLf & "Oznacite objekt kanala koji zelite kopirati :")
        If lejer = "" Then Exit Sub

        Dim broj_s As String = Right(lejer, lejer.Length - 10)
        Dim lista As String = crtanje_uzduznog_module.VRATI_SUMU_OIBOVA(broj_s)
        If lista = "0;0;0" Or lista = "" Then Exit Sub

        Dim ppo As New PromptPointOptions(vbLf & "Oznacite baznu tocku :")
        Dim ppr As PromptPointResult = ed.GetPoint(ppo)
        If ppr.Status <> PromptStatus.OK Then Exit Sub
        Dim ppo2 As New PromptPointOptions(vbLf & "Oznacite drugu tocku :")
        ppo2.UseBasePoint = True
        ppo2.BasePoint = ppr.Value
        Dim ppr2 As PromptPointResult = ed.GetPoint(ppo2)
        If ppr2.Status <> PromptStatus.OK Then Exit Sub
        Dim pomak As Vector3d = ppr.Value.GetVectorTo(ppr2.Value)

        Dim novi_broj As String = nadi_broj_s2_i_napravi_krug_za_njega()
        Dim novi_lejer As String = "ESS_KANAL_" & novi_broj
        kreiraj_lejer(novi_lejer)

        Dim oibovi() As String = lista.Split(";")
        Dim novi_oibovi(UBound(oibovi)) As String
        For i = 0 To UBound(oibovi)
            novi_oibovi(i) = Left(oibovi(i), 1) & Timedate() & i.ToString
        Next

        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            For i = 0 To UBound(oibovi)
                Dim id As ObjectId = nadi_objekt_kanala(oibovi(i))
                If id = ObjectId.Null Then Continue For

                registriraj_aplikaciju(tr, novi_oibovi(i))

                Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
                Dim podatak() As String = procitaj_xdata(ent, "ESScad")
                Dim kopija As Entity = CType(ent.Clone(), Entity)
                kopija.TransformBy(Matrix3d.Displacement(pomak))
                kopija.Layer = novi_lejer
                btr.AppendEntity(kopija)
                tr.AddNewlyCreatedDBObject(kopija, True)

                upisi_podatak(kopija, "ESScad", 1, novi_oibovi(i))
                upisi_podatak(kopija, "ESScad", 22, novi_broj)
                If podatak(2) = "REVIZIJSKO OKNO" Then
                    Dim kota_uljeva As String = podatak(23)
                    If InStr(1, podatak(23), ";") <> 0 Then
                        Dim kote() As String = podatak(23).Split(";")
                        Dim kanali() As String = podatak(22).Split(";")
                        For j = 0 To UBound(kanali)
                            If kanali(j) = broj_s And j <= UBound(kote) Then kota_uljeva = kote(j)
                        Next
                    End If
                    upisi_podatak(kopija, "ESScad", 23, kota_uljeva)
                End If
                ' The copy leaves the old id's own data group and gets one under its new id.
                Dim stari(0) As TypedValue
                stari(0) = New TypedValue(1001, oibovi(i))
                kopija.XData = New ResultBuffer(stari)
                Dim novi(1) As TypedValue
                novi(0) = New TypedValue(1001, novi_oibovi(i))
                novi(1) = New TypedValue(1000, novi_oibovi(i))
                kopija.XData = New ResultBuffer(novi)
            Next
            tr.Commit()
        End Using
        promjeni_podatke_u_krugu_rekonekt(novi_broj, String.Join(";", novi_oibovi))

        ispuni_listview_kanalima()
    End Sub

    ''' <summary>
    ''' ESSspecmat: bill of materials of the selected manholes and pipes, drawn as a table at a
    ''' picked point: pipes summed by material, size, ID/OD and SN with their plan lengths in
    ''' metres, manholes (gullies apart) counted by shape and size.
    ''' </summary>
    Public Sub spec_materijala()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim filList(4) As TypedValue
        filList(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
        filList(1) = New TypedValue(DxfCode.Operator, "<or")
        filList(2) = New TypedValue(DxfCode.Start, "INSERT")
        filList(3) = New TypedValue(DxfCode.Start, "Line,")
        filList(4) = New TypedValue(DxfCode.Operator, "or>")
        ed.WriteMessage(vbLf & "Oznacite okna i cijevi za specifikaciju materijala :")
        Dim psr As PromptSelectionResult = ed.GetSelection(New SelectionFilter(filList))
        If psr.Status <> PromptStatus.OK Then Exit Sub

        Dim cijevi As New SortedDictionary(Of String, Double)
        Dim okna As New SortedDictionary(Of String, Integer)
        Using tr As Transaction = db.TransactionManager.StartTransaction
            For Each id As ObjectId In psr.Value.GetObjectIds
                Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
                Dim podatak() As String = procitaj_xdata(ent, "ESScad")
                If podatak(2) = "CIJEV" And TypeOf ent Is Line Then
                    Dim cijev As Line = ent
                    ' Field 9 "m" means drawing units in metres, anything else centimetres.
                    Dim faktor_cijevi As Integer = 100
                    If podatak(9) = "m" Then faktor_cijevi = 1
                    Dim duljina As Double = Math.Sqrt((cijev.EndPoint.X - cijev.StartPoint.X) ^ 2 + (cijev.EndPoint.Y - cijev.StartPoint.Y) ^ 2) / faktor_cijevi
                    Dim opis As String = "Cijev " & podatak(4) & " DN" & podatak(5) & " mm, SN" & podatak(6)
                    If podatak(30) = "ID" Or podatak(30) = "OD" Then opis = "Cijev " & podatak(4) & " DN/" & podatak(30) & " " & podatak(5) & " mm, SN" & podatak(6)
                    If cijevi.ContainsKey(opis) = False Then cijevi.Add(opis, 0)
                    cijevi(opis) = cijevi(opis) + duljina
                End If
                If podatak(2) = "REVIZIJSKO OKNO" Then
                    Dim opis As String = "Revizijsko okno " & podatak(11) & "x" & podatak(12) & " cm"
                    If podatak(17) = "OKRUGLO" Then opis = "Revizijsko okno fi" & podatak(11) & " cm"
                    If podatak(29) = "S" Then opis = "Slivnik fi" & podatak(11) & " cm"
                    If okna.ContainsKey(opis) = False Then okna.Add(opis, 0)
                    okna(opis) = okna(opis) + 1
                End If
            Next
            tr.Commit()
        End Using
        If cijevi.Count = 0 And okna.Count = 0 Then Exit Sub

        Dim ppo As New PromptPointOptions(vbLf & "Oznacite tocku umetanja specifikacije :")
        Dim ppr As PromptPointResult = ed.GetPoint(ppo)
        If ppr.Status <> PromptStatus.OK Then Exit Sub

        Dim redovi As New List(Of String())
        redovi.Add({"R.br.", "Opis", "Jed. mj.", "Kolicina"})
        For Each stavka In cijevi
            redovi.Add({redovi.Count.ToString, stavka.Key, "m", Format(stavka.Value, "0.00")})
        Next
        For Each stavka In okna
            redovi.Add({redovi.Count.ToString, stavka.Key, "kom", stavka.Value.ToString})
        Next

        Dim faktor As Integer = 100
        If ESS_SIT = "m" Then faktor = 1
        Dim visina As Double = 0.25 * faktor * ESS_V_TEKSTA
        ' Column borders in text heights: R.br. 3, Opis 26, Jed. mj. 5, Kolicina 6.
        Dim stupci() As Double = {0, 3, 29, 34, 40}
        Dim vrh As Point3d = ppr.Value

        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            dodaj_tekst_tablice(tr, btr, "SPECIFIKACIJA MATERIJALA", New Point3d(vrh.X, vrh.Y + visina, 0), visina)
            For r = 0 To redovi.Count
                Dim y As Double = vrh.Y - r * 2 * visina
                Dim crta As New Line(New Point3d(vrh.X, y, 0), New Point3d(vrh.X + stupci(4) * visina, y, 0))
                crta.SetDatabaseDefaults(db)
                btr.AppendEntity(crta)
                tr.AddNewlyCreatedDBObject(crta, True)
                If r = redovi.Count Then Exit For
                For s = 0 To 3
                    dodaj_tekst_tablice(tr, btr, redovi(r)(s), New Point3d(vrh.X + (stupci(s) + 0.5) * visina, y - 1.5 * visina, 0), visina)
                Next
            Next
            For Each stupac As Double In stupci
                Dim crta As New Line(New Point3d(vrh.X + stupac * visina, vrh.Y, 0), New Point3d(vrh.X + stupac * visina, vrh.Y - redovi.Count * 2 * visina, 0))
                crta.SetDatabaseDefaults(db)
                btr.AppendEntity(crta)
                tr.AddNewlyCreatedDBObject(crta, True)
            Next
            tr.Commit()
        End Using
    End Sub

    Private Sub dodaj_tekst_tablice(ByVal tr As Transaction, ByVal btr As BlockTableRecord, ByVal tekst As String, ByVal tocka As Point3d, ByVal visina As Double)
        Dim atr As New DBText()
        atr.SetDatabaseDefaults(Application.DocumentManager.MdiActiveDocument.Database)
        atr.Position = tocka
        atr.Height = visina
        atr.WidthFactor = 0.8
        atr.TextString = tekst
        btr.AppendEntity(atr)
        tr.AddNewlyCreatedDBObject(atr, True)
    End Sub

    ''' <summary>
    ''' ESStekst: writes a manhole's cover level and invert ("KT=..." above, "KN=..." below a
    ''' shelf) at a picked point, with a leader from the manhole, on the channel's _T_RO1 layer.
    ''' The four parts carry "ESScad" data: the manhole's id and "TEKST RO1 LINIJA1", "TEKST RO1
    ''' LINIJA2", "TEKST RO1 TEKST1" (KT), "TEKST RO1 TEKST2" (KN), which ESSbrisokna and the
    ''' manhole dialog look for. The manhole's earlier such labels are erased first.
    ''' </summary>
    Public Sub tekstokna_KT_I_KN()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim peo As New PromptEntityOptions(vbLf & "Oznacite revizijsko okno :")
        peo.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
        peo.AddAllowedClass(GetType(BlockReference), True)
        Dim per As PromptEntityResult = ed.GetEntity(peo)
        If per.Status <> PromptStatus.OK Then Exit Sub

        Dim podatak() As String
        Dim lejer As String
        Dim pozicija As Point3d
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim br As BlockReference = tr.GetObject(per.ObjectId, OpenMode.ForRead)
            podatak = procitaj_xdata(br, "ESScad")
            lejer = br.Layer
            pozicija = br.Position
            tr.Commit()
        End Using
        If podatak Is Nothing OrElse podatak(2) <> "REVIZIJSKO OKNO" Then Exit Sub

        Dim ppo As New PromptPointOptions(vbLf & "Oznacite polozaj teksta :")
        ppo.UseBasePoint = True
        ppo.BasePoint = pozicija
        Dim ppr As PromptPointResult = ed.GetPoint(ppo)
        If ppr.Status <> PromptStatus.OK Then Exit Sub
        Dim tocka As Point3d = ppr.Value

        crtanje_uzduznog_module.BRISI_TEKST_RO1(podatak(1), lejer)
        kreiraj_lejer(lejer & "_T_RO1")
        provjera_SP_lejera(lejer & "_T_RO1")

        Dim faktor As Integer = 100
        If ESS_SIT = "m" Then faktor = 1
        Dim visina As Double = 0.25 * faktor * ESS_V_RO2_TEKSTA
        Dim tekst_KT As String = "KT=" & Format(tekst_u_broj(podatak(7)), "0.00")
        Dim tekst_KN As String = "KN=" & Format(tekst_u_broj(podatak(9)), "0.00")
        ' The shelf is as long as the longer text and points away from the manhole.
        Dim duljina As Double = Math.Max(tekst_KT.Length, tekst_KN.Length) * visina * 0.8
        Dim smjer As Double = 1
        If tocka.X < pozicija.X Then smjer = -1
        Dim sredina As New Point3d(tocka.X + smjer * duljina / 2, tocka.Y, tocka.Z)

        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            dodaj_tekst_ro1(tr, btr, New Line(pozicija, tocka), lejer, podatak(1), "TEKST RO1 LINIJA1")
            dodaj_tekst_ro1(tr, btr, New Line(tocka, New Point3d(tocka.X + smjer * duljina, tocka.Y, tocka.Z)), lejer, podatak(1), "TEKST RO1 LINIJA2")

            dodaj_tekst_ro1(tr, btr, tekst_cijevi(tekst_KT, New Point3d(sredina.X, sredina.Y + 0.2 * visina, sredina.Z), 0, visina, TextVerticalMode.TextBottom), lejer, podatak(1), "TEKST RO1 TEKST1")
            dodaj_tekst_ro1(tr, btr, tekst_cijevi(tekst_KN, New Point3d(sredina.X, sredina.Y - 0.2 * visina, sredina.Z), 0, visina, TextVerticalMode.TextTop), lejer, podatak(1), "TEKST RO1 TEKST2")

            tr.Commit()
        End Using
    End Sub

    Private Sub dodaj_tekst_ro1(ByVal tr As Transaction, ByVal btr As BlockTableRecord, ByVal ent As Entity, ByVal lejer As String, ByVal oib As String, ByVal oznaka As String)
        registriraj_aplikaciju(tr, "ESScad")
        ent.SetDatabaseDefaults(Application.DocumentManager.MdiActiveDocument.Database)
        ent.Layer = lejer & "_T_RO1"
        btr.AppendEntity(ent)
        tr.AddNewlyCreatedDBObject(ent, True)
        Dim vrijednosti(2) As TypedValue
        vrijednosti(0) = New TypedValue(1001, "ESScad")
        vrijednosti(1) = New TypedValue(1000, oib)
        vrijednosti(2) = New TypedValue(1000, oznaka)
        ent.XData = New ResultBuffer(vrijednosti)
    End Sub

    ''' <summary>
    ''' ESStekstoic: writes the text of one picked manhole or pipe. A manhole gets its name and
    ''' chainage marker (crtaj_tekst_roa, block "ESSOroT_") and a pipe its length, DN and slope
    ''' labels, each replacing the ones it had.
    ''' </summary>
    Public Sub tekstokna_i_cijevi()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        Dim peo As New PromptEntityOptions(vbLf & "Oznacite cijev ili revizijsko okno :")
        Dim per As PromptEntityResult = ed.GetEntity(peo)
        If per.Status <> PromptStatus.OK Then Exit Sub

        Dim podatak() As String
        Dim lejer As String
        Dim pocetak, kraj As Point3d
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction
            Dim ent As Entity = tr.GetObject(per.ObjectId, OpenMode.ForRead)
            podatak = procitaj_xdata(ent, "ESScad")
            lejer = ent.Layer
            If TypeOf ent Is BlockReference Then pocetak = CType(ent, BlockReference).Position
            If TypeOf ent Is Line Then
                pocetak = CType(ent, Line).StartPoint
                kraj = CType(ent, Line).EndPoint
            End If
            tr.Commit()
        End Using
        If podatak Is Nothing Then Exit Sub

        If podatak(2) = "REVIZIJSKO OKNO" Then
            ' crtaj_tekst_roa draws only while the marker's block is not defined, so the old
            ' marker goes with its block first.
            crtanje_uzduznog_module.brisanje_TEKST_RO(lejer, podatak(1), podatak(18))
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction
                Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
                If bt.Has("ESSOroT_" & podatak(1) & podatak(18)) Then tr.GetObject(bt("ESSOroT_" & podatak(1) & podatak(18)), OpenMode.ForWrite).Erase()
                tr.Commit()
            End Using
            crtaj_tekst_roa(podatak(1), podatak(5), vrati_STACIONAZu_okna(podatak(1), lejer).ToString, lejer, podatak(18), pocetak)
        End If
        If podatak(2) = "CIJEV" Then
            brisi_tekst_cijevi_rekonekt(lejer, podatak(1))
            crtaj_tekst_cijevi_rekonekt(lejer, podatak(1), podatak(5), podatak(9), pocetak, kraj, podatak(8))
        End If
    End Sub

    ''' <summary>
    ''' ESSkanalbris: erases the channel of a picked manhole or pipe: everything on its layer
    ''' (objects and profile) and on its text layers. A manhole that other channels share stays,
    ''' without this channel in its channel and inflow lists, moved onto the layer of the first
    ''' channel left. The channel's records go with brisanje_nevidljivih_objekata, which the
    ''' command runs next.
    ''' </summary>
    Public Sub bris_kanal()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim lejer As String = lejer_objekta_kanala(vbLf & "Oznacite objekt kanala koji zelite obrisati :")
        If lejer = "" Then Exit Sub
        Dim broj_s As String = Right(lejer, lejer.Length - 10)

        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim zajednicka_okna As New List(Of ObjectId)
            Dim filList(1) As TypedValue
            filList(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
            filList(1) = New TypedValue(DxfCode.Start, "INSERT")
            Dim psr As PromptSelectionResult = ed.SelectAll(New SelectionFilter(filList))
            If psr.Status = PromptStatus.OK Then
                For Each id As ObjectId In psr.Value.GetObjectIds
                    Dim ent As Entity = tr.GetObject(id, OpenMode.ForWrite)
                    Dim podatak() As String = procitaj_xdata(ent, "ESScad")
                    Dim kanali() As String = podatak(22).Split(";")
                    If podatak(2) <> "REVIZIJSKO OKNO" Or kanali.Length < 2 Or Array.IndexOf(kanali, broj_s) < 0 Then Continue For
                    Dim kote() As String = podatak(23).Split(";")
                    Dim novi_kanali As New List(Of String)
                    Dim nove_kote As New List(Of String)
                    For j = 0 To UBound(kanali)
                        If kanali(j) <> broj_s Then
                            novi_kanali.Add(kanali(j))
                            If j <= UBound(kote) Then nove_kote.Add(kote(j))
                        End If
                    Next
                    upisi_podatak(ent, "ESScad", 22, String.Join(";", novi_kanali))
                    upisi_podatak(ent, "ESScad", 23, String.Join(";", nove_kote))
                    If ent.Layer = lejer Then ent.Layer = "ESS_KANAL_" & novi_kanali(0)
                    zajednicka_okna.Add(id)
                Next
            End If

            Dim filList2(0) As TypedValue
            filList2(0) = New TypedValue(DxfCode.LayerName, lejer & "," & lejer & "_T_CIJEVI," & lejer & "_T_RO," & lejer & "_T_RO1")
            Dim psr2 As PromptSelectionResult = ed.SelectAll(New SelectionFilter(filList2))
            If psr2.Status = PromptStatus.OK Then
                For Each id As ObjectId In psr2.Value.GetObjectIds
                    If zajednicka_okna.Contains(id) Then Continue For
                    Dim ent As Entity = tr.GetObject(id, OpenMode.ForWrite)
                    ent.Erase()
                Next
            End If
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' The layer of the manhole or pipe the user picks (prompt poruka); "" for any other pick.
    ''' </summary>
    Private Function lejer_objekta_kanala(ByVal poruka As String) As String
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim per As PromptEntityResult = doc.Editor.GetEntity(New PromptEntityOptions(poruka))
        If per.Status <> PromptStatus.OK Then Return ""
        Dim lejer As String = ""
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction
            Dim ent As Entity = tr.GetObject(per.ObjectId, OpenMode.ForRead)
            Dim podatak() As String = procitaj_xdata(ent, "ESScad")
            If podatak IsNot Nothing AndAlso (podatak(2) = "REVIZIJSKO OKNO" Or podatak(2) = "CIJEV") Then lejer = ent.Layer
            tr.Commit()
        End Using
        Return lejer
    End Function

    ''' <summary>
    ''' Erases the invisible record circles left without a channel: the channel lists, settings,
    ''' profile and switched-off markers of a channel with nothing left on its layer
    ''' "ESS_KANAL_n", and takes such channels off the palette markers ("ESScad_KANAL";
    ''' a marker left with none is erased), and the pipe labels the edits hid. The palette list
    ''' is filled again.
    ''' </summary>
    Public Sub brisanje_nevidljivih_objekata()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Dim predmeci() As String = {"ESScad_KANAL_POSTAVKE_", "ESScad_KANAL", "ESScad_U", "ElneVo_UGASEN"}
        Dim ima_objekata As New Dictionary(Of String, Boolean)

        Dim filList(1) As TypedValue
        filList(0) = New TypedValue(DxfCode.Start, "Circle,")
        filList(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL*,ESScad_U*,ElneVo_UGASEN*")
        Dim psr As PromptSelectionResult = ed.SelectAll(New SelectionFilter(filList))
        If psr.Status = PromptStatus.OK Then
            Using tr As Transaction = db.TransactionManager.StartTransaction
                For Each id As ObjectId In psr.Value.GetObjectIds
                    Dim krug As Entity = tr.GetObject(id, OpenMode.ForWrite)
                    If krug.Visible = True Then Continue For
                    Dim aplikacije As New List(Of String)
                    For Each tv As TypedValue In krug.XData
                        If tv.TypeCode = 1001 Then aplikacije.Add(tv.Value.ToString)
                    Next
                    For Each app As String In aplikacije
                        If app = "ESScad_KANAL" Then
                            Dim ostali As New List(Of String)
                            For Each broj As String In procitaj_xdata(krug, app)(1).Split(";")
                                If broj <> "" AndAlso kanal_ima_objekata(broj, ima_objekata) Then ostali.Add(broj)
                            Next
                            If ostali.Count = 0 Then
                                krug.Erase()
                                Exit For
                            End If
                            upisi_podatak(krug, app, 1, String.Join(";", ostali))
                        Else
                            Dim predmetak As String = predmeci.FirstOrDefault(Function(p) app.StartsWith(p))
                            If predmetak IsNot Nothing AndAlso kanal_ima_objekata(app.Substring(predmetak.Length), ima_objekata) = False Then
                                krug.Erase()
                                Exit For
                            End If
                        End If
                    Next
                Next
                tr.Commit()
            End Using
        End If
        ' The pipe labels that the edits hide (brisanje_okna) go too.
        Using tr As Transaction = db.TransactionManager.StartTransaction
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"))
                Dim ent As Entity = tr.GetObject(id, OpenMode.ForWrite)
                If ent.Visible = False AndAlso procitaj_xdata(ent, "ESScad")(2) = "TEKST CIJEVI" Then ent.Erase()
            Next
            tr.Commit()
        End Using

        ispuni_listview_kanalima()
    End Sub

    Private Function kanal_ima_objekata(ByVal broj As String, ByVal ima_objekata As Dictionary(Of String, Boolean)) As Boolean
        If ima_objekata.ContainsKey(broj) = False Then
            Dim filList(0) As TypedValue
            filList(0) = New TypedValue(DxfCode.LayerName, "ESS_KANAL_" & broj)
            Dim psr As PromptSelectionResult = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(New SelectionFilter(filList))
            ima_objekata.Add(broj, psr.Status = PromptStatus.OK)
        End If
        Return ima_objekata(broj)
    End Function

    ''' <summary>
    ''' ESSspeckota: sets a level of a manhole to a typed value. The user picks its marker in a
    ''' longitudinal profile (KT, KN, KU or KD, tagged with the profile's "_P" data); the value
    ''' goes into the manhole's data (KT field 7, KN 9, KD 24, KU this channel's entry of field
    ''' 23), the markers of every profile of the manhole move to it (pomakni_kote_svih_uzduznih)
    ''' and a KT or KN label takes the new value.
    ''' </summary>
    Public Sub specifikacija_kota()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim peo As New PromptEntityOptions(vbLf & "Oznacite visinsku kotu okna (KT/KN/KU/KD) :")
        peo.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
        peo.AddAllowedClass(GetType(BlockReference), True)
        Dim per As PromptEntityResult = ed.GetEntity(peo)
        If per.Status <> PromptStatus.OK Then Exit Sub

        Dim podatak_kote() As String
        Dim lejer As String
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim br As BlockReference = tr.GetObject(per.ObjectId, OpenMode.ForRead)
            lejer = br.Layer
            podatak_kote = procitaj_xdata(br, lejer & "_P")
            tr.Commit()
        End Using
        If podatak_kote Is Nothing Then Exit Sub
        Dim oib As String = podatak_kote(1)
        Dim vrsta As String = podatak_kote(2)
        Dim polje As Integer = Array.IndexOf({"KT", "KN", "KU", "KD"}, vrsta)
        If polje < 0 Then Exit Sub
        Dim polja() As Integer = {7, 9, 23, 24}

        Dim pozicija As Point3d
        Dim podatak() As String = procitaj_xdata_objekta(oib, pozicija)
        If podatak Is Nothing Then Exit Sub
        Dim trenutna As String = podatak(polja(polje))
        If vrsta = "KU" Then trenutna = vrati_kotu_uljeva_ili_izljeva(oib, lejer, "KU").ToString

        Dim unos As String = InputBox("Upisite visinsku kotu " & vrsta & " okna " & podatak(5) & " :", "ElneVo", Format(tekst_u_broj(trenutna), "0.00"))
        If unos = "" Then Exit Sub
        Dim kota As Double = tekst_u_broj(unos)

        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim okno As Entity = tr.GetObject(nadi_objekt_kanala(oib), OpenMode.ForWrite)
            If vrsta <> "KU" Or InStr(1, podatak(23), ";") = 0 Then
                upisi_podatak(okno, "ESScad", polja(polje), kota.ToString)
            Else
                Dim kote() As String = podatak(23).Split(";")
                Dim kanali() As String = podatak(22).Split(";")
                For j = 0 To UBound(kanali)
                    If kanali(j) = Right(lejer, lejer.Length - 10) And j <= UBound(kote) Then kote(j) = kota.ToString
                Next
                upisi_podatak(okno, "ESScad", 23, String.Join(";", kote))
            End If
            tr.Commit()
        End Using

        pomakni_kote_svih_uzduznih(oib, lejer, vrsta, kota, tekst_u_broj(podatak(6)))
        If vrsta = "KT" Then promjeni_vrijednost_TEKST_RO1_KT(oib, lejer, kota.ToString)
        If vrsta = "KN" Then promjeni_vrijednost_TEKST_RO1_KN(oib, lejer, kota.ToString)
    End Sub

    ''' <summary>
    ''' ESSspec: opens the settings dialog of a picked manhole or pipe in edit mode. It fills the
    ''' edit-mode data the dialogs read: podatak1_c to podatak30_c (the object's fields, numbers
    ''' with the current decimal separator), Specifikacija_id, timedate_specifikacija_public and
    ''' layer_specifikacija_public (id and layer), LEJER_GL_OBJEKTA; for a manhole tocka1,
    ''' rotacija1, ime_okna_refresh and spec_tip_ro, spec_broj_ro, spec_x_ro, spec_y_ro (shape and
    ''' size, by which Form2 decides to rewrite or rebuild it) with Form2's fields; for a pipe
    ''' G_PODATAK_5_CI (type) and G_PODATAK_DEB_CIJEV_ID (wall), which Form1 shows itself.
    ''' </summary>
    Public Sub Specifikacija()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        Dim peo As New PromptEntityOptions(vbLf & "Oznacite revizijsko okno ili cijev :")
        Dim per As PromptEntityResult = ed.GetEntity(peo)
        If per.Status <> PromptStatus.OK Then Exit Sub

        Dim podatak() As String
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction
            Dim ent As Entity = tr.GetObject(per.ObjectId, OpenMode.ForRead)
            podatak = procitaj_xdata(ent, "ESScad")
            If podatak Is Nothing OrElse (podatak(2) <> "REVIZIJSKO OKNO" And podatak(2) <> "CIJEV") Then
                tr.Dispose()
                Exit Sub
            End If
            For i = 2 To 30
                podatak(i) = pretvori_separator(podatak(i))
            Next
            Specifikacija_id = per.ObjectId
            timedate_specifikacija_public = podatak(1)
            layer_specifikacija_public = ent.Layer
            LEJER_GL_OBJEKTA = ent.Layer
            If TypeOf ent Is BlockReference Then
                tocka1 = CType(ent, BlockReference).Position
                rotacija1 = CType(ent, BlockReference).Rotation
            End If
            tr.Commit()
        End Using

        podatak1_c = podatak(1) : podatak2_c = podatak(2) : podatak3_c = podatak(3)
        podatak4_c = podatak(4) : podatak5_c = podatak(5) : podatak6_c = podatak(6)
        podatak7_c = podatak(7) : podatak8_c = podatak(8) : podatak9_c = podatak(9)
        podatak10_c = podatak(10) : podatak11_c = podatak(11) : podatak12_c = podatak(12)
        podatak13_c = podatak(13) : podatak14_c = podatak(14) : podatak15_c = podatak(15)
        podatak16_c = podatak(16) : podatak17_c = podatak(17) : podatak18_c = podatak(18)
        podatak19_c = podatak(19) : podatak20_c = podatak(20) : podatak21_c = podatak(21)
        podatak22_c = podatak(22) : podatak23_c = podatak(23) : podatak24_c = podatak(24)
        podatak25_c = podatak(25) : podatak26_c = podatak(26) : podatak27_c = podatak(27)
        podatak28_c = podatak(28) : podatak29_c = podatak(29) : podatak30_c = podatak(30)

        If podatak(2) = "CIJEV" Then
            G_PODATAK_5_CI = podatak(7)
            G_PODATAK_DEB_CIJEV_ID = podatak(29)
            b_crtanje_cijevi = False
            Application.ShowModalDialog(frm_cijev)
            Exit Sub
        End If

        ime_okna_refresh = podatak(5)
        spec_tip_ro = 0
        If podatak(17) = "OKRUGLO" Then spec_tip_ro = 1
        frm_insro.RadioButton1.Checked = (spec_tip_ro = 0)
        frm_insro.RadioButton2.Checked = (spec_tip_ro = 1)
        ' Sizes as Form2 writes them: square ones as edge and bottom width (fields 11 and 12), in
        ' the order of RadioButton3 to RadioButton9; round ones as the diameter a RadioButton3 to
        ' RadioButton6 shows. Any other size is the custom one (RadioButton10, code 7).
        Dim velicine() As RadioButton = {frm_insro.RadioButton3, frm_insro.RadioButton4, frm_insro.RadioButton5, frm_insro.RadioButton6, frm_insro.RadioButton7, frm_insro.RadioButton8, frm_insro.RadioButton9, frm_insro.RadioButton10}
        Dim cetvrtasta() As String = {"60x60", "80x60", "80x80", "100x80", "100x100", "120x100", "120x120"}
        spec_broj_ro = 7
        For i = 0 To 6
            If spec_tip_ro = 0 And cetvrtasta(i) = podatak(11) & "x" & podatak(12) Then spec_broj_ro = i
            If spec_tip_ro = 1 And i <= 3 AndAlso velicine(i).Text = podatak(11) Then spec_broj_ro = i
        Next
        velicine(spec_broj_ro).Checked = True
        If spec_broj_ro = 7 Then
            frm_insro.NumericUpDown6.Value = CDec(tekst_u_broj(podatak(11)))
            If spec_tip_ro = 0 Then frm_insro.NumericUpDown7.Value = CDec(tekst_u_broj(podatak(12)))
        End If
        spec_x_ro = frm_insro.NumericUpDown6.Value.ToString
        spec_y_ro = frm_insro.NumericUpDown7.Value.ToString

        frm_insro.TextBox3.Text = podatak(5)
        frm_insro.ComboBox1.Text = podatak(4)
        frm_insro.ComboBox2.Text = podatak(3)
        frm_insro.ComboBox3.Text = podatak(16)
        frm_insro.ComboBox4.Text = podatak(13)
        frm_insro.ComboBox5.Text = podatak(15)
        frm_insro.ComboBox6.Text = podatak(14)
        frm_insro.NumericUpDown2.Value = CDec(tekst_u_broj(podatak(6)))
        frm_insro.NumericUpDown3.Value = CDec(tekst_u_broj(podatak(7)))
        frm_insro.NumericUpDown5.Value = CDec(tekst_u_broj(podatak(9)))
        Application.ShowModalDialog(frm_insro)
    End Sub

    ''' <summary>
    ''' ESSprovjera: checks the channel records. Each channel named on a palette marker
    ''' ("ESScad_KANAL") needs its ordered list ("ESScad_KANAL" and the
    ''' number), and each id on that list a manhole or pipe. The findings go to the command line.
    ''' </summary>
    Public Sub provjera()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim greske As Integer = 0
        For Each broj_s As String In brojevi_kanala()
            Dim lista As String = crtanje_uzduznog_module.VRATI_SUMU_OIBOVA(broj_s)
            If lista = "0;0;0" Then
                ed.WriteMessage(vbLf & "Kanal " & broj_s & ": nema zapisa redoslijeda objekata (ESScad_KANAL" & broj_s & ").")
                greske += 1
                Continue For
            End If
            For Each oib As String In lista.Split(";")
                If nadi_objekt_kanala(oib) = ObjectId.Null Then
                    ed.WriteMessage(vbLf & "Kanal " & broj_s & ": objekt " & oib & " ne postoji na crtezu.")
                    greske += 1
                End If
            Next
        Next
        If greske = 0 Then ed.WriteMessage(vbLf & "Zapisi kanala su ispravni.")
    End Sub

    ''' <summary>
    ''' ESSprovjera1: the reverse check. Each manhole and pipe on a channel layer "ESS_KANAL_n"
    ''' must be on the list of channel n; the ones that are not go to the command line.
    ''' </summary>
    Public Sub provjera1()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim greske As Integer = 0
        Dim liste As New Dictionary(Of String, String())

        Dim filList(0) As TypedValue
        filList(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
        Dim psr As PromptSelectionResult = ed.SelectAll(New SelectionFilter(filList))
        If psr.Status = PromptStatus.OK Then
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction
                For Each id As ObjectId In psr.Value.GetObjectIds
                    Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
                    Dim podatak() As String = procitaj_xdata(ent, "ESScad")
                    If (podatak(2) <> "REVIZIJSKO OKNO" And podatak(2) <> "CIJEV") Or Left(ent.Layer, 10) <> "ESS_KANAL_" Then Continue For
                    Dim broj_s As String = Right(ent.Layer, ent.Layer.Length - 10)
                    If liste.ContainsKey(broj_s) = False Then liste.Add(broj_s, crtanje_uzduznog_module.VRATI_SUMU_OIBOVA(broj_s).Split(";"))
                    If Array.IndexOf(liste(broj_s), podatak(1)) < 0 Then
                        ed.WriteMessage(vbLf & "Objekt " & podatak(1) & " (" & podatak(2) & ") nije u zapisu kanala " & broj_s & ".")
                        greske += 1
                    End If
                Next
                tr.Commit()
            End Using
        End If
        If greske = 0 Then ed.WriteMessage(vbLf & "Svi objekti su u zapisima svojih kanala.")
    End Sub

    ''' <summary>The channel numbers named on the palette markers "ESScad_KANAL".</summary>
    Private Function brojevi_kanala() As List(Of String)
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim brojevi As New List(Of String)
        Dim filList(1) As TypedValue
        filList(0) = New TypedValue(DxfCode.Start, "Circle,")
        filList(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL")
        Dim psr As PromptSelectionResult = doc.Editor.SelectAll(New SelectionFilter(filList))
        If psr.Status <> PromptStatus.OK Then Return brojevi
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction
            For Each id As ObjectId In psr.Value.GetObjectIds
                Dim krug As Entity = tr.GetObject(id, OpenMode.ForRead)
                For Each broj As String In procitaj_xdata(krug, "ESScad_KANAL")(1).Split(";")
                    If broj <> "" And brojevi.Contains(broj) = False Then brojevi.Add(broj)
                Next
            Next
            tr.Commit()
        End Using
        Return brojevi
    End Function

    ''' <summary>
    ''' ESSopkan: renames the channel of a picked object. The name the palette shows (field 1 of
    ''' the channel's settings circle "ESScad_KANAL_POSTAVKE_n") is offered for editing; an empty
    ''' answer keeps it.
    ''' </summary>
    Public Sub mjenjaj_opis_kanala()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim peo As New PromptEntityOptions(vbLf & "Oznacite objekt kanala :")
        Dim per As PromptEntityResult = ed.GetEntity(peo)
        If per.Status <> PromptStatus.OK Then Exit Sub
        Dim lejer As String
        Using tr As Transaction = db.TransactionManager.StartTransaction
            lejer = CType(tr.GetObject(per.ObjectId, OpenMode.ForRead), Entity).Layer
            tr.Commit()
        End Using
        If Left(lejer, 10) <> "ESS_KANAL_" Then Exit Sub
        ' Objects on the text layers ("_T_CIJEVI", ...) name no channel number this way.
        Dim broj_s As String = Right(lejer, lejer.Length - 10)
        If IsNumeric(broj_s) = False Then Exit Sub

        Dim naziv As String = "Kanal_" & broj_s
        Dim filList(1) As TypedValue
        filList(0) = New TypedValue(DxfCode.Start, "Circle,")
        filList(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & broj_s)
        Dim psr As PromptSelectionResult = ed.SelectAll(New SelectionFilter(filList))

        Dim ima_postavke As Boolean = psr.Status = PromptStatus.OK
        If ima_postavke Then
            Using tr As Transaction = db.TransactionManager.StartTransaction
                For Each id As ObjectId In psr.Value.GetObjectIds
                    naziv = procitaj_xdata(tr.GetObject(id, OpenMode.ForRead), "ESScad_KANAL_POSTAVKE_" & broj_s)(1)
                Next
                tr.Commit()
            End Using
        End If

        Dim novi_naziv As String = InputBox("Upisite opis kanala " & broj_s & " :", "ESScad", naziv)
        If novi_naziv = "" Then Exit Sub

        Using tr As Transaction = db.TransactionManager.StartTransaction
            If psr.Status = PromptStatus.OK Then
                For Each id As ObjectId In psr.Value.GetObjectIds
                    Dim krug As Entity = tr.GetObject(id, OpenMode.ForWrite)
                    upisi_podatak(krug, "ESScad_KANAL_POSTAVKE_" & broj_s, 1, novi_naziv)
                Next
            End If
            If ima_postavke = False Then krug_s_podacima(tr, "ESScad_KANAL_POSTAVKE_" & broj_s, {novi_naziv, "Mjesoviti", "0"})
            tr.Commit()
        End Using

        ispuni_listview_kanalima()
    End Sub

    ''' <summary>
    ''' Outside diameter of a pipe in mm for the earthworks report: a pipe sized by its inside
    ''' diameter (field 30 "ID") adds twice its wall thickness to the DN, one sized by the outside
    ''' diameter ("OD", or no mark, as the profile drawing takes it) keeps the DN.
    ''' </summary>
    Public Function korekcija_dn(ByVal promjer As String, ByVal materijal As String, ByVal debljina_stjenke As String, ByVal oznaka_promjera As String) As String
        If oznaka_promjera = "ID" Then Return (CDbl(promjer) + 2 * CDbl(debljina_stjenke)).ToString
        Return CDbl(promjer).ToString
    End Function

    ''' <summary>
    ''' Least trench width in m by the trench depth (HRN EN 1610, table 2): none below 1.00 m
    ''' (0), 0.80 m to 1.75 m, 0.90 m to 4.00 m, 1.00 m deeper.
    ''' </summary>
    Public Function sirina_iskopa_dubina_rova(ByVal dubina_rova As Double, ByVal vanjski_promjer As Double) As Double
        If dubina_rova < 1 Then Return 0
        If dubina_rova <= 1.75 Then Return 0.8
        If dubina_rova <= 4 Then Return 0.9
        Return 1
    End Function

    ''' <summary>
    ''' Least trench width in m by the pipe's outside diameter in mm (HRN EN 1610, table 1): OD +
    ''' 0.40 m up to 225 mm; above it OD + 0.50, 0.70, 0.85 or 1.00 m (up to 350, 700, 1200 mm,
    ''' larger) in a shored trench (razupiranje, deeper than min_razupiranja) or one whose walls
    ''' are steeper than 60 degrees (kut_beta), otherwise OD + 0.40 m.
    ''' </summary>
    Public Function sirina_iskopa_dn_cijevi(ByVal vanjski_promjer As Double, ByVal dubina_rova As Double) As Double
        Dim dodatak As Double = 0.4
        If vanjski_promjer > 225 And ((razupiranje = True And dubina_rova > min_razupiranja) Or kut_beta > 60) Then
            dodatak = 1
            If vanjski_promjer <= 1200 Then dodatak = 0.85
            If vanjski_promjer <= 700 Then dodatak = 0.7
            If vanjski_promjer <= 350 Then dodatak = 0.5
        End If
        Return Math.Round(vanjski_promjer * 0.001 + dodatak, 2)
    End Function

End Module
