Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' ESSkanal: draws a new channel. The form takes the channel's name and kind, the pipes'
''' manufacturer, material and slope, and the manholes' name, first number, the first one's
''' depth and, without the 3D terrain, the terrain level; the palette gives the manhole shape and
''' size, the pipe DN, SN, wall and ID/OD, the angle and length options and the pipe labels.
''' Crtaj runs the jig crtanje_kanala point by point until Enter or Esc. The first point may lie
''' on a manhole of another channel, which the new one then branches from. From the second point
''' on, the channel is made (its number, layers and records) and each point gets the pipe back to
''' the last manhole, then its manhole (ro); the first manhole is the outlet, the inverts rise
''' from it by the slope along the pipes (a branch's from its junction), the cover levels come
''' from the terrain.
''' </summary>
Public Class kanal

    Private Sub kanal_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Exit Sub
        TextBox1.Text = ""
        If ComboBox1.SelectedIndex < 0 Then ComboBox1.SelectedIndex = 0
        NumericUpDown1.Value = ESS_P_PAD
        NumericUpDown4.Enabled = (ESS_3D_TEREN = 0)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Hide()
        crtaj_kanal()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Hide()
    End Sub

    ''' <summary>The objects' ids are the second (Timedate) and this count, which goes on from
    ''' channel to channel, so objects drawn within one second keep apart.</summary>
    Private Shared redni As Integer

    Private Sub crtaj_kanal()
        Dim br_m As Integer = 100
        If ESS_SIT = "m" Then br_m = 1
        Dim broj_s As String = ""
        Dim oib_prvog As String = ""
        Dim zadnja_tocka As Point3d
        Dim kn As Double
        Dim broj_okna As Integer = NumericUpDown2.Value

        ' The jig previews the manholes of the shape the palette has checked.
        If Not (mypalleteWD.RadioButton1.Checked Or mypalleteWD.RadioButton2.Checked Or mypalleteWD.RadioButton4.Checked) Then mypalleteWD.RadioButton1.Checked = True
        brojac_sahti = 0
        podatak2_kanal = "REVIZIJSKO OKNO"
        ' ro adds each manhole at the end of the list of its layer's channel.
        INSERTIRANJE_ro = 0
        Do
            Dim jig As New crtanje_kanala
            If jig.StartJig().Status <> PromptStatus.OK Then Exit Do
            Dim tocka As New Point3d(v_tocka_kanala.X, v_tocka_kanala.Y, 0)

            If brojac_sahti = 0 Then
                oib_prvog = okno_u_tocki(tocka)
                stara_v_tocka_kanala = tocka
                zadnja_tocka = tocka
                brojac_sahti = 1
                Continue Do
            End If

            Dim kut As Double = New Point2d(zadnja_tocka.X, zadnja_tocka.Y).GetVectorTo(New Point2d(tocka.X, tocka.Y)).Angle
            If broj_s = "" Then
                broj_s = novi_kanal()
                If oib_prvog = "" Then
                    redni += 1
                    kn = Math.Round(kota_terena(zadnja_tocka) - NumericUpDown3.Value, 2)
                    upisi_okno(zadnja_tocka, kut, kn, broj_okna, redni)
                    broj_okna += 1
                Else
                    ' The branch manhole starts the list and gets the new channel in its list.
                    promjeni_podatke_u_krugu_rekonekt(broj_s, oib_prvog)
                    promjeni_podatke_ro_rekonekt_1(oib_prvog, broj_s)
                    Dim pozicija As Point3d
                    kn = Module2.tekst_u_broj(Module2.procitaj_xdata_objekta(oib_prvog, pozicija)(9))
                End If
            End If

            Dim duljina As Double = Math.Round(Math.Sqrt((tocka.X - zadnja_tocka.X) ^ 2 + (tocka.Y - zadnja_tocka.Y) ^ 2) / br_m, 2)
            kn = Math.Round(kn + duljina * NumericUpDown1.Value / 100, 2)
            redni += 1
            ' Each pipe runs from its new manhole back to the one before it.
            upisi_cijev(tocka, zadnja_tocka, podaci_cijevi(broj_s, redni))
            redni += 1
            upisi_okno(tocka, kut, kn, broj_okna, redni)
            broj_okna += 1
            zadnja_tocka = tocka
            brojac_sahti += 1
        Loop

        If broj_s <> "" Then Module2.ispuni_listview_kanalima()
    End Sub

    ''' <summary>
    ''' The next channel number with its records (nadi_broj_s2_i_napravi_krug_za_njega), its layer
    ''' coloured by the number, its text layers and its settings circle ("ESScad_KANAL_POSTAVKE_"):
    ''' name, kind and the rotated flag "0". The channel's layer becomes LEJER_GL_OBJEKTA.
    ''' </summary>
    Private Function novi_kanal() As String
        Dim broj_s As String = nadi_broj_s2_i_napravi_krug_za_njega()
        LEJER_GL_OBJEKTA = "ESS_KANAL_" & broj_s
        kreiraj_lejer_rekonekt(LEJER_GL_OBJEKTA, broj_s)
        kreiraj_lejer(LEJER_GL_OBJEKTA & "_T_CIJEVI")
        kreiraj_lejer(LEJER_GL_OBJEKTA & "_T_RO")
        kreiraj_lejer(LEJER_GL_OBJEKTA & "_T_RO1")
        Dim naziv As String = TextBox1.Text
        If naziv = "" Then naziv = "Kanal_" & broj_s
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Module2.krug_s_podacima(tr, "ESScad_KANAL_POSTAVKE_" & broj_s, {naziv, ComboBox1.Text, "0"})
            tr.Commit()
        End Using
        Return broj_s
    End Function

    ''' <summary>
    ''' The manhole at tocka, the one whose plan outline (field 11, the size in cm) holds it: its id,
    ''' with tocka moved onto its insertion point; "" when there is none.
    ''' </summary>
    Private Function okno_u_tocki(ByRef tocka As Point3d) As String
        Dim br_m As Integer = 100
        If ESS_SIT = "m" Then br_m = 1
        Dim filList(1) As TypedValue
        filList(0) = New TypedValue(DxfCode.Start, "INSERT")
        filList(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
        Dim psr As PromptSelectionResult = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(New SelectionFilter(filList))
        If psr.Status <> PromptStatus.OK Then Return ""
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In psr.Value.GetObjectIds()
                Dim okno As BlockReference = tr.GetObject(id, OpenMode.ForRead)
                Dim podatak() As String = Module2.procitaj_xdata(okno, "ESScad")
                If podatak(2) = "REVIZIJSKO OKNO" AndAlso Math.Sqrt((okno.Position.X - tocka.X) ^ 2 + (okno.Position.Y - tocka.Y) ^ 2) <= Val(podatak(11)) / 100 * br_m / 2 Then
                    tocka = New Point3d(okno.Position.X, okno.Position.Y, 0)
                    tr.Commit()
                    Return podatak(1)
                End If
            Next
            tr.Commit()
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' The cover level at tocka: from the designed 3D terrain when it is on, else NumericUpDown4.
    ''' </summary>
    Private Function kota_terena(ByVal tocka As Point3d) As Double
        If ESS_3D_TEREN = 1 Then Return Math.Round(Class_tri.visina_uredenog_terena_3d(tocka), 2)
        Return NumericUpDown4.Value
    End Function

    ''' <summary>
    ''' Writes manhole number broj at tocka turned by kut (ro on LEJER_GL_OBJEKTA): cover and
    ''' terrain level from the terrain, invert kn, also as the channel's inflow level (23) and the
    ''' bottom (24); shape and size as the jig took them from the palette; "CVOR" with the pipe DN
    ''' when the palette's node is checked.
    ''' </summary>
    Private Sub upisi_okno(ByVal tocka As Point3d, ByVal kut As Double, ByVal kn As Double, ByVal broj As Integer, ByVal redni As Integer)
        Dim kt As String = kota_terena(tocka).ToString
        Dim velicina2 As String = "0"
        If podatak17_kanal = "CETVRTASTO" Then velicina2 = podatak12_kanal
        Dim vrsta As String = "0"
        If mypalleteWD.RadioButton4.Checked Then vrsta = "CVOR;2;" & mypalleteWD.NumericUpDown5.Value.ToString
        tocka1 = tocka
        rotacija1 = kut
        ro("ESScad", "R" & Timedate() & redni, podatak2_kanal, "#", "#", TextBox2.Text & broj, kt, kt, "0", kn.ToString, "#", podatak11_kanal, velicina2, "#", "#", "#", "#", podatak17_kanal, ESS_SIT, "#", "#", "#", "#", kn.ToString, kn.ToString, "0", "0", "0", "0", "0", vrsta)
    End Sub

    ''' <summary>
    ''' The record of the next pipe of channel broj_s: id, "CIJEV", manufacturer, material, DN,
    ''' SN, type, slope %, unit, channel in field 22, wall in 29, ID/OD in 30, "#" elsewhere.
    ''' </summary>
    Private Function podaci_cijevi(ByVal broj_s As String, ByVal redni As Integer) As String()
        Dim proizvodac As String = ComboBox2.Text
        If proizvodac = "" Then proizvodac = "#"
        Dim podatak(30) As String
        For i = 0 To 30
            podatak(i) = "#"
        Next
        podatak(1) = "C" & Timedate() & redni
        podatak(2) = "CIJEV"
        podatak(3) = proizvodac
        podatak(4) = ComboBox3.Text
        podatak(5) = mypalleteWD.NumericUpDown5.Value.ToString
        podatak(6) = mypalleteWD.NumericUpDown6.Value.ToString
        podatak(7) = "0"
        podatak(8) = NumericUpDown1.Value.ToString
        podatak(9) = ESS_SIT
        podatak(22) = broj_s
        podatak(29) = mypalleteWD.NumericUpDown7.Value.ToString
        podatak(30) = Strings.Right(mypalleteWD.CheckBox7.Text, 2)
        Return podatak
    End Function

    ''' <summary>
    ''' Draws the pipe from tocka_p to tocka_k on LEJER_GL_OBJEKTA with its record podatak
    ''' (fields 1 to 30, "ESScad") and its id (field 1) as a second application; a pipe of a
    ''' channel (field 22) goes at the end of the channel's list. With the palette's "Ispisuj
    ''' profil cijevi" it is labelled. Also the pipe writer of Form1 (ESScijev).
    ''' </summary>
    Public Shared Sub upisi_cijev(ByVal tocka_p As Point3d, ByVal tocka_k As Point3d, ByVal podatak() As String)
        Dim oib As String = podatak(1)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            registriraj_aplikaciju(tr, "ESScad")
            registriraj_aplikaciju(tr, oib)
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim cijev As New Line(tocka_p, tocka_k)
            cijev.SetDatabaseDefaults(db)
            cijev.Layer = LEJER_GL_OBJEKTA
            ms.AppendEntity(cijev)
            tr.AddNewlyCreatedDBObject(cijev, True)
            Dim vrijednosti(30) As TypedValue
            vrijednosti(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
            For i = 1 To 30
                vrijednosti(i) = New TypedValue(DxfCode.ExtendedDataAsciiString, podatak(i))
            Next
            cijev.XData = New ResultBuffer(vrijednosti)
            cijev.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, oib), New TypedValue(DxfCode.ExtendedDataAsciiString, oib))
            tr.Commit()
        End Using

        If podatak(22) <> "#" Then promjeni_podatke_u_krugu_rekonekt(podatak(22), oibovi_postojeceg_kanala(LEJER_GL_OBJEKTA) & ";" & oib)
        If mypalleteWD.CheckBox3.Checked Then crtaj_tekst_cijevi_rekonekt(LEJER_GL_OBJEKTA, oib, podatak(5), podatak(9), tocka_p, tocka_k, podatak(8))
    End Sub

End Class
