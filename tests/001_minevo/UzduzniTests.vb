Imports Bricscad.Host
Imports minevo
Imports Xunit

' The longitudinal profile's jobs, each behind its command's licence check (the command's own
' lines): drawing a channel's profile (ESSuzduzni), its settings and moving it (ESSposprof,
' ESSmicprof), erasing and redrawing it (ESSbrisprof, ESSPRSLIKE), recomputing and moving its
' levels (ESSrackota, ESSrackota1, ESSmicanjekota) and crossing installations (ESSinstu1/2).
' Channel 1 of Kanali.DvaKanala: RO1 (0,0) 98.00, RO2 (30,40) 98.50, RO3 (60,40) 98.80, terrain
' 100; its profile at (0,-50) is drawn 1:1 from level 95, so a level h lies at Y = h - 145.
Public Class UzduzniTests
    ' ESSuzduzni's lines on the channel's pipe: the profile at tocka; returns the drawing.
    Private Shared Function Profil(cijev As String, tocka As String) As String
        HostProgram.Input.Enqueue(cijev)
        HostProgram.Input.Enqueue(tocka)
        HostProgram.Execute("CALL Module1.Pocetne_postavke")
        HostProgram.Execute("CALL crtanje_uzduznog_module.crtaj_uzduzni")
        HostProgram.Execute("CALL Module2.ispuni_listview_kanalima_uzduzni")
        Return HostProgram.DumpText()
    End Function

    ' Channel 1's profile on the two-channel drawing; returns the drawing.
    Private Shared Function Kanal1() As String
        Dim crtez = Kanali.DvaKanala()
        Return Profil(Kanali.Rucka(crtez, "1000=CIJEV", "=60,40,0 "), "0,-50")
    End Function

    ' The level marker (KN, KU, KD, KT) of manhole RO1/RO2/RO3 of channel 1.
    Private Shared Function Kota(crtez As String, okno As Integer, vrsta As String) As String
        Dim oib = Kanali.Redovi(crtez, "1000=RO" & okno & " ").First().Split({"1000="}, StringSplitOptions.None)(1).Trim()
        Return Kanali.Rucka(crtez, "1001=ESS_KANAL_1_P 1000=" & oib & " 1000=" & vrsta & " ", "INSERT")
    End Function

    Private Shared Function Tekst(crtez As String, okno As Integer, oznaka As String) As String
        Dim oib = Kanali.Redovi(crtez, "1000=RO" & okno & " ").First().Split({"1000="}, StringSplitOptions.None)(1).Trim()
        Return Kanali.Redovi(crtez, "1000=" & oib & " 1000=" & oznaka & " ").Single().Split({"text="}, StringSplitOptions.None)(1).Split(" "c)(0)
    End Function

    <Fact>
    Public Sub ESSuzduzniDrawsTheChannelsProfileFromItsRecords()
        Dim crtez = Kanal1()
        Assert.Single(Kanali.Redovi(crtez, "block=ESSO_POINTER pos=0,-50,0 rot=0 scale=1 1001=ESS_KANAL_1_N 1000=95 1000=1 1000=0.1 1000=POINTER 1000=95"))
        Assert.Single(Kanali.Redovi(crtez, "1001=ESScad_U1 1000=ESS_KANAL_1"))
        Assert.Equal({"98.00", "98.50", "98.80"}, {1, 2, 3}.Select(Function(o) Tekst(crtez, o, "TKN")))
        Assert.Equal("1.50", Tekst(crtez, 2, "TDI"))
        Assert.Equal("0+080.00", Tekst(crtez, 3, "TST"))
        Assert.Contains("pos=52,-46.5,0", Kanali.Red(crtez, Kota(crtez, 2, "KN")))
        ' The levels rise along the list: the slopes stay 1 % in the table, labels and records.
        Assert.Equal(2, Kanali.Redovi(crtez, "1000=PC ").Count(Function(l) l.Contains("text=1 ")))
        Assert.Equal(3, Kanali.Redovi(crtez, "text=1% ").Length)
        Assert.Equal(3, Kanali.Redovi(crtez, "1000=PVC 1000=250 1000=8 1000=0 1000=1 ").Length)
        Assert.Single(Kanali.Redovi(crtez, "LINE layer=ESS_KANAL_1 color=3 start=2,-45,0 end=52,-45,0"))
        Assert.Equal(1, mypalleteWD.ListView1.Items(0).ImageIndex)
    End Sub

    ' Forma_spec1 answered with scale 1:2 and 0.3 m below the pipe; the profile is drawn again.
    ' An empty scale is refused first: a warning, the form stays open, the profile as it was.
    <Fact>
    Public Sub ESSposprofRedrawsTheProfileWithTheFormsSettings()
        Dim prije = Kanal1()
        Dim pointer = Kanali.Rucka(prije, "block=ESSO_POINTER")
        FileDialogs.WhenShown(Function(f) TypeOf f Is Forma_spec1,
            Sub(f)
                Assert.Equal("1", frm_spec1.TextBox1.Text)
                Dim naslov = Kanali.Poruka()
                frm_spec1.TextBox1.Text = ""
                frm_spec1.Button1.PerformClick()
                Assert.Equal("ESScad - Upozorenje", naslov())
                Assert.True(frm_spec1.Visible)
                Assert.Equal(prije, HostProgram.DumpText())
                frm_spec1.TextBox1.Text = "2"
                frm_spec1.TextBox2.Text = "0.3"
                frm_spec1.Button1.PerformClick()
            End Sub)
        HostProgram.Input.Enqueue(pointer)
        HostProgram.Execute("CALL crtanje_uzduznog_module.spec_uzduzni")
        Dim crtez = HostProgram.DumpText()
        Assert.Single(Kanali.Redovi(crtez, "1001=ESS_KANAL_1_N 1000=95 1000=2 1000=0.3 1000=POINTER"))
        Assert.Contains("align=42,", Kanali.Redovi(crtez, "1000=TST ").Last())
    End Sub

    <Fact>
    Public Sub ESSmicprofMovesTheProfileToThePointGiven()
        Dim pointer = Kanali.Rucka(Kanal1(), "block=ESSO_POINTER")
        HostProgram.Input.Enqueue(pointer)
        HostProgram.Input.Enqueue("100,-20")
        HostProgram.Execute("CALL crtanje_uzduznog_module.mic_uzduzni")
        Dim crtez = HostProgram.DumpText()
        Assert.Single(Kanali.Redovi(crtez, "block=ESSO_POINTER pos=100,-20,0"))
        Assert.Contains("pos=152,-16.5,0", Kanali.Red(crtez, Kota(crtez, 2, "KN")))
        Assert.Empty(Kanali.Redovi(crtez, ",-50,0 end="))
    End Sub

    ' f_brisprof lists channel 1; Obrisi erases its profile.
    <Fact>
    Public Sub ESSbrisprofErasesTheProfileChosenInTheDialog()
        Kanal1()
        FileDialogs.WhenShown(Function(f) TypeOf f Is f_brisprof,
            Sub(f)
                Dim d = DirectCast(f, f_brisprof)
                Assert.Equal("Kanal 1", d.ListView1.Items.Cast(Of Windows.Forms.ListViewItem)().Single().Text)
                d.ListView1.Items(0).Selected = True
                d.Button1.PerformClick()
            End Sub)
        HostProgram.Execute("SET crtanje_uzduznog_module.ess_brisanje_kanala 0")
        HostProgram.Execute("CALL crtanje_uzduznog_module.bris_uzduzni")
        Dim crtez = HostProgram.DumpText()
        Assert.Empty(Kanali.Redovi(crtez, "ESS_KANAL_1_P"))
        Assert.Empty(Kanali.Redovi(crtez, "ESS_KANAL_1_N"))
        Assert.Empty(Kanali.Redovi(crtez, "ESScad_U1"))
        Assert.Equal(3, Kanali.Redovi(crtez, "1000=CIJEV").Length)
    End Sub

    ' RO3's invert changed in its record; ESSPRSLIKE on USERS2 = "1" draws the profile again.
    <Fact>
    Public Sub ESSPRSLIKERedrawsTheNamedChannelsProfileFromTheDrawing()
        Dim crtez = Kanal1()
        Dim okno = Module2.nadi_objekt_kanala(Kanali.Redovi(crtez, "1000=RO3 ").First().Split({"1000="}, StringSplitOptions.None)(1).Trim())
        Using tr = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Module2.upisi_podatak(tr.GetObject(okno, Teigha.DatabaseServices.OpenMode.ForWrite), "ESScad", 9, "99.2")
            tr.Commit()
        End Using
        Bricscad.ApplicationServices.Application.SetSystemVariable("USERS1", "ELNEVO")
        Bricscad.ApplicationServices.Application.SetSystemVariable("USERS2", "1")
        HostProgram.Execute("ESSPRSLIKE")
        crtez = HostProgram.DumpText()
        Assert.Equal({"98.00", "98.50", "99.20"}, {1, 2, 3}.Select(Function(o) Tekst(crtez, o, "TKN")))
        Assert.Single(Kanali.Redovi(crtez, "block=ESSO_POINTER"))
    End Sub

    ' The routine (racunanje_kota or racunanje_kota1) from RO1's KN to RO3's KU, the jig at level
    ' 99.20; returns the drawing.
    Private Shared Function Racunaj(rutina As String) As String
        Dim crtez = Kanal1()
        HostProgram.Input.Enqueue(Kota(crtez, 1, "KN"))
        HostProgram.Input.Enqueue(Kota(crtez, 3, "KU"))
        HostProgram.Input.Enqueue("82,-45.8")
        HostProgram.Output.Clear()
        HostProgram.Execute("CALL crtanje_uzduznog_module." & rutina)
        Return HostProgram.DumpText()
    End Function

    ' RO2 on the new grade (98 + 1.2 x 50 / 80 = 98.75), the tooltip shows it.
    <Fact>
    Public Sub ESSrackotaRecomputesTheLevelsBetweenTwoMarkers()
        Dim crtez = Racunaj("racunanje_kota")
        Assert.Contains("h= 99.2m", HostProgram.Output.ToString())
        Assert.Equal("98.75", Tekst(crtez, 2, "TKN"))
        Assert.Contains("1000=RO3 1000=100 1000=100 1000=80 1000=99.20 ", crtez)
        Assert.Contains("pos=52,-46.25,0", Kanali.Red(crtez, Kota(crtez, 2, "KN")))
        Assert.Equal(2, Kanali.Redovi(crtez, "1000=PC ").Count(Function(l) l.Contains("text=1.5 ")))
    End Sub

    ' ESSrackota1 sets only the kind picked at the end: RO3's inflow, its outflow stays.
    <Fact>
    Public Sub ESSrackota1RecomputesTheLevelsUpToThePickedInflow()
        Dim crtez = Racunaj("racunanje_kota1")
        Assert.Equal({"98.75", "98.80", "99.20"}, {Tekst(crtez, 2, "TKN"), Tekst(crtez, 3, "TKN"), Tekst(crtez, 3, "TKU")})
        Assert.Contains("1000=1 1000=99.20 1000=98.8 ", Kanali.Redovi(crtez, "1000=RO3 ")(0))
    End Sub

    ' RO2's outflow marker dragged to 99.00: its texts, the pipe before it (now 2 % up from RO1's
    ' 98.00) and its record follow.
    <Fact>
    Public Sub ESSmicanjekotaMovesALevelMarker()
        Dim crtez = Kanal1()
        HostProgram.Input.Enqueue(Kota(crtez, 2, "KN"))
        HostProgram.Input.Enqueue("52,-46")
        HostProgram.Execute("CALL crtanje_uzduznog_module.micanje_kota")
        crtez = HostProgram.DumpText()
        Assert.Equal("99.00", Tekst(crtez, 2, "TKN"))
        Assert.Contains("pos=52,-46,0", Kanali.Red(crtez, Kota(crtez, 2, "KN")))
        Assert.Single(Kanali.Redovi(crtez, "start=2,-47,0 end=52,-46,0 1001=ESS_KANAL_1_P"))
        Assert.Contains("1000=RO2 1000=100 1000=100 1000=50 1000=99.00 ", crtez)
        Assert.Single(Kanali.Redovi(crtez, "text=2% "))
    End Sub

    ' ESSinstu1 with the palette's defaults (water pipe DN20, 120 cm cover) across RO2-RO3.
    <Fact>
    Public Sub ESSinstu1DrawsACrossingInstallationIntoTheProfile()
        Dim crtez = Kanal1()
        HostProgram.Input.Enqueue(Kanali.Rucka(crtez, "1000=CIJEV", "=60,40,0 "))
        HostProgram.Input.Enqueue("45,40")
        HostProgram.Execute("CALL crtanje_uzduznog_module.inst1_uzduzni")
        crtez = HostProgram.DumpText()
        Assert.Single(Kanali.Redovi(crtez, "ELLIPSE layer=ESS_KANAL_1 color=256 center=67,-46.21"))
        Assert.Single(Kanali.Redovi(crtez, "text=0+065.00 "))
    End Sub

    ' RO2, where the branch starts, made a bend (a ';' in its field 30): its depth label (TDI) is
    ' hidden in both profiles, tagged FIXEDFIRST in the branch's, where RO2 comes first.
    <Fact>
    Public Sub BendAtTheJunctionHidesItsDepthLabelInBothProfiles()
        Dim crtez = Kanal1()
        Profil(Kanali.Rucka(crtez, "1000=CIJEV", "layer=ESS_KANAL_2 "), "0,-80")
        Dim oib = Kanali.Redovi(crtez, "1000=RO2 ").First().Split({"1000="}, StringSplitOptions.None)(1).Trim()
        Module1.promjena_vidljivosti_kota_u_svim_uzduznima(oib, "1;2", "KOLJENO;")
        Dim tdi = Kanali.Redovi(HostProgram.DumpText(), "1000=" & oib & " 1000=TDI ")
        Assert.Equal(2, tdi.Length)
        Assert.All(tdi, Sub(l) Assert.Contains(" visible=0 ", l))
        Assert.Single(tdi, Function(l) l.Contains("layer=ESS_KANAL_2 ") AndAlso l.Contains("1000=TDI 1000=FIXEDFIRST "))
    End Sub

    ' A third channel crossing channel 1 at (45,40): each pipe is drawn into the other's profile.
    <Fact>
    Public Sub ESSinstu2DrawsTwoCrossingPipesIntoEachOthersProfile()
        Kanal1()
        Dim crtez = Kanali.Crtaj("Treci", "45,20", "45,60")
        crtez = Profil(Kanali.Rucka(crtez, "1000=CIJEV", "layer=ESS_KANAL_3 "), "0,-80")
        HostProgram.Input.Enqueue(Kanali.Rucka(crtez, "1000=CIJEV", "=60,40,0 "))
        HostProgram.Input.Enqueue(Kanali.Rucka(crtez, "1000=CIJEV", "layer=ESS_KANAL_3 "))
        HostProgram.Input.Enqueue("45,40")
        HostProgram.Execute("CALL Module2.inst2_uzduzni")
        crtez = HostProgram.DumpText()
        ' Channel 3's invert at the crossing 98.20 + DN250/2 on channel 1's profile, and channel
        ' 1's 98.65 + 0.125 at chainage 20 of channel 3's.
        Assert.Equal(2, Kanali.Redovi(crtez, "ELLIPSE layer=ESS_KANAL_3 color=256 center=67,-46.68").Length)
        Assert.Equal(2, Kanali.Redovi(crtez, "ELLIPSE layer=ESS_KANAL_1 color=256 center=22,-76.2").Length)
        Assert.Single(Kanali.Redovi(crtez, "text=0+020.00 "))
    End Sub

    ' A manhole is no profile pointer, a bottom marker starts no recomputation, a terrain marker
    ' is not moved and a pointer is no pipe: the drawing stays as it was.
    <Fact>
    Public Sub PickingSomethingElseThanTheCommandAsksForChangesNothing()
        Dim crtez = Kanal1()
        HostProgram.Input.Enqueue(Kanali.Rucka(crtez, "1000=RO2 "))
        HostProgram.Execute("CALL crtanje_uzduznog_module.spec_uzduzni")
        HostProgram.Input.Enqueue(Kota(crtez, 1, "KD"))
        HostProgram.Execute("CALL crtanje_uzduznog_module.racunanje_kota")
        HostProgram.Input.Enqueue(Kota(crtez, 2, "KT"))
        HostProgram.Execute("CALL crtanje_uzduznog_module.micanje_kota")
        HostProgram.Input.Enqueue(Kanali.Rucka(crtez, "block=ESSO_POINTER"))
        HostProgram.Input.Enqueue("ESC")
        HostProgram.Execute("CALL crtanje_uzduznog_module.inst1_uzduzni")
        Assert.Equal(crtez, HostProgram.DumpText())
    End Sub

    ' A manhole 999.7 m up its channel: its chainage reads 0+999.70 in the profile and on its
    ' plan marker, not a kilometre more.
    <Fact>
    Public Sub AChainageJustBelowAKilometreKeepsItsKilometre()
        HostProgram.Load(GetType(UserControl1).Assembly)
        HostProgram.NewDocument()
        HostProgram.Execute("ESScad")
        Dim crtez = Profil(Kanali.Rucka(Kanali.Crtaj("Dugi", "0,0", "999.7,0"), "1000=CIJEV"), "0,-50")
        Assert.Equal("0+999.70", Tekst(crtez, 2, "TST"))
        Dim oib = Kanali.Redovi(crtez, "1000=RO2 ").First().Split({"1000="}, StringSplitOptions.None)(1).Trim()
        Dim db = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt = CType(tr.GetObject(db.BlockTableId, Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.BlockTable)
            Dim btr = CType(tr.GetObject(bt("ESSOroT_" & oib & "m"), Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.BlockTableRecord)
            Dim stac = btr.Cast(Of Teigha.DatabaseServices.ObjectId)().Select(Function(id) tr.GetObject(id, Teigha.DatabaseServices.OpenMode.ForRead)).Single(Function(t) t.GetXDataForApplication("STAC") IsNot Nothing)
            Assert.Equal("0+999.70", CType(stac, Teigha.DatabaseServices.DBText).TextString)
        End Using
    End Sub

    ' A pipe whose record holds no DN: the profile is drawn all the same.
    <Fact>
    Public Sub APipeWithoutADnInItsRecordStillGetsItsProfile()
        Dim crtez = Kanali.DvaKanala()
        Dim oib = Kanali.Redovi(crtez, "1000=CIJEV").First().Split({"1000="}, StringSplitOptions.None)(1).Trim()
        Using tr = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Module2.upisi_podatak(tr.GetObject(Module2.nadi_objekt_kanala(oib), Teigha.DatabaseServices.OpenMode.ForWrite), "ESScad", 5, "")
            tr.Commit()
        End Using
        crtez = Profil(Kanali.Rucka(crtez, "1000=CIJEV", "=60,40,0 "), "0,-50")
        Assert.Equal({"98.00", "98.50", "98.80"}, {1, 2, 3}.Select(Function(o) Tekst(crtez, o, "TKN")))
    End Sub

    ' With the setting that leaves the profile undrawn again (FUZDUZNI), ESSrackota1 writes the
    ' slope labels itself: 98.00 to 99.10 over 80 m is 1.375 %, to round_posto's 3 decimals, not
    ' 1.38 padded to 1.380.
    <Fact>
    Public Sub ESSrackota1WithoutRedrawLabelsTheSlopeToItsDecimals()
        Dim crtez = Kanal1()
        HostProgram.Execute("SET Module1.v19_farbaj_uzduzni 1")
        Try
            HostProgram.Input.Enqueue(Kota(crtez, 1, "KN"))
            HostProgram.Input.Enqueue(Kota(crtez, 3, "KU"))
            HostProgram.Input.Enqueue("82,-45.9")
            HostProgram.Execute("CALL crtanje_uzduznog_module.racunanje_kota1")
            Assert.Equal(2, Kanali.Redovi(HostProgram.DumpText(), "1000=PC ").Count(Function(l) l.Contains("text=1.375 ")))
        Finally
            HostProgram.Execute("SET Module1.v19_farbaj_uzduzni 0")
        End Try
    End Sub
End Class
