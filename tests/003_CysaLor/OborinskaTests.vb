Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Host
Imports CysaLor
Imports Xunit

Public Class OborinskaTests
    Public Sub New()
        HostProgram.Load(GetType(Form_pos).Assembly)
        Kanal.Otvori()
    End Sub

    ' H_OB as the user runs it: step 1 with automatic sizing and the given minimum profile, fill
    ' and maximum velocity (145.1 l/s/ha, 1 mm, 0.5 m/s as offered), "Dalje >>"; step 2 with
    ' areas 0.3, 0.4, 0.5 ha and c 0.9, 0.7, 0.8 for C1 (at the outlet), C2, C3. The rows' Q, DN,
    ' h/D, v.
    Private Function Dimenzioniraj(minimum As Decimal, ispunjenost As Decimal, vmax As Decimal) As List(Of String())
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form_pos,
            Sub(f)
                Dim korak1 = DirectCast(f, Form_pos)
                korak1.CheckBox1.Checked = True
                korak1.NumericUpDown3.Value = minimum
                korak1.NumericUpDown4.Value = ispunjenost
                korak1.NumericUpDown7.Value = vmax
                korak1.Button2.PerformClick()
            End Sub)
        Dim redovi = Kanal.Korak2({"0.3", "0.4", "0.5"}, {"0.9", "0.7", "0.8"})
        HostProgram.Execute("H_OB")
        Return redovi
    End Function

    ' By hand: each pipe carries its own area and those upstream of it: C3 145.1 * 0.5 * 0.8 =
    ' 58.04, C2 145.1 * 0.68 = 98.67, C1 145.1 * 0.95 = 137.85 l/s. Full PP OD pipes at 1 %
    ' (Prandtl-Colebrook, k 1 mm): 250 (ID 231) 51.9, 315 (ID 291) 95.7, 400 (ID 369.6) 180.2 l/s.
    ' So C3 gets 315 (Q/Qf 0.61, h/D 56.8 %), C2 and C1 400 (0.55 and 0.77: 53.1 and 67.5 %).
    <Fact>
    Public Sub SizesEachPipeForItsRationalFlowAndWritesTheDrawing()
        Dim redovi = Dimenzioniraj(160, 70, 5)
        Assert.Equal({"137.85", "98.67", "58.04"}, redovi.Select(Function(r) r(0)))
        Assert.Equal({"400", "400", "315"}, redovi.Select(Function(r) r(1)))
        Assert.Equal({"67.5", "53.1", "56.8"}, redovi.Select(Function(r) r(2)))
        Assert.Contains("1000=PP 1000=400", Kanal.Linija("1000=CIJEV", "end=0,0,0 "))
        Assert.Contains("1000=12 1000=OD", Kanal.Linija("1000=CIJEV", "end=100,0,0 "))
        ' The profile: C3's (C...06) size label; the trench depth at RO2 (R...03), below its marker
        ' at -45, to the end of C1's trench line lowered by the wall 15.2 - 5 mm: -45 + 46.6152.
        Assert.Contains("text=DN315", Kanal.Linija("1000=C151220266504106 1000=TDN"))
        Assert.Contains("text=1.62", Kanal.Linija("1000=R151220266504103 1000=TDIL"))
        Assert.DoesNotContain("ElneVo_DIONICA", HostProgram.DumpText())
    End Sub

    <Fact>
    Public Sub MinimumProfileAboveEveryNeedGivesEveryPipeTheMinimum()
        Assert.Equal({"500", "500", "500"}, Dimenzioniraj(500, 70, 5).Select(Function(r) r(1)))
    End Sub

    <Fact>
    Public Sub FillAndVelocityLimitsChooseLargerProfiles()
        ' At most 50 % full: C3 needs 400 (39.7 %), C2 and C1 500 (38.1 and 45.8 %).
        Assert.Equal({"500", "500", "400"}, Dimenzioniraj(160, 50, 5).Select(Function(r) r(1)))
        Kanal.Otvori()
        ' At most 1.58 m/s: C3's 315 runs 1.50; no size keeps C2 and C1 that slow (400: 1.71 and
        ' 1.80, 500: 1.72 and 1.86), so they keep the smallest within the fill, marked.
        Dim redovi = Dimenzioniraj(160, 70, 1.58D)
        Assert.Equal({"400", "400", "315"}, redovi.Select(Function(r) r(1)))
        Assert.Equal({True, True, False}, redovi.Select(Function(r) r(3).EndsWith("!")))
    End Sub

    ' A drawing whose channel marker lists "1;": step 2 offers channel 1 alone, and no settings record
    ' is made for an empty channel number.
    <Fact>
    Public Sub ChannelListEndingInASeparatorOffersItsChannelsOnly()
        Dim crtez = IO.Path.Combine(IO.Path.GetTempPath(), "kanal" & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllText(crtez, HostProgram.DumpText().Replace("1001=ESScad_KANAL 1000=1" & vbLf, "1001=ESScad_KANAL 1000=1;" & vbLf))
        HostProgram.Open(crtez)
        Dim kanali As New List(Of String)
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form_pos, Sub(f) DirectCast(f, Form_pos).Button2.PerformClick())
        FileDialogs.WhenShown(Function(f) f.Name = "Form_h1",
            Sub(f)
                kanali.AddRange(DirectCast(f.Controls("ComboBox1"), ComboBox).Items.Cast(Of String)())
                DirectCast(f.Controls("Button1"), Button).PerformClick()
            End Sub)
        HostProgram.Execute("H_OB")
        Assert.Equal({"Kanal_1"}, kanali)
        Assert.DoesNotContain("ESScad_KANAL_POSTAVKE_ ", HostProgram.DumpText())
    End Sub
End Class
