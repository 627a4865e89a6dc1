Imports System.IO
Imports Bricscad.Host
Imports minevo
Imports Xunit

' Cross sections, behind the GEOMODUL commands' licence check: installations drawn with Form_pop1
' (ESSpop1-3), a numbered section through the two channels (ESSpop4, section line (20,70)-(50,30)
' drawn at (100,0)) and its crossings labelled from the section's pointer (ESSpop5, ESSpop6).
Public Class PoprecniTests
    Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ' Form_pop1 as ESSpop1 (0), ESSpop2 (1) or ESSpop3 (2) shows it, Crtaj clicked, then the points
    ' or the pick.
    Private Shared Sub Instalacija(naredba As Integer, ParamArray unos As String())
        For Each u In unos
            HostProgram.Input.Enqueue(u)
        Next
        PUBLIC_POPRECNI_NAREDBA_INT = naredba
        frm_pop1.Text = {"Crtaj instalaciju ili objekt kao Polyliniju", "Crtaj instalaciju ili objekt kao liniju", "Konvertiraj instalaciju ili objekt u Polyliniju"}(naredba)
        frm_pop1.Button2.Text = If(naredba = 2, "Oznaci", "Crtaj")
        frm_pop1.GroupBox2.Enabled = naredba <> 1
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form_pop1, Sub(f) frm_pop1.Button2.PerformClick())
        HostProgram.Execute("SHOW Module1.frm_pop1")
    End Sub

    ' ESSpop4's lines after its check: section 1 through channel 2's pipe (the zero station), channel
    ' 1's second pipe and the installations given.
    Private Shared Function Presjek(ParamArray instalacije As String()) As String
        Dim sporedna = Kanali.Rucka(HostProgram.DumpText(), "LINE layer=ESS_KANAL_2 ", "1000=CIJEV")
        For Each u In {"1", sporedna, String.Join(" ", {Kanali.Rucka(HostProgram.DumpText(), "LINE layer=ESS_KANAL_1 ", "1000=CIJEV", "60,40,0"), sporedna}.Concat(instalacije)), "20,70", "50,30", "100,0"}
            HostProgram.Input.Enqueue(u)
        Next
        HostProgram.Execute("CALL Module1.Pocetne_postavke")
        HostProgram.Execute("CALL Module2.poprecni")
        Return HostProgram.DumpText()
    End Function

    ' ESSpop1 draws a polyline 1.20 m deep, ESSpop2 a line between two 3D points, ESSpop3 turns that
    ' line into a polyline; each on CP_INST_vodovod with its DN under ESScad_INSTALACIJE.
    <Fact>
    Public Sub InstallationsDrawnAsPolylineOrLineAndConverted()
        Kanali.DvaKanala()
        Instalacija(0, "10,60", "50,70", "ESC")
        Instalacija(1, "30,30,98", "50,50,99")
        Dim linija = Kanali.Redovi(HostProgram.DumpText(), "CP_INST_")
        Assert.Equal(2, linija.Length)
        Assert.Contains("LWPOLYLINE layer=CP_INST_vodovod color=256 closed=0 elev=-1.2 v=10,60,0,0,0 v=50,70,0,0,0 1001=ESScad_INSTALACIJE 1000=110", linija(0))
        Assert.Contains("LINE layer=CP_INST_vodovod color=256 start=30,30,98 end=50,50,99 1001=ESScad_INSTALACIJE 1000=110", linija(1))
        Instalacija(2, linija(1).Split(" "c)(0))
        Dim poli = Kanali.Redovi(HostProgram.DumpText(), "CP_INST_")
        Assert.Equal(2, poli.Length)
        Assert.Contains("LWPOLYLINE layer=CP_INST_vodovod color=256 closed=0 elev=-1.2 v=30,30,0,0,0 v=50,50,0,0,0 1001=ESScad_INSTALACIJE 1000=110", poli(1))
    End Sub

    ' The table and scale (levels 94..101, the pointer at level 93), the section line with its marks,
    ' the terrain from the manholes (100.00) and each crossing: station from the zero pipe, terrain,
    ' level. Pipes take the invert between their manholes, the polyline its depth under the terrain,
    ' the line its own levels at the crossing (98 + 1 x 16.16 / 28.28).
    <Fact>
    Public Sub SectionWithTableScaleTerrainAndCrossingsAtTheirLevels()
        Kanali.DvaKanala()
        Instalacija(0, "10,60", "50,70", "ESC")
        Instalacija(1, "30,30,98", "50,50,99")
        Dim crtez = Presjek(Kanali.Rucka(HostProgram.DumpText(), "LWPOLYLINE", "CP_INST_"), Kanali.Rucka(HostProgram.DumpText(), " LINE layer=CP_INST_"))
        Assert.Single(Kanali.Redovi(crtez, "text=""Poprecni presjek: 1-1"""))
        Assert.Equal(8, Kanali.Redovi(crtez, " color=50 ").Count(Function(l) l.Contains(" hmode=2 ")))
        Assert.Single(Kanali.Redovi(crtez, "block=ESSO_POINTER pos=96.0000"), Function(l) l.EndsWith("1001=ElneVo_POP_POINTER 1000=93 1000=1 1000=0 1000=POINTER 1000=93 1000=0"))
        Assert.Single(Kanali.Redovi(crtez, "LINE layer=ESS_OZNAKA_POP_PROFILA color=256 start=20,70,0 end=50,30,0"))
        Assert.Equal(2, Kanali.Redovi(crtez, "TEXT layer=ESS_OZNAKA_POP_PROFILA").Length)
        Assert.Single(Kanali.Redovi(crtez, "LWPOLYLINE layer=0 color=3 closed=0 elev=0 v=100,7,0,0,0 v=116.67,7,0,0,0 v=137.5,7,0,0,0 v=150,7,0,0,0"))
        Dim redovi = Function(sloj As String) Kanali.Redovi(crtez, "TEXT layer=" & sloj & " ").Select(Function(l) l.Split({" text="}, StringSplitOptions.None)(1).Split({" height"}, StringSplitOptions.None)(0)).ToArray()
        Assert.Equal({"""Sporedni DN250""", "0.00m", "100.00", "98.67"}, redovi("ESS_KANAL_2"))
        Assert.Equal({"""Glavni DN250""", "20.83m", "100.00", "98.62"}, redovi("ESS_KANAL_1"))
        Assert.Equal({"""vodovod DN110""", "19.04m", "100.00", "98.57", """vodovod DN110""", "-8.78m", "100.00", "98.80"}, redovi("CP_INST_vodovod"))
        Assert.Single(Kanali.Redovi(crtez, "ELLIPSE layer=ESS_KANAL_2 color=256 center=116.67,5.78"), Function(l) l.Contains("major=0,0.12,0"))
        Assert.Single(Kanali.Redovi(crtez, "ELLIPSE layer=CP_INST_vodovod color=256 center=107.89,5.85"))
    End Sub

    ' With the 3D terrain on, the terrain line samples the designed terrain (z = 100 + 0.05x + 0.02y)
    ' along the section and each crossing's terrain is the model's at that point.
    <Fact>
    Public Sub TerrainFromTheModelIn3D()
        Kanali.DvaKanala()
        Instalacija(0, "10,60", "50,70", "ESC")
        Dim put = Path.Combine(Path.GetTempPath(), "poprecni" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(put, Text.RegularExpressions.Regex.Replace(HostProgram.DumpText(), "(?m)^[0-9A-F]+ ", "") & vbLf & String.Join(vbLf, From x In {-10, 10, 30, 50, 70} From y In {-10, 10, 30, 50, 70, 90} Select String.Format(Inv, "POINT pos={0},{1},{2}", x, y, 100 + 0.05 * x + 0.02 * y)))
        HostProgram.Open(put)
        HostProgram.Input.Enqueue("ALL")
        HostProgram.Execute("CALL Class_tri.ESSTriangulate_uredeni_teren")
        HostProgram.Execute("CALL Module1.Pocetne_postavke")
        ESS_3D_TEREN = 1
        spremi_postavke()
        HostProgram.Execute("SHOW Form_Progress")
        Dim crtez = Presjek(Kanali.Rucka(HostProgram.DumpText(), "LWPOLYLINE", "CP_INST_"))
        ESS_3D_TEREN = 0
        Dim teren = Assert.Single(Kanali.Redovi(crtez, "LWPOLYLINE layer=0 color=3 "))
        Assert.Equal(101, teren.Split({" v="}, StringSplitOptions.None).Length - 1)
        Assert.Contains(" v=100,9.4", teren)
        Assert.Single(Kanali.Redovi(crtez, "TEXT layer=ESS_KANAL_2 "), Function(l) l.Contains("text=102.63 "))
        Assert.Single(Kanali.Redovi(crtez, "TEXT layer=ESS_KANAL_1 "), Function(l) l.Contains("text=102.92 "))
        Assert.Equal(2, Kanali.Redovi(crtez, "TEXT layer=CP_INST_vodovod ").Count(Function(l) l.Contains("text=102.51 ") Or l.Contains("text=101.31 ")))
    End Sub

    ' ESSpop5 writes the level of each picked point of the section (pointer's level + height above
    ' it), until ESC; ESSpop6 one "KN = " label with its leader. A manhole is no pointer: asked again.
    <Fact>
    Public Sub CrossingsLabelledFromTheSectionsPointer()
        Kanali.DvaKanala()
        Instalacija(0, "10,60", "50,70", "ESC")
        Presjek(Kanali.Rucka(HostProgram.DumpText(), "LWPOLYLINE", "CP_INST_"))
        Dim pokazivac = Kanali.Rucka(HostProgram.DumpText(), "block=ESSO_POINTER")
        For Each u In {Kanali.Rucka(HostProgram.DumpText(), "INSERT layer=ESS_KANAL_1 ", "pos=60,40,0"), pokazivac, "116.67,5.6667", "116.5,12", "137.5,7", "137.3,12", "ESC"}
            HostProgram.Input.Enqueue(u)
        Next
        HostProgram.Execute("CALL Module2.pop5_sub")
        For Each u In {pokazivac, "107.89,5.8", "110,12"}
            HostProgram.Input.Enqueue(u)
        Next
        HostProgram.Execute("CALL Module2.pop6_sub")
        Dim crtez = HostProgram.DumpText()
        Assert.Single(Kanali.Redovi(crtez, "TEXT layer=0 color=7 pos=0,0,0 text=98.67 height=0.2 rot=1.57"), Function(l) l.Contains("align=116.3,12,0"))
        Assert.Single(Kanali.Redovi(crtez, "TEXT layer=0 color=7 pos=0,0,0 text=100.00 height=0.2 rot=1.57"))
        Assert.Single(Kanali.Redovi(crtez, "TEXT layer=0 color=7 pos=0,0,0 text=""KN = 98.80"" height=0.15 rot=0 "))
        Assert.Single(Kanali.Redovi(crtez, "LINE layer=0 color=7 start=107.89,5.8,0 end=110,12,0"))
        Assert.Single(Kanali.Redovi(crtez, "LINE layer=0 color=7 start=110,12,0 end=111,12,0"))
    End Sub
End Class
