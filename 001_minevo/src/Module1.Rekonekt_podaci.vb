Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Module Module1

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' RO, KANAL, REKONEKT

    ''' <summary>
    ''' Writes a new manhole: its block reference with the 31 fields as its record (ro_zamjeni,
    ''' on layer LEJER_GL_OBJEKTA at tocka1 turned by rotacija1), its place in the list of its
    ''' channel ("ESScad_KANAL" and the number), its chainage (field 8) and its chainage text
    ''' (crtaj_tekst_roa). From the insert dialog (INSERTIRANJE_ro = 1) the user drags it to its
    ''' place on the current layer; dropped on a pipe of a channel, the pipe is split there and
    ''' the manhole joins that channel between the two halves. Otherwise (a channel being drawn)
    ''' it is added at the end of the list of the channel of its layer ("ESS_KANAL_" and the
    ''' number), so the pipe that ends at it must be listed before.
    ''' </summary>
    Public Sub ro(ByVal G_PODATAK_0 As String, ByVal G_PODATAK_1 As String, ByVal G_PODATAK_2 As String, ByVal G_PODATAK_3 As String, ByVal G_PODATAK_4 As String, ByVal G_PODATAK_5 As String, ByVal G_PODATAK_6 As String, ByVal G_PODATAK_7 As String, ByVal G_PODATAK_8 As String, ByVal G_PODATAK_9 As String, ByVal G_PODATAK_10 As String, ByVal G_PODATAK_11 As String, ByVal G_PODATAK_12 As String, ByVal G_PODATAK_13 As String, ByVal G_PODATAK_14 As String, ByVal G_PODATAK_15 As String, ByVal G_PODATAK_16 As String, ByVal G_PODATAK_17 As String, ByVal G_PODATAK_18 As String, ByVal G_PODATAK_19 As String, ByVal G_PODATAK_20 As String, ByVal G_PODATAK_21 As String, ByVal G_PODATAK_22 As String, ByVal G_PODATAK_23 As String, ByVal G_PODATAK_24 As String, ByVal G_PODATAK_25 As String, ByVal G_PODATAK_26 As String, ByVal G_PODATAK_27 As String, ByVal G_PODATAK_28 As String, ByVal G_PODATAK_29 As String, ByVal G_PODATAK_30 As String)
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim br_m As Integer = 100
        If ESS_SIT = "m" Then br_m = 1

        If INSERTIRANJE_ro = 1 Then
            provjera_GL_lejera()
            LEJER_GL_OBJEKTA = strLejer
        End If
        ' ro_zamjeni writes the record under G_PODATAK_0, so that name is registered first.
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            registriraj_aplikaciju(tr, G_PODATAK_0)
            tr.Commit()
        End Using
        ro_zamjeni(tocka1, rotacija1, G_PODATAK_1, G_PODATAK_0, G_PODATAK_1, G_PODATAK_2, G_PODATAK_3, G_PODATAK_4, G_PODATAK_5, G_PODATAK_6, G_PODATAK_7, G_PODATAK_8, G_PODATAK_9, G_PODATAK_10, G_PODATAK_11, G_PODATAK_12, G_PODATAK_13, G_PODATAK_14, G_PODATAK_15, G_PODATAK_16, G_PODATAK_17, G_PODATAK_18, G_PODATAK_19, G_PODATAK_20, G_PODATAK_21, G_PODATAK_22, G_PODATAK_23, G_PODATAK_24, G_PODATAK_25, G_PODATAK_26, G_PODATAK_27, G_PODATAK_28, G_PODATAK_29, G_PODATAK_30)
        Dim id_okna As ObjectId = Module2.nadi_objekt_kanala(G_PODATAK_1)
        If id_okna = ObjectId.Null Then Exit Sub

        Dim kanal As String = ""
        Dim lejer_okna As String
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim okno As BlockReference = tr.GetObject(id_okna, OpenMode.ForWrite)
            Dim id_cijevi As ObjectId = ObjectId.Null
            If INSERTIRANJE_ro = 1 Then
                ' Cancelling the drag leaves no manhole behind.
                If doc.Editor.Drag(New insertBlock(okno)).Status <> PromptStatus.OK Then
                    okno.Erase()
                    tr.Commit()
                    Exit Sub
                End If
                tocka1 = okno.Position
                ' A pipe of a channel passing under the point, not at one of its ends.
                For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "LINE"), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"))
                    Dim linija As Line = tr.GetObject(id, OpenMode.ForRead)
                    If Module2.procitaj_xdata(linija, "ESScad")(2) = "CIJEV" And Left(linija.Layer, 10) = "ESS_KANAL_" Then
                        Dim d1 As Double = Math.Sqrt((tocka1.X - linija.StartPoint.X) ^ 2 + (tocka1.Y - linija.StartPoint.Y) ^ 2)
                        Dim d2 As Double = Math.Sqrt((linija.EndPoint.X - tocka1.X) ^ 2 + (linija.EndPoint.Y - tocka1.Y) ^ 2)
                        Dim d As Double = Math.Sqrt((linija.EndPoint.X - linija.StartPoint.X) ^ 2 + (linija.EndPoint.Y - linija.StartPoint.Y) ^ 2)
                        If d1 > 0.06 * br_m And d2 > 0.06 * br_m And d1 + d2 - d < 0.06 * br_m Then
                            id_cijevi = id
                            Exit For
                        End If
                    End If
                Next
            End If

            If id_cijevi <> ObjectId.Null Then
                ' A pipe runs from the later manhole back to the earlier one. The pipe now starts
                ' at the manhole; a new pipe with the same record and a new id runs from the old
                ' start to the manhole. The list gets "manhole;new pipe" after the old pipe.
                Dim cijev As Line = tr.GetObject(id_cijevi, OpenMode.ForWrite)
                Dim podatak_cijevi() As String = Module2.procitaj_xdata(cijev, "ESScad")
                kanal = Mid(cijev.Layer, 11)
                okno.Layer = cijev.Layer
                Dim kraj As Point3d = cijev.StartPoint
                cijev.StartPoint = New Point3d(tocka1.X, tocka1.Y, 0)

                Dim oib_nove As String = "C" & Timedate()
                registriraj_aplikaciju(tr, oib_nove)
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim nova_cijev As New Line(kraj, New Point3d(tocka1.X, tocka1.Y, 0))
                nova_cijev.SetDatabaseDefaults(db)
                nova_cijev.Layer = cijev.Layer
                ms.AppendEntity(nova_cijev)
                tr.AddNewlyCreatedDBObject(nova_cijev, True)
                nova_cijev.XData = cijev.GetXDataForApplication("ESScad")
                Module2.upisi_podatak(nova_cijev, "ESScad", 1, oib_nove)
                nova_cijev.XData = New ResultBuffer(New TypedValue(1001, oib_nove), New TypedValue(1000, oib_nove))

                Dim lista As New List(Of String)
                For Each oib As String In oibovi_postojeceg_kanala(cijev.Layer).Split(";"c)
                    lista.Add(oib)
                    If oib = podatak_cijevi(1) Then
                        lista.Add(G_PODATAK_1)
                        lista.Add(oib_nove)
                    End If
                Next
                promjeni_podatke_u_krugu_rekonekt(kanal, String.Join(";", lista))

                If brisi_tekst_cijevi_rekonekt(cijev.Layer, podatak_cijevi(1)) Then
                    crtaj_tekst_cijevi_rekonekt(cijev.Layer, podatak_cijevi(1), podatak_cijevi(5), podatak_cijevi(9), cijev.StartPoint, cijev.EndPoint, podatak_cijevi(8))
                    crtaj_tekst_cijevi_rekonekt(cijev.Layer, oib_nove, podatak_cijevi(5), podatak_cijevi(9), nova_cijev.StartPoint, nova_cijev.EndPoint, podatak_cijevi(8))
                End If
            ElseIf INSERTIRANJE_ro <> 1 And Left(okno.Layer, 10) = "ESS_KANAL_" Then
                kanal = Mid(okno.Layer, 11)
                Dim lista As String = crtanje_uzduznog_module.VRATI_SUMU_OIBOVA(kanal)
                If lista = "0;0;0" Then
                    Module2.krug_s_podacima(tr, "ESScad_KANAL" & kanal, {G_PODATAK_1})
                ElseIf lista = "" Then
                    promjeni_podatke_u_krugu_rekonekt(kanal, G_PODATAK_1)
                Else
                    promjeni_podatke_u_krugu_rekonekt(kanal, lista & ";" & G_PODATAK_1)
                End If
            End If

            If kanal <> "" And G_PODATAK_22 = "#" Then Module2.upisi_podatak(okno, "ESScad", 22, kanal)
            lejer_okna = okno.Layer
            tr.Commit()
        End Using

        If kanal <> "" Then
            Dim lista() As String = oibovi_postojeceg_kanala("ESS_KANAL_" & kanal).Split(";"c)
            mjenjaj_podatke_stacionaze_i_tro_desnim_oibovima("0", String.Join(";", lista, 1, lista.Length - 1), kanal, kanal)
        End If
        Dim pozicija As Point3d
        Dim podatak() As String = Module2.procitaj_xdata_objekta(G_PODATAK_1, pozicija)
        crtaj_tekst_roa(G_PODATAK_1, G_PODATAK_5, podatak(8), lejer_okna, G_PODATAK_18, pozicija)
    End Sub

    ''' <summary>
    ''' ESSmicanje: the user picks a manhole and drags it (AU_DrawJig, which previews it with
    ''' lines to the far ends of its pipes) to vrati_tocku_move. The pipe ends on it follow and
    ''' get new labels where they had some, its chainage text and KT/KN label move with it, and
    ''' the chainages of its channels are counted again.
    ''' </summary>
    Public Sub micanje_objekta()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim br_m As Integer = 100
        If ESS_SIT = "m" Then br_m = 1

        Dim peo As New PromptEntityOptions(vbLf & "Oznacite revizijsko okno:")
        peo.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
        peo.AddAllowedClass(GetType(BlockReference), True)
        Dim per As PromptEntityResult = doc.Editor.GetEntity(peo)
        If per.Status <> PromptStatus.OK Then Exit Sub

        Dim podatak() As String
        Dim cijevi_okna As New List(Of ObjectId)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim okno As BlockReference = tr.GetObject(per.ObjectId, OpenMode.ForRead)
            podatak = Module2.procitaj_xdata(okno, "ESScad")
            If podatak Is Nothing OrElse podatak(2) <> "REVIZIJSKO OKNO" Then
                tr.Commit()
                Exit Sub
            End If
            move_id = okno.ObjectId
            tocka1_move = okno.Position
            rotacija1_move = okno.Rotation
            podatak2_move = podatak(2)
            podatak17_move = podatak(17)
            podatak11_move = podatak(11)
            podatak12_move = podatak(12)
            ' "x;y" of the far end of every pipe with an end on the manhole, joined by "/".
            VARIJABLA_MOVE = ""
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "LINE"), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"))
                Dim cijev As Line = tr.GetObject(id, OpenMode.ForRead)
                If Module2.procitaj_xdata(cijev, "ESScad")(2) <> "CIJEV" Then Continue For
                Dim drugi_kraj As Point3d
                If kraj_na_oknu(cijev.StartPoint, tocka1_move, br_m) Then
                    drugi_kraj = cijev.EndPoint
                ElseIf kraj_na_oknu(cijev.EndPoint, tocka1_move, br_m) Then
                    drugi_kraj = cijev.StartPoint
                Else
                    Continue For
                End If
                If VARIJABLA_MOVE <> "" Then VARIJABLA_MOVE = VARIJABLA_MOVE & "/"
                VARIJABLA_MOVE = VARIJABLA_MOVE & drugi_kraj.X & ";" & drugi_kraj.Y
                cijevi_okna.Add(id)
            Next
            tr.Commit()
        End Using

        Dim jig As New AU_DrawJig
        If jig.StartJig().Status <> PromptStatus.OK Then Exit Sub
        Dim nova_tocka As New Point3d(vrati_tocku_move.X, vrati_tocku_move.Y, tocka1_move.Z)
        Dim pomak As Matrix3d = Matrix3d.Displacement(tocka1_move.GetVectorTo(nova_tocka))

        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim okno As BlockReference = tr.GetObject(move_id, OpenMode.ForWrite)
            okno.Position = nova_tocka
            For Each id As ObjectId In cijevi_okna
                Dim cijev As Line = tr.GetObject(id, OpenMode.ForWrite)
                Dim podatak_cijevi() As String = Module2.procitaj_xdata(cijev, "ESScad")
                If kraj_na_oknu(cijev.StartPoint, tocka1_move, br_m) Then cijev.StartPoint = New Point3d(nova_tocka.X, nova_tocka.Y, 0)
                If kraj_na_oknu(cijev.EndPoint, tocka1_move, br_m) Then cijev.EndPoint = New Point3d(nova_tocka.X, nova_tocka.Y, 0)
                If brisi_tekst_cijevi_rekonekt(cijev.Layer, podatak_cijevi(1)) Then
                    crtaj_tekst_cijevi_rekonekt(cijev.Layer, podatak_cijevi(1), podatak_cijevi(5), podatak_cijevi(9), cijev.StartPoint, cijev.EndPoint, podatak_cijevi(8))
                End If
            Next
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.BlockName, "ESSOroT_" & podatak(1) & podatak(18)))
                CType(tr.GetObject(id, OpenMode.ForWrite), Entity).TransformBy(pomak)
            Next
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), New TypedValue(DxfCode.LayerName, okno.Layer & "_T_RO1"))
                Dim ent As Entity = tr.GetObject(id, OpenMode.ForWrite)
                If Module2.procitaj_xdata(ent, "ESScad")(1) = podatak(1) Then ent.TransformBy(pomak)
            Next
            tr.Commit()
        End Using

        If podatak(22) = "#" Then Exit Sub
        For Each kanal As String In podatak(22).Split(";"c)
            Dim lista() As String = oibovi_postojeceg_kanala("ESS_KANAL_" & kanal).Split(";"c)
            If lista.Length > 1 Then mjenjaj_podatke_stacionaze_i_tro_desnim_oibovima("0", String.Join(";", lista, 1, lista.Length - 1), kanal, kanal)
        Next
    End Sub

    ''' <summary>
    ''' Counts the chainage along the objects oibovi (a part of a channel list, from a pipe on)
    ''' from stacionaza: each pipe adds its plan length in metres, each manhole gets the sum in
    ''' field 8 and in its chainage text (promjena_TEKST_RO). When the objects pass from channel
    ''' broj_s_stari to broj_s, the pipes' field 22 and the manholes' entry in field 22 follow,
    ''' and the manholes' and pipes' texts go to the layers of channel broj_s.
    ''' </summary>
    Public Sub mjenjaj_podatke_stacionaze_i_tro_desnim_oibovima(ByVal stacionaza As String, ByVal oibovi As String, ByVal broj_s As String, ByVal broj_s_stari As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim br_m As Integer = 100
        If ESS_SIT = "m" Then br_m = 1
        Dim s As Double = Module2.tekst_u_broj(stacionaza)

        For Each oib As String In oibovi.Split(";"c)
            Dim id As ObjectId = Module2.nadi_objekt_kanala(oib)
            If id = ObjectId.Null Then Continue For
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim ent As Entity = tr.GetObject(id, OpenMode.ForWrite)
                Dim podatak() As String = Module2.procitaj_xdata(ent, "ESScad")
                If TypeOf ent Is Line Then
                    Dim cijev As Line = ent
                    s = s + Math.Round(Math.Sqrt((cijev.EndPoint.X - cijev.StartPoint.X) ^ 2 + (cijev.EndPoint.Y - cijev.StartPoint.Y) ^ 2) / br_m, 2)
                    If broj_s <> broj_s_stari Then
                        Module2.upisi_podatak(ent, "ESScad", 22, broj_s)
                        mjenjaj_lejer_tekst_ro1_rekonekt(oib, broj_s_stari, broj_s, "_T_CIJEVI")
                    End If
                Else
                    Module2.upisi_podatak(ent, "ESScad", 8, s.ToString)
                    If broj_s <> broj_s_stari Then
                        Dim kanali() As String = podatak(22).Split(";"c)
                        For i = 0 To UBound(kanali)
                            If kanali(i) = broj_s_stari Then kanali(i) = broj_s
                        Next
                        Module2.upisi_podatak(ent, "ESScad", 22, String.Join(";", kanali))
                        mjenjaj_TEKST_RO_lejer("ESS_KANAL_" & broj_s_stari, oib, podatak(18), broj_s)
                        promjena_TEKST_RO_ime_RO_A_lejer("ESS_KANAL_" & broj_s_stari, oib, podatak(18), broj_s)
                        mjenjaj_lejer_tekst_ro1_rekonekt(oib, broj_s_stari, broj_s)
                    End If
                    crtanje_uzduznog_module.promjena_TEKST_RO("ESS_KANAL_" & broj_s, oib, podatak(18), tekst_stacionaze(s))
                End If
                tr.Commit()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' The ';' list of object ids (manholes R…, pipes C…) of the channel of layer lejer
    ''' ("ESS_KANAL_" and the number), in channel order; "" when the channel has no list.
    ''' </summary>
    Public Function oibovi_postojeceg_kanala(ByVal lejer As String) As String
        Dim oibovi As String = crtanje_uzduznog_module.VRATI_SUMU_OIBOVA(Mid(lejer, 11))
        If oibovi = "0;0;0" Then Return ""
        Return oibovi
    End Function

    ''' <summary>
    ''' "1" when channel broj_s is rotated (field 3 of its settings circle
    ''' "ESScad_KANAL_POSTAVKE_" and the number), otherwise "0".
    ''' </summary>
    Public Function UTVRDIVANJE_FLIP_KANALA(ByVal broj_s As String) As String
        Dim zakrenut As String = "0"
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "Circle,"), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & broj_s))
                zakrenut = Module2.procitaj_xdata(tr.GetObject(id, OpenMode.ForRead), "ESScad_KANAL_POSTAVKE_" & broj_s)(3)
            Next
            tr.Commit()
        End Using
        Return zakrenut
    End Function

    ''' <summary>
    ''' Takes the next free channel number (after the highest channel layer "ESS_KANAL_n") and
    ''' makes its records: its list circle ("ESScad_KANAL" and the number, empty) and its entry
    ''' in the palette's channel circles ("ESScad_KANAL").
    ''' </summary>
    Public Function nadi_broj_s2_i_napravi_krug_za_njega() As String
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim najveci As Integer = 0
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForRead)
            For Each id As ObjectId In lt
                Dim ltr As LayerTableRecord = tr.GetObject(id, OpenMode.ForRead)
                If Left(ltr.Name, 10) = "ESS_KANAL_" AndAlso IsNumeric(Mid(ltr.Name, 11)) Then
                    If CInt(Mid(ltr.Name, 11)) > najveci Then najveci = CInt(Mid(ltr.Name, 11))
                End If
            Next
            Dim broj_s2 As String = (najveci + 1).ToString
            Module2.krug_s_podacima(tr, "ESScad_KANAL" & broj_s2, {""})
            Module2.krug_s_podacima(tr, "ESScad_KANAL", {broj_s2})
            tr.Commit()
            Return broj_s2
        End Using
    End Function

    ''' <summary>
    ''' Makes layer ime_l coloured by its channel number broj_s, as kreiraj_lejer1 does with
    ''' ESS_BROJ_KANALA_K.
    ''' </summary>
    Public Function kreiraj_lejer_rekonekt(ByVal ime_l As String, ByVal broj_s As String)
        ESS_BROJ_KANALA_K = broj_s
        Return kreiraj_lejer1(ime_l)
    End Function

    ''' <summary>
    ''' Takes channel broj_s out of manhole oib's channel list (field 22) and the inflow list
    ''' that runs parallel to it (field 23), when other channels stay in it.
    ''' </summary>
    Public Sub promjeni_podatke_ro_rekonekt(ByVal oib As String, ByVal broj_s As String)
        Dim id As ObjectId = Module2.nadi_objekt_kanala(oib)
        If id = ObjectId.Null Then Exit Sub
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Dim okno As Entity = tr.GetObject(id, OpenMode.ForWrite)
            Dim podatak() As String = Module2.procitaj_xdata(okno, "ESScad")
            Dim kanali() As String = podatak(22).Split(";"c)
            Dim kote() As String = podatak(23).Split(";"c)
            Dim novi_kanali As New List(Of String)
            Dim nove_kote As New List(Of String)
            For i = 0 To UBound(kanali)
                If kanali(i) <> broj_s Then
                    novi_kanali.Add(kanali(i))
                    nove_kote.Add(kote(Math.Min(i, UBound(kote))))
                End If
            Next
            If novi_kanali.Count > 0 Then
                Module2.upisi_podatak(okno, "ESScad", 22, String.Join(";", novi_kanali))
                Module2.upisi_podatak(okno, "ESScad", 23, String.Join(";", nove_kote))
            End If
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Adds channel broj_s to manhole oib's channel list (field 22), with its outflow level
    ''' (field 9) as the inflow level of that channel in field 23.
    ''' </summary>
    Public Sub promjeni_podatke_ro_rekonekt_1(ByVal oib As String, ByVal broj_s As String)
        Dim id As ObjectId = Module2.nadi_objekt_kanala(oib)
        If id = ObjectId.Null Then Exit Sub
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Dim okno As Entity = tr.GetObject(id, OpenMode.ForWrite)
            Dim podatak() As String = Module2.procitaj_xdata(okno, "ESScad")
            If podatak(22) = "#" Then
                Module2.upisi_podatak(okno, "ESScad", 22, broj_s)
                Module2.upisi_podatak(okno, "ESScad", 23, podatak(9))
            ElseIf Array.IndexOf(podatak(22).Split(";"c), broj_s) < 0 Then
                Module2.upisi_podatak(okno, "ESScad", 22, podatak(22) & ";" & broj_s)
                Module2.upisi_podatak(okno, "ESScad", 23, podatak(23) & ";" & podatak(9))
            End If
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' A channel left with fewer than three objects no longer branches from manhole oib: the
    ''' channel broj_s leaves its channel list (field 22, with field 23), and a manhole left in a
    ''' single channel loses the branch ("RACVA") kind of field 30.
    ''' </summary>
    Public Sub provjera_podatka_22_i_brisanje_raz_opcije(ByVal oib As String, ByVal broj_s As String)
        promjeni_podatke_ro_rekonekt(oib, broj_s)
        Dim id As ObjectId = Module2.nadi_objekt_kanala(oib)
        If id = ObjectId.Null Then Exit Sub
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Dim okno As Entity = tr.GetObject(id, OpenMode.ForWrite)
            Dim podatak() As String = Module2.procitaj_xdata(okno, "ESScad")
            If InStr(1, podatak(22), ";") = 0 And Left(podatak(30), 5) = "RACVA" Then Module2.upisi_podatak(okno, "ESScad", 30, "0")
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Erases pipe oib's labels ("TEKST CIJEVI") from layer lejer &amp; "_T_CIJEVI"; True when it
    ''' had some.
    ''' </summary>
    Public Function brisi_tekst_cijevi_rekonekt(ByVal lejer As String, ByVal oib As String) As Boolean
        Dim obrisano As Boolean = False
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), New TypedValue(DxfCode.LayerName, lejer & "_T_CIJEVI"))
                Dim ent As Entity = tr.GetObject(id, OpenMode.ForWrite)
                Dim podatak() As String = Module2.procitaj_xdata(ent, "ESScad")
                If podatak(1) = oib And podatak(2) = "TEKST CIJEVI" Then
                    ent.Erase()
                    obrisano = True
                End If
            Next
            tr.Commit()
        End Using
        Return obrisano
    End Function

    ''' <summary>
    ''' Draws pipe oib's labels between tocka_p and tocka_k on layer lejer &amp; "_T_CIJEVI", as
    ''' brisanje_okna redraws them: "L=…m" and the slope "pad%" with its arrow on one side, "DN…"
    ''' on the other, read the right way up. jedinica "m" draws in metres, anything else in
    ''' centimetres. A pipe shorter than ESS_N_DULJINA gets none.
    ''' </summary>
    Public Sub crtaj_tekst_cijevi_rekonekt(ByVal lejer As String, ByVal oib As String, ByVal dn As String, ByVal jedinica As String, ByVal tocka_p As Point3d, ByVal tocka_k As Point3d, ByVal pad As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim br_m As Integer = 100
        If jedinica = "m" Then br_m = 1
        Dim duljina As Double = Math.Round(Math.Sqrt((tocka_k.X - tocka_p.X) ^ 2 + (tocka_k.Y - tocka_p.Y) ^ 2), 2)
        If Math.Round(duljina / br_m, 2) < ESS_N_DULJINA Then Exit Sub
        kreiraj_lejer(lejer & "_T_CIJEVI")

        Dim kut As Double = New Point2d(tocka_p.X, tocka_p.Y).GetVectorTo(New Point2d(tocka_k.X, tocka_k.Y)).Angle
        Dim sredina As Point3d = PolarPoint(tocka_p, kut, duljina / 2)
        ' Pipes drawn rightwards keep the length and slope on their left; the others have every
        ' offset mirrored and the texts turned by half a turn.
        Dim strana As Integer = -1
        Dim okret As Double = kut - 3.14159265
        If kut >= 0 And kut < 1.57227001136936 Or kut >= 4.71313976837912 And kut < 6.29 Then
            strana = 1
            okret = kut
        End If
        Dim v As Double = ESS_V_TEKSTA * br_m
        Dim tocka_pad As Point3d = PolarPoint(sredina, strana * 1.57079633 + kut, 0.08 * v + 0.3 * v)
        Dim tocka_lin1 As Point3d = PolarPoint(tocka_pad, 3.1415926535898 + kut, 0.55 * v)
        Dim tocka_lin2 As Point3d = PolarPoint(tocka_lin1, kut, 1.05 * v)
        Dim tocka_lin3 As Point3d = PolarPoint(tocka_lin2, kut + strana * (0.785398163 + 1.57079633), 0.15 * v)

        Using tr As Transaction = db.TransactionManager.StartTransaction()
            registriraj_aplikaciju(tr, "ESScad")
            registriraj_aplikaciju(tr, oib)
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            dodaj_oznaku_cijevi(tr, ms, tekst_cijevi("L=" & Format(CDec(Math.Round(duljina / br_m, 2)), "0.00") & "m", PolarPoint(sredina, strana * 1.57079633 + kut, 0.08 * v), okret, 0.18 * v, TextVerticalMode.TextBottom), lejer, oib, "DULJINA")
            dodaj_oznaku_cijevi(tr, ms, tekst_cijevi("DN" & dn, PolarPoint(sredina, -strana * 1.57079633 + kut, 0.12 * v), okret, 0.18 * v, TextVerticalMode.TextTop), lejer, oib, "DN")
            dodaj_oznaku_cijevi(tr, ms, New Line(tocka_lin1, tocka_lin2), lejer, oib, "LIN1")
            dodaj_oznaku_cijevi(tr, ms, New Line(tocka_lin2, tocka_lin3), lejer, oib, "LIN2")
            dodaj_oznaku_cijevi(tr, ms, tekst_cijevi(pad & "%", tocka_pad, okret, 0.15 * v, TextVerticalMode.TextBottom), lejer, oib, "PAD")
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Writes the slope pad (field 8) of pipe oib lying on layer lejer.
    ''' </summary>
    Public Sub promjeni_podatke_CIJEVI(ByVal oib As String, ByVal pad As Double, ByVal lejer As String)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "LINE"), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), New TypedValue(DxfCode.LayerName, lejer))
                Dim cijev As Entity = tr.GetObject(id, OpenMode.ForWrite)
                Dim podatak() As String = Module2.procitaj_xdata(cijev, "ESScad")
                If podatak(1) = oib And podatak(2) = "CIJEV" Then Module2.upisi_podatak(cijev, "ESScad", 8, pad.ToString)
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Same as promjeni_podatke_CIJEVI for the pipe already found (object_id); a null id changes
    ''' nothing.
    ''' </summary>
    Public Sub promjeni_podatke_CIJEVI_object_ID(ByVal oib As String, ByVal pad As Double, ByVal lejer As String, ByVal object_id As ObjectId)
        If object_id = ObjectId.Null Then Exit Sub
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Dim cijev As Entity = tr.GetObject(object_id, OpenMode.ForWrite)
            If Module2.procitaj_xdata(cijev, "ESScad") IsNot Nothing Then Module2.upisi_podatak(cijev, "ESScad", 8, pad.ToString)
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Writes slope pad into the "%" label (kind "PAD") of pipe oib on layer lejer_t.
    ''' </summary>
    Public Sub promjeni_podatke_tekst_CIJEVI(ByVal oib As String, ByVal pad As Double, ByVal lejer_t As String)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "TEXT"), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), New TypedValue(DxfCode.LayerName, lejer_t))
                Dim tekst As DBText = tr.GetObject(id, OpenMode.ForWrite)
                Dim podatak() As String = Module2.procitaj_xdata(tekst, "ESScad")
                If podatak(1) = oib And podatak(2) = "TEKST CIJEVI" And podatak(3) = "PAD" Then tekst.TextString = pad.ToString & "%"
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Same as promjeni_podatke_tekst_CIJEVI for the label already found (object_id, from
    ''' LISTA_PAD_OB_ID); a null id changes nothing.
    ''' </summary>
    Public Sub promjeni_podatke_tekst_CIJEVI_OBJECT_ID(ByVal oib As String, ByVal pad As Double, ByVal lejer_t As String, ByVal object_id As ObjectId)
        If object_id = ObjectId.Null Then Exit Sub
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            CType(tr.GetObject(object_id, OpenMode.ForWrite), DBText).TextString = pad.ToString & "%"
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Writes level kota of kind vrsta into manhole oib's record: KT field 7, KN field 9, KD
    ''' field 24, KU field 23 (the entry of the channel of profile layer lejer when field 23 is a
    ''' list parallel to the channels of field 22). pozicija, the marker's height in the profile,
    ''' is not stored.
    ''' </summary>
    Public Sub promjeni_podatke_ro(ByVal oib As String, ByVal pozicija As String, ByVal kota As String, ByVal vrsta As String, ByVal lejer As String)
        Dim id As ObjectId = Module2.nadi_objekt_kanala(oib)
        If id = ObjectId.Null Then Exit Sub
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            upisi_kotu_okna(tr.GetObject(id, OpenMode.ForWrite), kota, vrsta, lejer)
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Same as promjeni_podatke_ro for the manhole at place broj_u_listi of the channel list,
    ''' found by stavi_u_listu_okna; a place without a manhole changes nothing.
    ''' </summary>
    Public Sub promjeni_podatke_ro_object_id(ByVal oib As String, ByVal pozicija As String, ByVal kota As String, ByVal vrsta As String, ByVal lejer As String, ByVal broj_u_listi As Integer)
        If LISTA_okna_ID(broj_u_listi) = ObjectId.Null Then Exit Sub
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            upisi_kotu_okna(tr.GetObject(LISTA_okna_ID(broj_u_listi), OpenMode.ForWrite), kota, vrsta, lejer)
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Fills LISTA_kt_ID, LISTA_ku_ID, LISTA_ki_ID and LISTA_kd_ID, one place per entry of the
    ''' channel list lista, with the level markers (KT, KU, KN, KD) of profile layer lejer that
    ''' belong to that entry; ObjectId.Null where there is none.
    ''' </summary>
    Public Sub napuni_listu_sa_kotama_object_id(ByVal lista As String, ByVal lejer As String)
        Dim oibovi() As String = pripremi_listu(lista, LISTA_kt_ID)
        pripremi_listu(lista, LISTA_ku_ID)
        pripremi_listu(lista, LISTA_ki_ID)
        pripremi_listu(lista, LISTA_kd_ID)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "INSERT"), New TypedValue(DxfCode.ExtendedDataRegAppName, lejer & "_P"), New TypedValue(DxfCode.LayerName, lejer))
                Dim podatak() As String = Module2.procitaj_xdata(tr.GetObject(id, OpenMode.ForRead), lejer & "_P")
                Dim i As Integer = Array.IndexOf(oibovi, podatak(1))
                If i < 0 Then Continue For
                If podatak(2) = "KT" Then LISTA_kt_ID(i) = id
                If podatak(2) = "KU" Then LISTA_ku_ID(i) = id
                If podatak(2) = "KN" Then LISTA_ki_ID(i) = id
                If podatak(2) = "KD" Then LISTA_kd_ID(i) = id
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Fills LISTA_okna_ID, one place per entry of the channel list lista, with that entry's
    ''' manhole; ObjectId.Null for pipes.
    ''' </summary>
    Public Sub stavi_u_listu_okna(ByVal lista As String, ByVal lejer As String)
        Dim oibovi() As String = pripremi_listu(lista, LISTA_okna_ID)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "INSERT"), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"))
                Dim podatak() As String = Module2.procitaj_xdata(tr.GetObject(id, OpenMode.ForRead), "ESScad")
                Dim i As Integer = Array.IndexOf(oibovi, podatak(1))
                If i >= 0 And podatak(2) = "REVIZIJSKO OKNO" Then LISTA_okna_ID(i) = id
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Fills LISTA_tekst_ro_KT_ID and LISTA_tekst_ro_KN_ID, one place per entry of the channel
    ''' list lista, with that manhole's "KT=" and "KN=" label texts ("TEKST RO1 TEKST1" and
    ''' "TEKST RO1 TEKST2"); ObjectId.Null where there is none.
    ''' </summary>
    Public Sub stavi_u_listu_TEKST_RO1(ByVal lista As String, ByVal lejer As String)
        Dim oibovi() As String = pripremi_listu(lista, LISTA_tekst_ro_KT_ID)
        pripremi_listu(lista, LISTA_tekst_ro_KN_ID)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "TEXT"), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"))
                Dim podatak() As String = Module2.procitaj_xdata(tr.GetObject(id, OpenMode.ForRead), "ESScad")
                Dim i As Integer = Array.IndexOf(oibovi, podatak(1))
                If i < 0 Then Continue For
                If podatak(2) = "TEKST RO1 TEKST1" Then LISTA_tekst_ro_KT_ID(i) = id
                If podatak(2) = "TEKST RO1 TEKST2" Then LISTA_tekst_ro_KN_ID(i) = id
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Fills LISTA_PAD_OB_ID, one place per entry of the channel list lista, with that pipe's
    ''' slope label (kind "PAD") on layer lejer &amp; "_T_CIJEVI"; ObjectId.Null where there is
    ''' none.
    ''' </summary>
    Public Sub PAD_CIJEVI_STAVI_U_LISTU_OBJECT_ID(ByVal lista As String, ByVal lejer As String)
        Dim oibovi() As String = pripremi_listu(lista, LISTA_PAD_OB_ID)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "TEXT"), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), New TypedValue(DxfCode.LayerName, lejer & "_T_CIJEVI"))
                Dim podatak() As String = Module2.procitaj_xdata(tr.GetObject(id, OpenMode.ForRead), "ESScad")
                Dim i As Integer = Array.IndexOf(oibovi, podatak(1))
                If i >= 0 And podatak(2) = "TEKST CIJEVI" And podatak(3) = "PAD" Then LISTA_PAD_OB_ID(i) = id
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Writes KT into manhole oib's "KT=" label (layer lejer &amp; "_T_RO1").
    ''' </summary>
    Public Sub promjeni_vrijednost_TEKST_RO1_KT(ByVal oib As String, ByVal lejer As String, ByVal kota As String)
        promjeni_tekst_ro1(oib, lejer, "TEKST RO1 TEKST1", "KT=" & Format(Module2.tekst_u_broj(kota), "0.00"))
    End Sub

    ''' <summary>
    ''' Writes KN into manhole oib's "KN=" label (layer lejer &amp; "_T_RO1").
    ''' </summary>
    Public Sub promjeni_vrijednost_TEKST_RO1_KN(ByVal oib As String, ByVal lejer As String, ByVal kota As String)
        promjeni_tekst_ro1(oib, lejer, "TEKST RO1 TEKST2", "KN=" & Format(Module2.tekst_u_broj(kota), "0.00"))
    End Sub

    ''' <summary>
    ''' Writes the manhole's name ime into its chainage marker: the "IME" text of block
    ''' "ESSOroT_" &amp; oib &amp; jedinica.
    ''' </summary>
    Public Sub promjena_TEKST_RO_ime_RO_A(ByVal lejer As String, ByVal oib As String, ByVal jedinica As String, ByVal ime As String)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each ent As Entity In dijelovi_teksta_ro(tr, oib, jedinica, "IME")
                CType(ent, DBText).TextString = ime
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Moves the name text ("IME") of manhole oib's chainage marker to the layer of channel
    ''' broj_s.
    ''' </summary>
    Public Sub promjena_TEKST_RO_ime_RO_A_lejer(ByVal lejer As String, ByVal oib As String, ByVal jedinica As String, ByVal broj_s As String)
        kreiraj_lejer("ESS_KANAL_" & broj_s)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each ent As Entity In dijelovi_teksta_ro(tr, oib, jedinica, "IME")
                ent.Layer = "ESS_KANAL_" & broj_s
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Moves manhole oib's chainage marker (block "ESSOroT_" &amp; oib &amp; jedinica) from
    ''' lejer &amp; "_T_RO" to the "_T_RO" layer of channel broj_s, with its parts on that layer.
    ''' </summary>
    Public Sub mjenjaj_TEKST_RO_lejer(ByVal lejer As String, ByVal oib As String, ByVal jedinica As String, ByVal broj_s As String)
        Dim novi_lejer As String = "ESS_KANAL_" & broj_s & "_T_RO"
        kreiraj_lejer(novi_lejer)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each ent As Entity In dijelovi_teksta_ro(tr, oib, jedinica, "")
                If ent.Layer = lejer & "_T_RO" Then ent.Layer = novi_lejer
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Moves manhole oib's KT/KN label ("TEKST RO1 …") from channel broj_s_stari's "_T_RO1"
    ''' layer to channel broj_s's; with nastavak "_T_CIJEVI", pipe oib's labels.
    ''' </summary>
    Public Sub mjenjaj_lejer_tekst_ro1_rekonekt(ByVal oib As String, ByVal broj_s_stari As String, ByVal broj_s As String, Optional ByVal nastavak As String = "_T_RO1")
        kreiraj_lejer("ESS_KANAL_" & broj_s & nastavak)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), New TypedValue(DxfCode.LayerName, "ESS_KANAL_" & broj_s_stari & nastavak))
                Dim ent As Entity = tr.GetObject(id, OpenMode.ForWrite)
                If Module2.procitaj_xdata(ent, "ESScad")(1) = oib Then ent.Layer = "ESS_KANAL_" & broj_s & nastavak
            Next
            tr.Commit()
        End Using
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' pomocne

    Friend Function selektiraj_sve(ByVal ParamArray filtar() As TypedValue) As ObjectId()
        Dim rez As PromptSelectionResult = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(New SelectionFilter(filtar))
        If rez.Status <> PromptStatus.OK Then Return New ObjectId() {}
        Return rez.Value.GetObjectIds()
    End Function

    ''' <summary>
    ''' A jig's Sampler for a point: the point given at prompt poruka becomes BasePt and tocka;
    ''' one less than 0.01 from BasePt is no change.
    ''' </summary>
    Friend Function tocka_jiga(ByVal prompts As JigPrompts, ByVal poruka As String, ByRef BasePt As Point3d, ByRef tocka As Point3d) As SamplerStatus
        Dim res As PromptPointResult = prompts.AcquirePoint(New JigPromptPointOptions(poruka))
        If res.Value.IsEqualTo(BasePt, New Tolerance(0.01, 0.01)) Then Return SamplerStatus.NoChange
        BasePt = res.Value
        tocka = BasePt
        Return SamplerStatus.OK
    End Function

    Friend Sub registriraj_aplikaciju(ByVal tr As Transaction, ByVal ime As String)
        Dim rat As RegAppTable = tr.GetObject(Application.DocumentManager.MdiActiveDocument.Database.RegAppTableId, OpenMode.ForRead)
        If Not rat.Has(ime) Then
            rat.UpgradeOpen()
            Dim ratr As New RegAppTableRecord
            ratr.Name = ime
            rat.Add(ratr)
            tr.AddNewlyCreatedDBObject(ratr, True)
        End If
    End Sub

    ''' <summary>
    ''' Empties lista_id and gives it one ObjectId.Null per entry of the channel list; returns
    ''' the entries.
    ''' </summary>
    Private Function pripremi_listu(ByVal lista As String, ByVal lista_id As List(Of ObjectId)) As String()
        Dim oibovi() As String = lista.Split(";"c)
        lista_id.Clear()
        For i = 0 To UBound(oibovi)
            lista_id.Add(ObjectId.Null)
        Next
        Return oibovi
    End Function

    Private Sub upisi_kotu_okna(ByVal okno As Entity, ByVal kota As String, ByVal vrsta As String, ByVal lejer As String)
        Dim podatak() As String = Module2.procitaj_xdata(okno, "ESScad")
        If podatak Is Nothing OrElse podatak(2) <> "REVIZIJSKO OKNO" Then Exit Sub
        If vrsta = "KT" Then Module2.upisi_podatak(okno, "ESScad", 7, kota)
        If vrsta = "KN" Then Module2.upisi_podatak(okno, "ESScad", 9, kota)
        If vrsta = "KD" Then Module2.upisi_podatak(okno, "ESScad", 24, kota)
        If vrsta = "KU" Then
            If InStr(1, podatak(23), ";") = 0 Then
                Module2.upisi_podatak(okno, "ESScad", 23, kota)
            Else
                Dim kote() As String = podatak(23).Split(";"c)
                Dim kanali() As String = podatak(22).Split(";"c)
                For i = 0 To Math.Min(UBound(kanali), UBound(kote))
                    If kanali(i) = Mid(lejer, 11) Then kote(i) = kota
                Next
                Module2.upisi_podatak(okno, "ESScad", 23, String.Join(";", kote))
            End If
        End If
    End Sub

    Private Sub promjeni_tekst_ro1(ByVal oib As String, ByVal lejer As String, ByVal vrsta As String, ByVal sadrzaj As String)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "TEXT"), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), New TypedValue(DxfCode.LayerName, lejer & "_T_RO1"))
                Dim tekst As DBText = tr.GetObject(id, OpenMode.ForWrite)
                Dim podatak() As String = Module2.procitaj_xdata(tekst, "ESScad")
                If podatak(1) = oib And podatak(2) = vrsta Then tekst.TextString = sadrzaj
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' The references of manhole oib's chainage marker (block "ESSOroT_" &amp; oib &amp;
    ''' jedinica) and, in its definition, the parts carrying data app ("" for all), opened for
    ''' write in tr.
    ''' </summary>
    Private Function dijelovi_teksta_ro(ByVal tr As Transaction, ByVal oib As String, ByVal jedinica As String, ByVal app As String) As List(Of Entity)
        Dim dijelovi As New List(Of Entity)
        For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.BlockName, "ESSOroT_" & oib & jedinica))
            Dim bref As BlockReference = tr.GetObject(id, OpenMode.ForWrite)
            If app = "" Then dijelovi.Add(bref)
            Dim btr As BlockTableRecord = tr.GetObject(bref.BlockTableRecord, OpenMode.ForWrite)
            For Each id_dijela As ObjectId In btr
                Dim dio As Entity = tr.GetObject(id_dijela, OpenMode.ForWrite)
                If app = "" OrElse dio.GetXDataForApplication(app) IsNot Nothing Then dijelovi.Add(dio)
            Next
            bref.RecordGraphicsModified(True)
        Next
        Return dijelovi
    End Function

    Private Function kraj_na_oknu(ByVal kraj As Point3d, ByVal okno As Point3d, ByVal br_m As Integer) As Boolean
        Return kraj.X < okno.X + 0.06 * br_m And kraj.X > okno.X - 0.06 * br_m And kraj.Y < okno.Y + 0.06 * br_m And kraj.Y > okno.Y - 0.06 * br_m
    End Function

    ''' <summary>
    ''' Chainage as "km+mmm.mm", e.g. 1234.5 gives "1+234.50".
    ''' </summary>
    Private Function tekst_stacionaze(ByVal stacionaza As Double) As String
        Return CStr(CLng(Math.Truncate(stacionaza)) \ 1000) & "+" & Format(stacionaza Mod 1000, "000.00")
    End Function

    Private Function tekst_cijevi(ByVal sadrzaj As String, ByVal tocka As Point3d, ByVal kut As Double, ByVal visina As Double, ByVal vertikalno As TextVerticalMode) As DBText
        Dim tekst As New DBText
        tekst.HorizontalMode = TextHorizontalMode.TextCenter
        tekst.VerticalMode = vertikalno
        tekst.AlignmentPoint = tocka
        tekst.Rotation = kut
        tekst.Height = visina
        tekst.WidthFactor = 0.8
        tekst.TextString = sadrzaj
        Return tekst
    End Function

    ''' <summary>
    ''' Adds a pipe label with its records: "ESScad" (pipe id, "TEKST CIJEVI", kind, "#" up to
    ''' field 30) and one under the pipe id.
    ''' </summary>
    Private Sub dodaj_oznaku_cijevi(ByVal tr As Transaction, ByVal ms As BlockTableRecord, ByVal ent As Entity, ByVal lejer As String, ByVal oib As String, ByVal vrsta As String)
        ent.SetDatabaseDefaults(Application.DocumentManager.MdiActiveDocument.Database)
        ent.Layer = lejer & "_T_CIJEVI"
        ms.AppendEntity(ent)
        tr.AddNewlyCreatedDBObject(ent, True)
        Dim zapis(30) As TypedValue
        zapis(0) = New TypedValue(1001, "ESScad")
        zapis(1) = New TypedValue(1000, oib)
        zapis(2) = New TypedValue(1000, "TEKST CIJEVI")
        zapis(3) = New TypedValue(1000, vrsta)
        For i = 4 To 30
            zapis(i) = New TypedValue(1000, "#")
        Next
        ent.XData = New ResultBuffer(zapis)
        ent.XData = New ResultBuffer(New TypedValue(1001, oib), New TypedValue(1000, oib))
    End Sub

End Module
