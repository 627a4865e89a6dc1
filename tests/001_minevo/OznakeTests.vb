Imports System.Windows.Forms
Imports Bricscad.Host
Imports minevo
Imports Teigha.DatabaseServices
Imports Xunit

' Labels and specifications on the two-channel drawing (Kanali.DvaKanala), each job by the lines
' its command runs after the licence check: ESStekst, ESStekstoic, ESStekstoic2, ESSspecmat,
' ESSspec, ESStablicaro (tablicaro1) and ESSspeckota.
Public Class OznakeTests

    ' Runs f on the object of the given handle in a committed transaction.
    Private Shared Sub Objekt(rucka As String, f As Action(Of Transaction, DBObject))
        Dim db = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            f(tr, tr.GetObject(ms.Cast(Of ObjectId)().First(Function(id) id.Handle.ToString() = rucka), OpenMode.ForWrite))
            tr.Commit()
        End Using
    End Sub

    <Fact>
    Public Sub LabelsCarryTheRecordsValues()
        Dim crtez = Kanali.DvaKanala()
        ' ESStekst: RO2's cover level and invert on a shelf at the picked point, led from RO2.
        crtez = Kanali.Pokreni("CALL Module1.tekstokna_KT_I_KN", Kanali.Rucka(crtez, "1000=RO2 "), "35,45")
        Assert.Single(Kanali.Redovi(crtez, "start=30,40,0 end=35,45,0 1001=ESScad"))
        Assert.Single(Kanali.Redovi(crtez, "text=KT=100.00 "))
        Assert.Single(Kanali.Redovi(crtez, "text=KN=98.50 "))

        ' ESStekstoic: RO3's erased name and chainage marker is drawn again; a pipe's labels
        ' are written anew.
        Objekt(Kanali.Rucka(crtez, "block=ESSOroT_", "pos=60,40,0"), Sub(tr, o) o.Erase())
        crtez = Kanali.Pokreni("CALL Module1.tekstokna_i_cijevi", Kanali.Rucka(crtez, "1000=RO3 "))
        Objekt(Kanali.Rucka(crtez, "block=ESSOroT_", "pos=60,40,0"),
            Sub(tr, o)
                Dim blok As BlockTableRecord = tr.GetObject(CType(o, BlockReference).BlockTableRecord, OpenMode.ForRead)
                Dim tekstovi = blok.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of DBText)().Select(Function(t) t.TextString)
                Assert.Contains("RO3", tekstovi)
                Assert.Contains("0+080.00", tekstovi)
            End Sub)
        Dim duljina = Kanali.Rucka(crtez, "text=L=30.00m ")
        crtez = Kanali.Pokreni("CALL Module1.tekstokna_i_cijevi", Kanali.Rucka(crtez, "LINE layer=ESS_KANAL_1 ", "30,40,0", "60,40,0"))
        Assert.NotEqual(duljina, Kanali.Rucka(crtez, "text=L=30.00m "))
        Assert.Single(Kanali.Redovi(crtez, "text=L=30.00m "))

        ' ESStekstoic2 on two pipes, with the palette's Tekst ticked, then on ALL, label lines
        ' selected too, with it not ticked (labels erased).
        Try
            mypalleteWD.CheckBox3.Checked = True
            crtez = Kanali.Pokreni("CALL Module1.tekst_vise_cijevi", Kanali.Rucka(crtez, "LINE layer=ESS_KANAL_1 ", "0,0,0") & " " & Kanali.Rucka(crtez, "LINE layer=ESS_KANAL_2 ", "30,80,0"))
            Assert.Single(Kanali.Redovi(crtez, "text=L=50.00m "))
            Assert.Single(Kanali.Redovi(crtez, "text=L=40.00m "))
            Assert.Equal(3, Kanali.Redovi(crtez, "text=DN250 ").Length)
            mypalleteWD.CheckBox3.Checked = False
            crtez = Kanali.Pokreni("CALL Module1.tekst_vise_cijevi", "ALL")
            Assert.Empty(Kanali.Redovi(crtez, "_T_CIJEVI"))
        Finally
            ' As ESScad set it, for the tests after this one.
            mypalleteWD.CheckBox3.Checked = True
        End Try
    End Sub

    ' ESSspecmat sums the pipes' plan lengths by material and size and counts the manholes; a
    ' selection with no manhole or pipe draws nothing and asks no point.
    <Fact>
    Public Sub BillOfMaterialsSumsPipesAndCountsManholes()
        Dim crtez = Kanali.DvaKanala()
        Dim prije = Kanali.Pokreni("CALL Module1.spec_materijala", Kanali.Rucka(crtez, "text=L=50.00m ") & " " & Kanali.Rucka(crtez, "block=ESSOroT_"))
        Assert.Equal(crtez, prije)

        crtez = Kanali.Pokreni("CALL Module1.spec_materijala", "ALL", "100,100")
        Assert.Single(Kanali.Redovi(crtez, "text=""SPECIFIKACIJA MATERIJALA"""))
        Assert.Contains("pos=100.875,99.125,0 text=""Cijev PVC DN/OD 250 mm, SN8""", crtez)
        Assert.Contains("pos=108.625,99.125,0 text=120.00 ", crtez)
        Assert.Contains("pos=100.875,98.625,0 text=""Revizijsko okno fi100 cm""", crtez)
        Assert.Contains("pos=108.625,98.625,0 text=4 ", crtez)
    End Sub

    ' ESSspec fills the edit-mode data the manhole dialog (Form2) and the pipe dialog (Form1) read.
    <Fact>
    Public Sub SpecificationSetsTheEditModeData()
        Dim crtez = Kanali.DvaKanala()
        Dim ro2 = Kanali.Rucka(crtez, "1000=RO2 ")
        Dim vidjeno As String = ""
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form2,
            Sub(f)
                vidjeno = String.Join(" ", podatak5_c, podatak9_c, podatak22_c, layer_specifikacija_public, spec_tip_ro, spec_broj_ro, frm_insro.RadioButton6.Checked, CDbl(frm_insro.NumericUpDown3.Value), CDbl(frm_insro.NumericUpDown5.Value))
                f.Close()
            End Sub)
        Kanali.Pokreni("CALL Module1.Specifikacija", ro2)
        Assert.Equal("RO2 98.5 1;2 ESS_KANAL_1 1 3 True 100 98.5", vidjeno)
        Assert.Equal(ro2, Specifikacija_id.Handle.ToString())

        FileDialogs.WhenShown(Function(f) TypeOf f Is Form1,
            Sub(f)
                vidjeno = String.Join(" ", podatak2_c, podatak5_c, G_PODATAK_5_CI, G_PODATAK_DEB_CIJEV_ID, b_crtanje_cijevi, frm_cijev.ComboBox3.Text, CDbl(frm_cijev.NumericUpDown3.Value))
                f.Close()
            End Sub)
        Kanali.Pokreni("CALL Module1.Specifikacija", Kanali.Rucka(crtez, "LINE layer=ESS_KANAL_2 ", "30,80,0"))
        Assert.Equal("CIJEV 250 0 5 False 250 5", vidjeno)
    End Sub

    ' ESStablicaro: a row per manhole of the drawing, its outgoing pipe c1 toward the outlet ("0"
    ' at the outlet), then its incoming ones, a branch's among them; Ispisi places one page per 8
    ' rows at the picked point.
    <Fact>
    Public Sub ManholeTableFromTheDrawingOnePagePerEightRows()
        Kanali.DvaKanala()
        Kanali.Crtaj("Treci", "100,0", "110,0", "120,0", "130,0", "140,0", "150,0")
        Dim redovi As String() = Nothing
        FileDialogs.WhenShown(Function(f) TypeOf f Is tablicaro1,
            Sub(f)
                Dim t = CType(f, tablicaro1)
                redovi = Enumerable.Range(0, t.ListView1.Items.Count).Select(Function(i) String.Join(" ", t.ListView1.Items(i).Text, t.ListBox1.Items(i), t.ListBox3.Items(i), t.ListBox4.Items(i), t.ListBox5.Items(i))).ToArray()
                HostProgram.Input.Enqueue("200,0")
                t.Button2.PerformClick()
            End Sub)
        Dim crtez = Kanali.Pokreni("SHOW tablicaro1")
        Assert.Equal(10, redovi.Length)
        Assert.StartsWith("RO1 100 0 0;0.927295218", redovi(0))
        Assert.StartsWith("RO2 100 0;4.068887871", redovi(1))
        Assert.Contains(";233;250;ESS_KANAL_1 0;0;0;250;ESS_KANAL_1 0;1.5707963", redovi(1))
        Assert.EndsWith(";90;250;ESS_KANAL_2", redovi(1))
        Assert.StartsWith("RO3 100 0;3.14159265", redovi(2))
        Assert.EndsWith(";180;250;ESS_KANAL_1 0 0", redovi(2))
        Assert.Equal(2, Kanali.Redovi(crtez, "text=OZNAKA ").Length)
        Assert.Single(Kanali.Redovi(crtez, "text=OZNAKA "), Function(l) l.Contains("align=245.2"))
        Assert.Equal(10, Kanali.Redovi(crtez, "text=""H= ").Length)
        Assert.Contains("text=""H= 1.5m""", crtez)
        Assert.Contains("text=""y= 40""", crtez)
        Assert.Contains("text=""KP= 100.00""", crtez)
    End Sub

    ' ESSspeckota: RO2's KT marker in the profile takes a typed level; the record, the marker and
    ' the ESStekst label follow.
    <Fact>
    Public Sub LevelTypedAtAProfileMarkerGoesToTheManhole()
        Dim crtez = Kanali.DvaKanala()
        crtez = Kanali.Pokreni("CALL Module1.tekstokna_KT_I_KN", Kanali.Rucka(crtez, "1000=RO2 "), "35,45")
        crtez = Kanali.Pokreni("CALL crtanje_uzduznog_module.crtaj_uzduzni", Kanali.Rucka(crtez, "LINE layer=ESS_KANAL_1 ", "0,0,0"), "0,-100")
        Dim oib = Kanali.Redovi(crtez, "1000=RO2 ")(0).Split({"1001=ESScad 1000="}, StringSplitOptions.None)(1).Split(" "c)(0)
        Dim kt = Kanali.Rucka(crtez, "block=ESSO_KT ", "1000=" & oib & " 1000=KT ")
        Dim prije = Kanali.Redovi(crtez, kt & " INSERT")(0)
        FileDialogs.WhenShown(Function(f) f.GetType() Is GetType(Form) AndAlso f.Text = "ElneVo",
            Sub(f)
                f.Controls.OfType(Of TextBox)().First().Text = "101.5"
                f.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
            End Sub)
        crtez = Kanali.Pokreni("CALL Module1.specifikacija_kota", kt)
        Assert.Contains("1000=RO2 1000=100 1000=101.5 1000=50 1000=98.5 ", crtez)
        Assert.NotEqual(prije, Kanali.Redovi(crtez, kt & " INSERT")(0))
        Assert.Single(Kanali.Redovi(crtez, "text=KT=101.50 "))
    End Sub
End Class
