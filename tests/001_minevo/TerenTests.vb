Imports System.IO
Imports System.Text.RegularExpressions
Imports Bricscad.ApplicationServices
Imports Bricscad.Host
Imports minevo
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Xunit

' The terrain model (Class_tri), behind the GEOMODUL commands' licence check: triangles from points,
' height texts, blocks or polyface meshes on a 4 x 4 grid (0..15, step 5) lying on the plane
' z = 100 + 0.1x + 0.2y; hiding, showing and erasing them; a WMS map background (Form_wms).
Public Class TerenTests
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "teren" & Guid.NewGuid().ToString("N"))
    Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    Public Sub New()
        HostProgram.Load(GetType(UserControl1).Assembly)
        Directory.CreateDirectory(dir)
    End Sub

    Private Shared Function Ravnina(x As Double, y As Double) As Double
        Return 100 + 0.1 * x + 0.2 * y
    End Function

    ' A new drawing holding the grid's points once for each kind of entity asked for.
    Private Sub Crtez(ParamArray vrste As String())
        Dim tocke = (From x In {0, 5, 10, 15} From y In {0, 5, 10, 15} Select String.Format(Inv, "{0},{1},{2}", x, y, Ravnina(x, y))).ToArray()
        Dim redovi As New List(Of String)
        For Each vrsta In vrste
            Select Case vrsta
                Case "POINT" : redovi.AddRange(tocke.Select(Function(t) "POINT pos=" & t))
                Case "TEXT" : redovi.AddRange(tocke.Select(Function(t) Regex.Replace(t, "^(.*),(.*),(.*)$", "TEXT layer=KOTE pos=$1,$2,0 text=$3 height=1 rot=0")))
                Case "INSERT" : redovi.AddRange(tocke.Select(Function(t) "INSERT block=KOTA pos=" & t & " rot=0 scale=1"))
                Case "PFACE" ' a four-corner face in each of the first four cells, two triangles in the others, vertices numbered from 1 down the columns
                    redovi.Add("PFACE " & String.Join(" ", tocke.Select(Function(t) "v=" & t)) & " " & String.Join(" ",
                        From i In {1, 2, 3, 5, 6, 7, 9, 10, 11} From f In If(i < 6, {$"{i},{i + 4},{i + 5},{i + 1}"}, {$"{i},{i + 4},{i + 5},0", $"{i},{i + 5},{i + 1},0"}) Select "f=" & f))
            End Select
        Next
        Dim put = Path.Combine(dir, String.Join("_", vrste) & ".txt")
        File.WriteAllLines(put, redovi)
        HostProgram.Open(put)
    End Sub

    Private Shared Sub Trianguliraj(rutina As String)
        HostProgram.Input.Enqueue("ALL")
        HostProgram.Execute("CALL Module1.Pocetne_postavke")
        HostProgram.Execute("CALL Class_tri." & rutina)
    End Sub

    Private Shared Function Plohe() As String()
        Return Kanali.Redovi(HostProgram.DumpText(), " 3DFACE ")
    End Function

    ' Each command's triangulation: the 18 triangles of the grid on its layer (in its colour), each
    ' corner at its point's height, and the height asked inside (for a mesh, in a four-corner face's
    ' second triangle) lying on the plane.
    <Theory>
    <InlineData("POINT", "ESSTriangulate_postojeci_teren", "CP_POSTOJECI_TEREN")>
    <InlineData("POINT", "ESSTriangulate_uredeni_teren", "CP_UREDENI_TEREN")>
    <InlineData("TEXT", "ESSTriangulate_postojeci_teren_TEKST", "CP_POSTOJECI_TEREN")>
    <InlineData("TEXT", "ESSTriangulate_uredeni_teren_tekst", "CP_UREDENI_TEREN")>
    <InlineData("INSERT", "ESSTriangulate_postojeci_teren_blok", "CP_POSTOJECI_TEREN")>
    <InlineData("INSERT", "ESSTriangulate_uredeni_teren_BLOK", "CP_UREDENI_TEREN")>
    <InlineData("PFACE", "ESStriangulate_postojeci_teren_pomocu_polyfacemesh", "CP_POSTOJECI_TEREN")>
    <InlineData("PFACE", "ESStriangulate_uredeni_teren_pomocu_polyfacemesh", "CP_UREDENI_TEREN")>
    Public Sub TrianglesOnTheTerrainLayerAtTheirPointsHeights(vrsta As String, rutina As String, lejer As String)
        Crtez(vrsta)
        Trianguliraj(rutina)
        Dim trokuti = Plohe()
        Assert.Equal(18, trokuti.Length)
        For Each p In trokuti
            Assert.Contains("layer=" & lejer & " ", p)
            For Each v As Match In Regex.Matches(p, "v=(\S+)")
                Dim k = v.Groups(1).Value.Split(","c).Select(Function(s) Double.Parse(s, Inv)).ToArray()
                Assert.Equal(Ravnina(k(0), k(1)), k(2), 9)
            Next
        Next
        Dim uredeni = lejer = "CP_UREDENI_TEREN"
        Dim tocka As New Point3d(7, 3, 0)
        Assert.Equal(Ravnina(7, 3), If(uredeni, Class_tri.visina_uredenog_terena_3d(tocka), Class_tri.visina_POSTOJECEG_terena_3d(tocka)), 9)
        Dim db = Application.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim sloj As LayerTableRecord = tr.GetObject(CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)(lejer), OpenMode.ForRead)
            Assert.Equal(If(uredeni, "yellow", "green"), sloj.Color.ColorNameForDisplay)
        End Using
    End Sub

    ' ESSKORIGIRAJTROKUT: the two terrain faces of a square, on its diagonal (0,0)-(10,10), turn onto
    ' the other diagonal, corners at their heights, and the heights asked follow. A face off the
    ' terrain's layers, two faces without a common edge, two whose quadrilateral is not convex (the
    ' new diagonal (0,0)-(20,30) passes beside (10,10)) and two of different terrains are refused
    ' with a warning: nothing changes.
    <Fact>
    Public Sub TwoTerrainFacesTurnedOntoTheOtherDiagonal()
        Dim put = Path.Combine(dir, "trokuti.txt")
        File.WriteAllLines(put, {
            "3DFACE layer=CP_UREDENI_TEREN v=0,0,100 v=10,0,101 v=10,10,105 v=10,10,105",
            "3DFACE layer=CP_UREDENI_TEREN v=0,0,100 v=10,10,105 v=0,10,102 v=0,10,102",
            "3DFACE layer=0 v=10,0,101 v=20,0,101 v=10,10,105 v=10,10,105",
            "3DFACE layer=CP_UREDENI_TEREN v=20,20,100 v=30,20,101 v=30,30,102 v=30,30,102",
            "3DFACE layer=CP_UREDENI_TEREN v=10,0,101 v=20,30,104 v=10,10,105 v=10,10,105",
            "3DFACE layer=CP_POSTOJECI_TEREN v=0,0,100 v=5,-10,99 v=10,0,101 v=10,0,101"})
        HostProgram.Open(put)
        HostProgram.Execute("CALL Module1.Pocetne_postavke")
        Dim prije = HostProgram.DumpText()
        Dim r = Plohe().Select(Function(p) p.Split(" "c)(0)).ToArray()
        Dim poruke As New List(Of String)
        For Each drugi In r.Skip(2)
            Dim poruka = Kanali.Poruka()
            Kanali.Pokreni("CALL Class_tri.korigiraj_trokut", r(0), drugi)
            poruke.Add(poruka())
        Next
        Assert.Equal(Enumerable.Repeat("ESScad - Upozorenje", 4), poruke)
        Assert.Equal(prije, HostProgram.DumpText())
        Kanali.Pokreni("CALL Class_tri.korigiraj_trokut", r(0), r(1))
        Assert.Equal({"layer=CP_UREDENI_TEREN color=256 v=10,0,101 v=10,10,105 v=0,10,102 v=0,10,102",
                      "layer=CP_UREDENI_TEREN color=256 v=10,0,101 v=0,10,102 v=0,0,100 v=0,0,100"},
                     Plohe().Take(2).Select(Function(p) p.Substring(p.IndexOf("layer="))))
        Assert.Equal(103.6, Class_tri.visina_uredenog_terena_3d(New Point3d(8, 8, 0)), 9)
    End Sub

    ' ESSsakrijdtm, ESSprikazidtm and ESSobrisidtm on both terrains. After the erase, with the terrain
    ' on, Form_Progress reads the terrain into memory again: no height is left.
    <Fact>
    Public Sub TerrainHiddenShownAndErased()
        Crtez("POINT", "TEXT")
        Trianguliraj("ESSTriangulate_postojeci_teren")
        Trianguliraj("ESSTriangulate_uredeni_teren_tekst")
        Assert.Equal(Ravnina(7, 3), Class_tri.visina_POSTOJECEG_terena_3d(New Point3d(7, 3, 0)), 9)
        HostProgram.Execute("CALL Class_tri.sakrij_3d_teren")
        Assert.Equal(36, Plohe().Count(Function(p) p.Contains(" visible=0 ")))
        HostProgram.Execute("CALL Class_tri.PRIKAZI_3d_teren")
        Assert.Equal(36, Plohe().Count(Function(p) Not p.Contains("visible=0")))
        HostProgram.Execute("CALL Class_tri.obrisi_3d_teren")
        Assert.Empty(Plohe())
        HostProgram.Execute("SHOW Form_Progress")
        Assert.Equal(0.0, Class_tri.visina_POSTOJECEG_terena_3d(New Point3d(7, 3, 0)))
    End Sub

    ' Form_wms filled in and Ucitaj clicked, then the area's corners given (the second by the jig).
    Private Shared Sub Wms(adresa As String, sloj As String)
        HostProgram.Input.Enqueue("0,0")
        HostProgram.Input.Enqueue("40,20")
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form_wms,
            Sub(f)
                Dim w = DirectCast(f, Form_wms)
                w.TextBox1.Text = adresa
                w.TextBox2.Text = sloj
                w.NumericUpDown1.Value = 200
                w.Button1.PerformClick()
            End Sub)
        HostProgram.Execute("SHOW Form_wms")
    End Sub

    ' ESSgeowms: the map of the area, asked for at 200 px wide, lies under the drawing on ESS_WMS. A
    ' layer the server lacks gets its service exception shown, and nothing drawn.
    <Fact>
    Public Sub WmsMapPutUnderTheGivenArea()
        Crtez("POINT")
        Using server As New Servers.WmsServer
            Wms(server.Adresa, "ortofoto")
            Assert.Contains("REQUEST=GetMap&LAYERS=ortofoto&STYLES=&SRS=EPSG%3A3765&BBOX=0,0,40,20&WIDTH=200&HEIGHT=100&", server.Zahtjevi.Single())
            Dim naslov = Kanali.Poruka()
            Wms(server.Adresa, "nema")
            Assert.Equal(2, server.Zahtjevi.Count)
            Assert.Equal("ESScad - Upozorenje", naslov())
        End Using
        Dim dump = HostProgram.DumpText()
        Dim slika = Assert.Single(Kanali.Redovi(dump, " IMAGE "))
        Assert.Contains("layer=ESS_WMS ", slika)
        Assert.Contains(" origin=0,0,0 u=40,0,0 v=0,20,0", slika)
        Assert.Equal(slika, dump.Split({vbLf}, StringSplitOptions.None)(0)) ' at the bottom of the draw order
        Using png = Drawing.Image.FromFile(Regex.Match(slika, "file=(\S+)").Groups(1).Value)
            Assert.Equal(New Drawing.Size(200, 100), png.Size)
        End Using
    End Sub

    ' ESSobrisidtm erases the terrain that ESSsakrijdtm hid, too.
    <Fact>
    Public Sub HiddenTerrainErased()
        Crtez("POINT")
        Trianguliraj("ESSTriangulate_postojeci_teren")
        HostProgram.Execute("CALL Class_tri.sakrij_3d_teren")
        HostProgram.Execute("CALL Class_tri.obrisi_3d_teren")
        Assert.Empty(Plohe())
    End Sub

    ' A second point at a corner's X and Y, at another height, is left out with a message: no face
    ' takes its height and no narrow triangle is warned of.
    <Theory>
    <InlineData("POINT pos={0},{1},{2}", "ESSTriangulate_postojeci_teren")>
    <InlineData("POINT pos={0},{1},{2}", "ESSTriangulate_uredeni_teren")>
    <InlineData("TEXT layer=KOTE pos={0},{1},0 text={2} height=1 rot=0", "ESSTriangulate_uredeni_teren_tekst")>
    <InlineData("INSERT block=KOTA pos={0},{1},{2} rot=0 scale=1", "ESSTriangulate_postojeci_teren_blok")>
    Public Sub APointAtTheSameXAndYIsLeftOut(oblik As String, rutina As String)
        Dim put = Path.Combine(dir, "dvije.txt")
        File.WriteAllLines(put, From t In {"0,0", "10,0", "0,10", "10,10", "10,10,150", "5,5"} Let k = t.Split(","c)
                                Select String.Format(Inv, oblik, k(0), k(1), If(k.Length > 2, CDbl(k(2)), Ravnina(CDbl(k(0)), CDbl(k(1))))))
        HostProgram.Open(put)
        HostProgram.Output.Clear()
        Trianguliraj(rutina)
        Assert.Contains("Ignorirane su tocke s istim koordinatama.", HostProgram.Output.ToString())
        Assert.DoesNotContain("uski trokut", HostProgram.Output.ToString())
        Assert.Equal(4, Plohe().Length)
        Assert.All(Plohe(), Sub(p) Assert.DoesNotContain(",150", p))
    End Sub

    ' A face upright over the diagonal, collinear in plan and first in the drawing, gives no height
    ' at its corner (5,5): the face behind it that holds the point does, on both terrains.
    <Fact>
    Public Sub HeightFromTheFaceBehindAnUprightOne()
        Dim put = Path.Combine(dir, "uspravna.txt")
        File.WriteAllLines(put, From lejer In {"CP_POSTOJECI_TEREN", "CP_UREDENI_TEREN"}
                                From v In {"0,0,100 v=10,10,100 v=5,5,110", "0,0,100 v=10,0,101 v=10,10,103", "0,0,100 v=10,10,103 v=0,10,102"}
                                Select "3DFACE layer=" & lejer & " v=" & v & v.Substring(v.LastIndexOf(" ")))
        HostProgram.Open(put)
        Assert.Equal(Ravnina(5, 5), Class_tri.visina_POSTOJECEG_terena_3d(New Point3d(5, 5, 0)), 9)
        Assert.Equal(Ravnina(5, 5), Class_tri.visina_uredenog_terena_3d(New Point3d(5, 5, 0)), 9)
    End Sub
End Class
