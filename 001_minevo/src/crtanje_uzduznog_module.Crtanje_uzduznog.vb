Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' ESSuzduzni: draws the longitudinal profile of the channel of a picked pipe at the point
    ''' given with crtanje_uzduznog_draw_jig. The level at the pointer (int_kote) comes from the
    ''' channel's manholes: their lowest invert (field 9) or bottom (field 24) less the bedding,
    ''' rounded down, 2 lower, so the profile stands clear of the table and the manhole names.
    ''' </summary>
    Public Sub crtaj_uzduzni()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim opt As New PromptEntityOptions(vbLf & "Oznacite cijev kanala :")
        opt.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
        opt.AddAllowedClass(GetType(Line), True)
        Dim res As PromptEntityResult = acDoc.Editor.GetEntity(opt)
        If res.Status <> PromptStatus.OK Then Exit Sub

        Dim lejer As String
        Dim najniza As Double = Double.MaxValue
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Dim cijev As Entity = acTrans.GetObject(res.ObjectId, OpenMode.ForRead)
            lejer = cijev.Layer
            If cijev.GetXDataForApplication("ESScad") Is Nothing Or Not lejer.StartsWith("ESS_KANAL_") Then Exit Sub
            Dim broj_s As String = Right(lejer, lejer.Length - 10)
            ' Field 22 of a manhole lists its channels, e.g. "1;3".
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "INSERT"), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"))
                Dim p() As String = procitaj_xdata(acTrans.GetObject(id, OpenMode.ForRead), "ESScad")
                If p(2) = "REVIZIJSKO OKNO" And Array.IndexOf(p(22).Split(";"c), broj_s) >= 0 Then
                    najniza = Math.Min(najniza, Math.Min(tekst_u_broj(p(9)), tekst_u_broj(p(24))))
                End If
            Next
            acTrans.Commit()
        End Using
        If najniza = Double.MaxValue Then Exit Sub

        Dim jig As New crtanje_uzduznog_draw_jig
        jig.StartJig()
        If identifikator_uzduzni = 0 Then Exit Sub

        Dim int_kote As Integer = Math.Floor(najniza - ESS_D_ISKOPA) - 2
        nacrtaj_uzduzni(lejer, int_kote.ToString, ESS_SKALA.ToString, ESS_D_ISKOPA.ToString, "0")
    End Sub

    ''' <summary>
    ''' ESSposprof: the settings of a picked profile. Forma_spec1 shows the horizontal scale
    ''' (skala_form) and the bedding (d_iskopa_form) and, closed with OK, leaves the new ones there;
    ''' the profile is then drawn again in place with them.
    ''' </summary>
    Public Sub spec_uzduzni()
        Dim lejer As String = ""
        Dim p() As String = odaberi_pointer_uzduznog(lejer)
        If p Is Nothing Then Exit Sub
        skala_form = p(2)
        d_iskopa_form = tekst_u_broj(p(3))
        If Application.ShowModalDialog(frm_spec1) <> DialogResult.OK Then Exit Sub
        nacrtaj_uzduzni(lejer, p(5), skala_form, d_iskopa_form.ToString, p(6))
    End Sub

    ''' <summary>
    ''' ESSmicprof: moves a picked profile to the point given with the jig, keeping its settings.
    ''' </summary>
    Public Sub mic_uzduzni()
        Dim lejer As String = ""
        Dim p() As String = odaberi_pointer_uzduznog(lejer)
        If p Is Nothing Then Exit Sub
        Dim jig As New crtanje_uzduznog_draw_jig
        jig.StartJig()
        If identifikator_uzduzni = 0 Then Exit Sub
        nacrtaj_uzduzni(lejer, p(5), p(2), p(3), p(6))
    End Sub

    ''' <summary>
    ''' Asks for a profile pointer (ESSO_POINTER with "&lt;layer&gt;_N" data, field 4 "POINTER"),
    ''' sets vrati_tocku_uzduzni to it and returns its fields, or Nothing for anything else.
    ''' </summary>
    Private Function odaberi_pointer_uzduznog(ByRef lejer As String) As String()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim opt As New PromptEntityOptions(vbLf & "Oznacite pokazivac uzduznog profila :")
        opt.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
        opt.AddAllowedClass(GetType(BlockReference), True)
        Dim res As PromptEntityResult = acDoc.Editor.GetEntity(opt)
        If res.Status <> PromptStatus.OK Then Return Nothing
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Dim pointer As BlockReference = acTrans.GetObject(res.ObjectId, OpenMode.ForRead)
            lejer = pointer.Layer
            Dim p() As String = procitaj_xdata(pointer, lejer & "_N")
            acTrans.Commit()
            If p Is Nothing OrElse p(4) <> "POINTER" Then Return Nothing
            vrati_tocku_uzduzni = pointer.Position
            Return p
        End Using
    End Function

    ''' <summary>
    ''' Draws the whole profile of channel lejer at vrati_tocku_uzduzni after erasing the channel's
    ''' old one: the pointer with its "_N" record (1 level at the pointer, 2 horizontal scale,
    ''' 3 bedding, 4 "POINTER", 5 level at the pointer, 6 colour), the row titles left of it, the
    ''' "ESScad_U" circle that marks the channel as having a profile, then farbaj_uzduzni.
    ''' </summary>
    Private Sub nacrtaj_uzduzni(ByVal lejer As String, ByVal kota As String, ByVal skala As String, ByVal d_iskopa As String, ByVal boja As String)
        Dim broj_s As String = Right(lejer, lejer.Length - 10)
        brisi_uzduzni_profil(broj_s)
        provjera_GL_lejera()
        kreiraj_lejer("ESS_RO")
        provjera_SP_lejera("ESS_RO")

        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim t As Point3d = vrati_tocku_uzduzni
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = model_space(acTrans, db)
            ubaci_pointer(acTrans, db, ms, t, lejer, lejer & "_N", {kota, skala, d_iskopa, "POINTER", kota, boja})

            ' The table rows of farbaj_uzduzni: line pairs 0.2 apart, the texts between them.
            Dim razmak() As Double = {0, 1.3, 2.6, 3.9, 5.2, 6.5, 7.8, 9.1, 10.4, 11.9}
            Dim naslovi() As String = {"UDALJENOST [m]", "PAD [%]", "PROFIL CIJEVI", "KOTA NIVELETE", "KOTA DNA ISKOPA", "DUBINA ISKOPA", "DUBINA OKNA", "KOTA TERENA", "STACIONAZA"}
            For i As Integer = 0 To 9
                For Each dy As Double In {razmak(i), razmak(i) + 0.2}
                    Dim crta As New Line(New Point3d(t.X - 11, t.Y - dy, 0), New Point3d(t.X, t.Y - dy, 0))
                    crta.SetDatabaseDefaults(db)
                    dodaj(acTrans, ms, crta, lejer, 50, New TypedValue(1001, lejer & "_N"), New TypedValue(1000, ""))
                Next
                If i < 9 Then dodaj(acTrans, ms, tekst(db, naslovi(i), New Point3d(t.X - 10.8, t.Y - (razmak(i) + 0.2 + razmak(i + 1)) / 2, 0), 0, 0.25), lejer, 7, New TypedValue(1001, lejer & "_N"), New TypedValue(1000, ""))
            Next
            Dim rub As New Line(New Point3d(t.X - 11, t.Y, 0), New Point3d(t.X - 11, t.Y - 12.1, 0))
            rub.SetDatabaseDefaults(db)
            dodaj(acTrans, ms, rub, lejer, 50, New TypedValue(1001, lejer & "_N"), New TypedValue(1000, ""))
            dodaj(acTrans, ms, tekst(db, "USPOREDNA RAVNINA " & Format(CDbl(kota), "0.00"), New Point3d(t.X - 10.8, t.Y + 0.3, 0), 0, 0.25), lejer, 7, New TypedValue(1001, lejer & "_N"), New TypedValue(1000, ""))

            krug_s_podacima(acTrans, "ESScad_U" & broj_s, {lejer})
            acTrans.Commit()
        End Using

        c_uzduznog_br_kanala = broj_s
        farbaj_uzduzni(lejer, skala, tekst_u_broj(d_iskopa), CInt(kota), If(boja = "" Or boja = "0", 8, CInt(boja)))
    End Sub

    ''' <summary>
    ''' Erases the right part of a profile, everything farbaj_uzduzni draws ("&lt;layer&gt;_P"
    ''' data on the layer); the pointer and the row titles ("_N") stay.
    ''' </summary>
    Public Sub brisi_desni_dio_uzduznog(ByVal lejer As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.ExtendedDataRegAppName, lejer & "_P"), New TypedValue(DxfCode.LayerName, lejer))
                acTrans.GetObject(id, OpenMode.ForWrite).Erase()
            Next
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' ESSinstu1: draws an installation crossing a picked pipe into the pipe's profiles. The
    ''' palette gives its kind (ComboBox1), cover in cm (NumericUpDown8) and DN (NumericUpDown9);
    ''' chainage and terrain level at the crossing are interpolated between the pipe's manholes.
    ''' </summary>
    Sub inst1_uzduzni()
        Dim mydwg As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = mydwg.Database
        Dim opt As New PromptEntityOptions(vbLf & "Oznacite cijev:")
        opt.SetRejectMessage("Niste oznacili dobar objekat:" & vbNewLine)
        opt.AddAllowedClass(GetType(Line), True)
        Dim res As PromptEntityResult = mydwg.Editor.GetEntity(opt)
        If res.Status <> PromptStatus.OK Then Exit Sub
        Dim lejer, oib_c As String
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim cijev As Entity = tr.GetObject(res.ObjectId, OpenMode.ForRead)
            If cijev.GetXDataForApplication("ESScad") Is Nothing Then Exit Sub
            lejer = cijev.Layer
            oib_c = procitaj_xdata(cijev, "ESScad")(1)
            tr.Commit()
        End Using
        Dim ptRes As PromptPointResult = mydwg.Editor.GetPoint(New PromptPointOptions(vbLf & "Oznacite sjeciste instalacije (ili pritisnite ESC za izlaz): "))
        If ptRes.Status <> PromptStatus.OK Then Exit Sub

        Dim broj_s As String = Right(lejer, lejer.Length - 10)
        Dim oib1 As String = oib_cijevi_prije(oib_c, broj_s)
        Dim oib2 As String = oib_cijevi_poslije(oib_c, broj_s)
        Dim stac1 As Double = Module2.vrati_STACIONAZu_okna(oib1, lejer)
        Dim stac2 As Double = Module2.vrati_STACIONAZu_okna(oib2, lejer)
        Dim okno1 As Point3d = Module2.vrati_poziciju_i_kt_okna(oib1)
        Dim okno2 As Point3d = Module2.vrati_poziciju_i_kt_okna(oib2)
        Dim d1 As Double = Math.Round(Math.Sqrt((ptRes.Value.X - okno1.X) ^ 2 + (ptRes.Value.Y - okno1.Y) ^ 2), 2)
        Dim d2 As Double = Math.Round(Math.Sqrt((ptRes.Value.X - okno2.X) ^ 2 + (ptRes.Value.Y - okno2.Y) ^ 2), 2)
        If stac1 + d1 > stac2 + 1 Or stac2 - d2 < stac1 - 1 Then
            MsgBox("Instalacija se ne nalazi na zeljenoj stacionazi!", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
            Exit Sub
        End If

        Dim stacionaza As Double = stac1 + d1
        Dim kota_terena As Double = okno1.Z + (okno2.Z - okno1.Z) * d1 / (stac2 - stac1)
        Dim polumjer As Double = mypalleteWD.NumericUpDown9.Value * 0.001 * 0.5
        ' The cover runs from the terrain to the top of the installation.
        Dim kota_osi As Double = kota_terena - mypalleteWD.NumericUpDown8.Value / 100 - polumjer
        Dim stac_tekst As String = Math.Floor(stacionaza / 1000) & "+" & Format(stacionaza Mod 1000, "000.00")
        Dim nadjen As Boolean = False
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = model_space(tr, db)
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.BlockName, "ESSO_POINTER"), New TypedValue(DxfCode.ExtendedDataRegAppName, lejer & "_N"), New TypedValue(DxfCode.LayerName, lejer))
                Dim pointer As BlockReference = tr.GetObject(id, OpenMode.ForRead)
                Dim p() As String = procitaj_xdata(pointer, lejer & "_N")
                Dim skala As Double = tekst_u_broj(p(2))
                Dim baza As Point3d = pointer.Position
                Dim x As Double = baza.X + 2 + stacionaza / skala
                Dim vrh As New Point3d(x, baza.Y + kota_terena - CInt(p(5)), 0)
                ' Heights are 1:1 and lengths 1:skala, so the round section is an ellipse.
                If polumjer > 0 Then
                    Dim presjek As New Ellipse(New Point3d(x, baza.Y + kota_osi - CInt(p(5)), 0), Vector3d.ZAxis, New Vector3d(0, polumjer, 0), 1 / skala, 0, 2 * Math.PI)
                    presjek.SetDatabaseDefaults(db)
                    dodaj(tr, ms, presjek, lejer, 256)
                End If
                Dim vodilica As New Line(New Point3d(x, baza.Y, 0), vrh)
                vodilica.SetDatabaseDefaults(db)
                dodaj(tr, ms, vodilica, lejer, 8)
                dodaj(tr, ms, tekst(db, mypalleteWD.ComboBox1.Text & " DN" & mypalleteWD.NumericUpDown9.Value, New Point3d(x, vrh.Y + 0.3, 0), kut90, 0.2), lejer, 256)
                dodaj(tr, ms, tekst(db, stac_tekst, New Point3d(x, baza.Y + 0.1, 0), kut90, 0.15), lejer, 256)
                nadjen = True
            Next
            tr.Commit()
        End Using
        If Not nadjen Then MsgBox("Ne mogu pronaći uzduzni profil!", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
    End Sub

    ''' <summary>
    ''' Erases a manhole's chainage label, the block reference "ESSOroT_" &amp; oib &amp; unit that
    ''' crtaj_tekst_roa puts on layer lajer_m &amp; "_T_RO".
    ''' </summary>
    Public Sub brisanje_TEKST_RO(ByVal lajer_m As String, ByVal oib_m As String, ByVal sit_id_m As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.BlockName, "ESSOroT_" & oib_m & sit_id_m), New TypedValue(DxfCode.LayerName, lajer_m & "_T_RO"))
                acTrans.GetObject(id, OpenMode.ForWrite).Erase()
            Next
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Erases a manhole's RO1 label: the lines and texts on layer lajer_m &amp; "_T_RO1" whose
    ''' "ESScad" data name the manhole (field 1) as "TEKST RO1 ..." (field 2).
    ''' </summary>
    Public Sub BRISI_TEKST_RO1(ByVal oib_m As String, ByVal lajer_m As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), New TypedValue(DxfCode.LayerName, lajer_m & "_T_RO1"))
                Dim ent As Entity = acTrans.GetObject(id, OpenMode.ForWrite)
                Dim p() As String = procitaj_xdata(ent, "ESScad")
                If p(1) = oib_m And p(2).StartsWith("TEKST RO1") Then ent.Erase()
            Next
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Removes oib_m from the object list of channel broj_s (field 1 of the "ESScad_KANAL" &amp;
    ''' broj_s circle, "a;b;c").
    ''' </summary>
    Public Sub brisanje_oiba_iz_kruga(ByVal oib_m As String, ByVal broj_s As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "Circle,"), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & broj_s))
                Dim krug As Entity = acTrans.GetObject(id, OpenMode.ForWrite)
                Dim lista As New List(Of String)(procitaj_xdata(krug, "ESScad_KANAL" & broj_s)(1).Split(";"c))
                lista.RemoveAll(Function(o) o = oib_m)
                upisi_podatak(krug, "ESScad_KANAL" & broj_s, 1, String.Join(";", lista))
            Next
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Returns "x;y;chainage" of manhole oib_m (its block's position and field 8 of its "ESScad"
    ''' record), or "0;0;0" when there is no such manhole.
    ''' </summary>
    Public Function pozicija_roa_prije_i_stacionaza_1(ByVal oib_m As String) As String
        Dim pozicija As Point3d
        Dim p() As String = procitaj_xdata_objekta(oib_m, pozicija)
        If p Is Nothing Then Return "0;0;0"
        Return pozicija.X & ";" & pozicija.Y & ";" & tekst_u_broj(p(8))
    End Function

    ''' <summary>
    ''' Writes chainage stacionaza_m into field 8 of manhole oib_m's "ESScad" record.
    ''' </summary>
    Public Sub promjeni_podatke_ro_stacionaza(ByVal oib_m As String, ByVal stacionaza_m As String, ByVal lajer_m As String)
        Dim id As ObjectId = nadi_objekt_kanala(oib_m)
        If id = ObjectId.Null Then Exit Sub
        Using acTrans As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            upisi_podatak(acTrans.GetObject(id, OpenMode.ForWrite), "ESScad", 8, stacionaza_m)
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Inserts the cross-section pointer at tocka: pos is the level at its Y (field 5, which
    ''' pop5_sub and pop6_sub read); the section is drawn 1:1 (field 2).
    ''' </summary>
    Public Sub POINTER_POPRECNI(ByVal tocka As Point3d, ByVal pos As Integer)
        provjera_GL_lejera()
        kreiraj_lejer("ESS_RO")
        provjera_SP_lejera("ESS_RO")
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            ubaci_pointer(acTrans, db, model_space(acTrans, db), tocka, Nothing, "ElneVo_POP_POINTER", {pos.ToString, "1", "0", "POINTER", pos.ToString, "0"})
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Draws one end mark of a cross-section line on ESS_OZNAKA_POP_PROFILA: a stroke of 1 at
    ''' right angles to the section (kut is its direction) and the section's number beyond it.
    ''' </summary>
    Public Sub OZNAKA_POPRECNOG_PRESJEKA(ByVal tocka As Point3d, ByVal kut As Double, ByVal oznaka As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = model_space(acTrans, db)
            Dim crta As New Line(tocka, New Point3d(tocka.X + Math.Cos(kut - kut90), tocka.Y + Math.Sin(kut - kut90), 0))
            crta.SetDatabaseDefaults(db)
            dodaj(acTrans, ms, crta, "ESS_OZNAKA_POP_PROFILA", 256)
            Dim natpis As DBText = tekst(db, oznaka, New Point3d(tocka.X + 1.3 * Math.Cos(kut - kut90), tocka.Y + 1.3 * Math.Sin(kut - kut90), 0), 0, 0.3)
            natpis.HorizontalMode = TextHorizontalMode.TextMid
            dodaj(acTrans, ms, natpis, "ESS_OZNAKA_POP_PROFILA", 256)
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Erases the profile settings of channel broj_s that outlive its profile: the
    ''' "ESScad_KANAL_POSTAVKE_" &amp; broj_s circles (name, kind, profile flip flag).
    ''' </summary>
    Public Sub OBRISI_POSTAVKE_UZDUZNOG_J(ByVal broj_s As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.Start, "Circle,"), New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & broj_s))
                acTrans.GetObject(id, OpenMode.ForWrite).Erase()
            Next
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Writes manhole oib_m's new name into its name text (tag "IME" of farbaj_uzduzni) in the
    ''' profile of each channel of kanali_m ("1" or "1;3").
    ''' </summary>
    Public Sub promjena_imena_ro_a_u_uzduznom_profilu(ByVal kanali_m As String, ByVal oib_m As String, ByVal ime_m As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            For Each broj_s As String In kanali_m.Split(";"c)
                For Each id As ObjectId In selektiraj_sve(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & broj_s & "_P"), New TypedValue(DxfCode.ExtendedDataRegAppName, oib_m))
                    Dim ent As Entity = acTrans.GetObject(id, OpenMode.ForWrite)
                    If TypeOf ent Is DBText AndAlso procitaj_xdata(ent, "ESS_KANAL_" & broj_s & "_P")(2) = "IME" Then CType(ent, DBText).TextString = ime_m
                Next
            Next
            acTrans.Commit()
        End Using
    End Sub

    ' ---------------------------------------------------------------- pomocne

    Private Function model_space(ByVal acTrans As Transaction, ByVal db As Database) As BlockTableRecord
        Dim bt As BlockTable = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
        Return acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
    End Function

    ''' <summary>Adds ent to model space on lejer in colour boja, with the data given.</summary>
    Private Sub dodaj(ByVal acTrans As Transaction, ByVal ms As BlockTableRecord, ByVal ent As Entity, ByVal lejer As String, ByVal boja As Integer, ParamArray xdata() As TypedValue)
        ent.Layer = lejer
        ent.ColorIndex = boja
        ms.AppendEntity(ent)
        acTrans.AddNewlyCreatedDBObject(ent, True)
        If xdata.Length > 0 Then ent.XData = New ResultBuffer(xdata)
    End Sub

    ''' <summary>A left aligned, vertically centred text, not yet in the drawing.</summary>
    Private Function tekst(ByVal db As Database, ByVal sadrzaj As String, ByVal tocka As Point3d, ByVal kut As Double, ByVal visina As Double) As DBText
        Dim t As New DBText
        t.SetDatabaseDefaults(db)
        t.HorizontalMode = TextHorizontalMode.TextLeft
        t.VerticalMode = TextVerticalMode.TextVerticalMid
        t.AlignmentPoint = tocka
        t.Rotation = kut
        t.Height = visina
        t.WidthFactor = 0.8
        t.TextString = sadrzaj
        Return t
    End Function

    ''' <summary>
    ''' Inserts block ESSO_POINTER (a triangle with its tip at the insertion point, built the
    ''' first time) at tocka with data app = fields; on lejer, or on the current layer for Nothing.
    ''' </summary>
    Private Sub ubaci_pointer(ByVal acTrans As Transaction, ByVal db As Database, ByVal ms As BlockTableRecord, ByVal tocka As Point3d, ByVal lejer As String, ByVal app As String, ByVal polja() As String)
        Dim bt As BlockTable = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
        If Not bt.Has("ESSO_POINTER") Then
            bt.UpgradeOpen()
            Dim btr As New BlockTableRecord
            btr.Name = "ESSO_POINTER"
            bt.Add(btr)
            acTrans.AddNewlyCreatedDBObject(btr, True)
            Dim vrhovi() As Point3d = {New Point3d(0, 0, 0), New Point3d(-0.25, 0.4, 0), New Point3d(0.25, 0.4, 0), New Point3d(0, 0, 0)}
            For i As Integer = 0 To 2
                Dim stranica As New Line(vrhovi(i), vrhovi(i + 1))
                stranica.SetDatabaseDefaults(db)
                stranica.Layer = "ESS_RO"
                btr.AppendEntity(stranica)
                acTrans.AddNewlyCreatedDBObject(stranica, True)
            Next
        End If
        registriraj_aplikaciju(acTrans, app)
        Dim pointer As New BlockReference(tocka, bt("ESSO_POINTER"))
        pointer.SetDatabaseDefaults(db)
        Dim zapis(polja.Length) As TypedValue
        zapis(0) = New TypedValue(1001, app)
        For i As Integer = 0 To polja.Length - 1
            zapis(i + 1) = New TypedValue(1000, polja(i))
        Next
        dodaj(acTrans, ms, pointer, If(lejer, pointer.Layer), 256, zapis)
    End Sub

End Module
