Imports Bricscad.Host
Imports minevo
Imports Xunit

' Pipes and manholes on the two-channel drawing (Kanali.DvaKanala), each job by the lines its
' command runs after the licence check: ESScijev(1) (Form1), ESSinsro (Form2 and ro), ESSrot,
' ESSbrisokna, ESSmicanje, ESSrekonekt. A pipe runs from the later manhole back to the earlier.
Public Class OknaCijeviTests

    <Fact>
    Public Sub CijevIzDijalogaSeCrtaISprema()
        Kanali.DvaKanala()
        b_crtanje_cijevi = True
        b_crtanje_cijevi_1 = True
        ' Form1 is one for the session; from DN/ID (where an edit may leave it) it takes the
        ' palette's DN/OD and its list.
        frm_cijev.RadioButton4.Checked = True
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form1, Sub(f) frm_cijev.Button1.PerformClick())
        Dim crtez = Kanali.Pokreni("SHOW Module1.frm_cijev", "100,0", "130,0", "130,20", "ESC")
        Dim cijev = Kanali.Rucka(crtez, "start=100,0,0 end=130,0,0", "1000=CIJEV")
        Assert.Contains("1000=""PE-HD KOR"" 1000=160 1000=8 1000=0 1000=1 1000=m 1000=#", Kanali.Redovi(crtez, cijev & " LINE")(0))
        Assert.Single(Kanali.Redovi(crtez, "start=130,0,0 end=130,20,0"))

        ' Spremi (ESSspec on the pipe): the new DN goes into its record; its DN/OD stays, though
        ' the form was left at DN/ID (by an earlier edit), and so does the palette's "Ispisuj
        ' profil cijevi", which the drawing's unticked box had unticked and the user ticked again.
        frm_cijev.RadioButton4.Checked = True
        mypalleteWD.CheckBox3.Checked = True
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form1 AndAlso f.Text.StartsWith("Postavke"),
            Sub(f)
                frm_cijev.ComboBox3.Text = "200"
                frm_cijev.Button1.PerformClick()
            End Sub)
        crtez = Kanali.Pokreni("CALL Module1.Specifikacija", cijev)
        Assert.Contains("1000=CIJEV 1000=VARGON 1000=""PE-HD KOR"" 1000=200 ", Kanali.Redovi(crtez, cijev & " LINE")(0))
        Assert.Contains(" 1000=OD 1001=", Kanali.Redovi(crtez, cijev & " LINE")(0))
        Assert.True(mypalleteWD.CheckBox3.Checked)
    End Sub

    <Fact>
    Public Sub UbaceniOknoDijeliCijevIStacionaze()
        Kanali.DvaKanala()
        INSERTIRANJE_ro = 1
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form2,
            Sub(f)
                frm_insro.TextBox3.Text = "RN"
                frm_insro.Button1.PerformClick()
            End Sub)
        Dim crtez = Kanali.Pokreni("SHOW Module1.frm_insro", "45,40")
        INSERTIRANJE_ro = 0
        Assert.Single(Kanali.Redovi(crtez, "start=45,40,0 end=30,40,0"))
        Assert.Single(Kanali.Redovi(crtez, "start=60,40,0 end=45,40,0"))
        ' Its levels are what the one Form2 shows (the last manhole edited, or 0); its chainage 65.
        Assert.Matches("1000=RN 1000=[^ ]+ 1000=[^ ]+ 1000=65 ", crtez)
        Assert.Single(Kanali.Redovi(crtez, "1000=RO3 1000=100 1000=100 1000=80 "))
        Assert.Equal(7, Kanali.Redovi(crtez, "1001=ESScad_KANAL1 ")(0).Split(";"c).Length)
    End Sub

    <Fact>
    Public Sub TekstOknaSeZakreceSaSvojimTekstovima()
        Dim crtez = Kanali.DvaKanala()
        Dim tekst = Kanali.Rucka(crtez, """TEKST RO""", "pos=60,40,0")
        crtez = Kanali.Pokreni("CALL Module1.rotacija_objekta", tekst, "50,40")
        Assert.Contains("rot=1.5707963267948966 ", Kanali.Redovi(crtez, tekst & " INSERT")(0))
        Dim db = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim ime = Kanali.Redovi(crtez, tekst & " INSERT")(0).Split(" "c).First(Function(d) d.StartsWith("block=")).Substring(6)
            Dim bt = CType(tr.GetObject(db.BlockTableId, Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.BlockTable)
            Dim btr = CType(tr.GetObject(bt(ime), Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.BlockTableRecord)
            Dim tekstovi = btr.Cast(Of Teigha.DatabaseServices.ObjectId)().Select(Function(id) tr.GetObject(id, Teigha.DatabaseServices.OpenMode.ForRead)).OfType(Of Teigha.DatabaseServices.DBText)().ToList()
            tekstovi = tekstovi.Where(Function(t) t.GetXDataForApplication("IME") IsNot Nothing OrElse t.GetXDataForApplication("STAC") IsNot Nothing).ToList()
            Assert.NotEmpty(tekstovi)
            Assert.All(tekstovi, Sub(t) Assert.Equal(kut90 + kut180, t.Rotation, 6))
        End Using
    End Sub

    <Fact>
    Public Sub ObrisanoZadnjeOknoNosiSvojuCijev()
        Dim crtez = Kanali.DvaKanala()
        crtez = Kanali.Pokreni("CALL Module1.brisanje_okna", Kanali.Rucka(crtez, "pos=60,40,0", """REVIZIJSKO OKNO"""))
        Assert.Empty(Kanali.Redovi(crtez, "pos=60,40,0"))
        Assert.Empty(Kanali.Redovi(crtez, "start=60,40,0"))
        Assert.Equal(3, Kanali.Redovi(crtez, "1001=ESScad_KANAL1 ")(0).Split(";"c).Length)
        ' On a branch the manhole after the erased one counts from 0 at the junction (30,40).
        crtez = Kanali.Crtaj("Treci", "30,40", "30,90", "60,140")
        crtez = Kanali.Pokreni("CALL Module1.brisanje_okna", Kanali.Rucka(crtez, "pos=30,90,0", """REVIZIJSKO OKNO"""))
        Assert.Single(Kanali.Redovi(crtez, "pos=60,140,0"), Function(l) l.Contains(" 1000=104.4 "))
        ' ESSbrisokna's brisanje_nevidljivih_objekata then erases the labels it hid.
        Assert.NotEmpty(Kanali.Redovi(crtez, "_T_CIJEVI color=256 visible=0 "))
        crtez = Kanali.Pokreni("CALL Module1.brisanje_nevidljivih_objekata")
        Assert.Empty(Kanali.Redovi(crtez, "_T_CIJEVI color=256 visible=0 "))
    End Sub

    <Fact>
    Public Sub PomaknutoOknoVuceCijeviITekst()
        Dim crtez = Kanali.DvaKanala()
        crtez = Kanali.Pokreni("CALL Module1.micanje_objekta", Kanali.Rucka(crtez, "pos=60,40,0", """REVIZIJSKO OKNO"""), "70,50")
        Assert.Single(Kanali.Redovi(crtez, "start=70,50,0 end=30,40,0"))
        Assert.Single(Kanali.Redovi(crtez, "1000=RO3 1000=100 1000=100 1000=91.23 "))
        Assert.Single(Kanali.Redovi(crtez, """TEKST RO"""), Function(l) l.Contains("pos=70,50,0"))
    End Sub

    <Fact>
    Public Sub CijevSporednogSeSpajaNaZadnjeOknoGlavnog()
        Dim crtez = Kanali.DvaKanala()
        Dim cijev = Kanali.Rucka(crtez, "layer=ESS_KANAL_2 ", "1000=CIJEV")
        crtez = Kanali.Pokreni("CALL Module1.rekonekt_okna", cijev, Kanali.Rucka(crtez, "pos=60,40,0", """REVIZIJSKO OKNO"""))
        Assert.Contains("layer=ESS_KANAL_1 color=256 start=30,80,0 end=60,40,0", Kanali.Redovi(crtez, cijev & " LINE")(0))
        Assert.Empty(Kanali.Redovi(crtez, "1001=ESScad_KANAL2 "))
        ' Channel 2's palette marker goes, channel 1's stays.
        Assert.Equal({"1001=ESScad_KANAL 1000=1"}, Kanali.Redovi(crtez, "1001=ESScad_KANAL 1000=").Select(Function(l) l.Substring(l.IndexOf("1001="))).ToArray())
        Assert.Single(Kanali.Redovi(crtez, "pos=30,80,0"), Function(l) l.Contains("1000=130 "))
        ' A branch of two pipes joins channel 1 at (30,80): the pipe after the reconnected one
        ' takes its labels along to channel 1's layers.
        crtez = Kanali.Crtaj("Treci", "60,40", "90,40", "90,80")
        crtez = Kanali.Pokreni("CALL Module1.rekonekt_okna", Kanali.Rucka(crtez, "start=90,40,0 end=60,40,0"), Kanali.Rucka(crtez, "pos=30,80,0", """REVIZIJSKO OKNO"""))
        Assert.Empty(Kanali.Redovi(crtez, "ESS_KANAL_3"))
    End Sub

    <Fact>
    Public Sub OdbijaObjektKojiNijeOkno()
        Dim crtez = Kanali.DvaKanala()
        Dim cijev = Kanali.Rucka(crtez, "1000=CIJEV")
        Dim posli = Kanali.Pokreni("CALL Module1.micanje_objekta", cijev, "ESC")
        Assert.Equal(crtez, posli)
        Assert.Equal(crtez, Kanali.Pokreni("CALL Module1.rotacija_objekta", cijev, "ESC"))
        Assert.Contains("Niste oznacili dobar objekat:", HostProgram.Output.ToString())
    End Sub

    ' ESSbrisokna in a drawing in centimetres: the manholes after the erased one count their
    ' chainage in metres, and one just under a kilometre is labelled with 0 km.
    <Fact>
    Public Sub ObrisanoOknoUCentimetrimaStacionazaPodKilometrom()
        HostProgram.Load(GetType(UserControl1).Assembly)
        HostProgram.NewDocument()
        HostProgram.Execute("ESScad")
        HostProgram.Execute("CALL Module1.Pocetne_postavke")
        ESS_SIT = "cm"
        spremi_postavke()
        Dim crtez = Kanali.Crtaj("Dugi", "1000,0", "2000,0", "100960,0", "101000,0")
        crtez = Kanali.Pokreni("CALL Module1.brisanje_okna", Kanali.Rucka(crtez, "pos=2000,0,0", """REVIZIJSKO OKNO"""))
        Assert.Single(Kanali.Redovi(crtez, "1000=RO3 1000=100 1000=100 1000=999.6 "))
        Dim db = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim ime = Kanali.Redovi(crtez, "block=ESSOroT_").First(Function(l) l.Contains("pos=100960,0,0")).Split(" "c).First(Function(d) d.StartsWith("block=")).Substring(6)
            Dim bt = CType(tr.GetObject(db.BlockTableId, Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.BlockTable)
            Dim btr = CType(tr.GetObject(bt(ime), Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.BlockTableRecord)
            Assert.Contains("0+999.60", btr.Cast(Of Teigha.DatabaseServices.ObjectId)().Select(Function(id) tr.GetObject(id, Teigha.DatabaseServices.OpenMode.ForRead)).OfType(Of Teigha.DatabaseServices.DBText)().Select(Function(t) t.TextString))
        End Using
    End Sub

    ' ESSspec on a DN/ID pipe whose record holds SN 12, a maker of its own and a note with a
    ' comma, then the form's Button3 on that pipe: the form shows the record's SN and maker, and
    ' all three are written back as they were. Form1 is one for the session; it starts from the
    ' DN/OD basis, where an earlier pipe may leave it.
    <Fact>
    Public Sub UredjivanaCijevZadrzavaSvojSNProizvodacaINapomenu()
        Dim crtez = Kanali.DvaKanala()
        Dim cijev = Kanali.Rucka(crtez, "LINE layer=ESS_KANAL_2 ")
        Dim oib = Kanali.Red(crtez, cijev).Split({"1000="}, StringSplitOptions.None)(1).Trim()
        Using tr = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Dim zapis = tr.GetObject(Module2.nadi_objekt_kanala(oib), Teigha.DatabaseServices.OpenMode.ForWrite)
            Module2.upisi_podatak(zapis, "ESScad", 3, "MOJ")
            Module2.upisi_podatak(zapis, "ESScad", 6, "12")
            Module2.upisi_podatak(zapis, "ESScad", 26, "dionica 2, lijevo")
            Module2.upisi_podatak(zapis, "ESScad", 30, "ID")
            tr.Commit()
        End Using
        frm_cijev.RadioButton1.Checked = True
        frm_cijev.RadioButton5.Checked = True
        Dim vidjeno As String = Nothing
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form1,
            Sub(f)
                vidjeno = frm_cijev.ComboBox1.Text & " " & frm_cijev.NumericUpDown1.Value
                ' The label options, which Button3 passes on to the palette, as the palette has them.
                frm_cijev.CheckBox1.Checked = mypalleteWD.CheckBox3.Checked
                frm_cijev.CheckBox2.Checked = mypalleteWD.CheckBox4.Checked
                frm_cijev.CheckBox3.Checked = mypalleteWD.CheckBox5.Checked
                frm_cijev.Button3.PerformClick()
            End Sub)
        crtez = Kanali.Pokreni("CALL Module1.Specifikacija", cijev, cijev)
        Assert.Equal("MOJ 12", vidjeno)
        Assert.Contains("1000=CIJEV 1000=MOJ 1000=PVC 1000=250 1000=12 ", Kanali.Red(crtez, cijev))
        Assert.Contains(" 1000=""dionica 2, lijevo"" ", Kanali.Red(crtez, cijev))
    End Sub

End Class
