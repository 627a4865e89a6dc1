Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Host
Imports SymeVo
Imports Xunit

Public Class SanitarnaTests
    Public Sub New()
        HostProgram.Load(GetType(Form_pos).Assembly)
        Kanal.Otvori()
    End Sub

    ' H_SAN: step 1 filled by korak1 with automatic sizing ticked, "Dalje >>"; step 2 with the
    ' given areas and industrial flows. The rows' Q, DN, h/D, v.
    Private Function Dimenzioniraj(korak1 As Action(Of Form_pos), povrsine As String(), industrija As String(), Optional naredba As String = "H_SAN") As List(Of String())
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form_pos,
            Sub(f)
                Dim forma = DirectCast(f, Form_pos)
                forma.CheckBox1.Checked = True
                korak1(forma)
                forma.Button2.PerformClick()
            End Sub)
        Dim redovi = Kanal.Korak2(povrsine, industrija)
        HostProgram.Execute(naredba)
        Return redovi
    End Function

    <Fact>
    Public Sub SizesEachPipeForItsPopulationFlowAndWritesTheDrawing()
        ' 20000 inhabitants spread by length, 180 l/day each, automatic (Harmon) peaking factor,
        ' 20 % foreign water. By hand, C3 carries 6667: 13.89 l/s * (1 + 14 / (4 + 2.58) + 0.2) =
        ' 46.21; C2 13333: 27.78 * (2.83 + 0.2) = 84.16; C1 at the outlet all: 41.67 * (2.65 +
        ' 0.2) = 118.85. PP OD at 1 %: 315 carries 95.7 l/s full, 400 180.2.
        Dim redovi = Dimenzioniraj(Sub(f)
                                       f.RadioButton2.Checked = True : f.NumericUpDown5.Value = 20000
                                       f.RadioButton4.Checked = True : f.RadioButton1.Checked = True
                                   End Sub, {"0", "0", "0"}, {"0", "0", "0"})
        Assert.Equal({"118.85", "84.16", "46.21"}, redovi.Select(Function(r) r(0)))
        Assert.Equal({"400", "400", "315"}, redovi.Select(Function(r) r(1)))
        Assert.Contains("1000=PP 1000=400", Kanal.Linija("1000=CIJEV", "end=0,0,0 "))
        Assert.Contains("text=DN315", Kanal.Linija("1000=C151220266504106 1000=TDN"))
    End Sub

    <Fact>
    Public Sub DensityForeignWaterPerHectareAndIndustryMakeTheFlow()
        ' 100 inhabitants/ha, factor 2, industry x 1.5, 0.5 l/s per ha: C3 (4 ha, 2 l/s)
        ' 400 * 180 / 86400 * 2 + 3 + 2 = 6.67; C1 all 9 ha and 3 l/s: 3.75 + 4.5 + 4.5 = 12.75.
        Dim redovi = Dimenzioniraj(Sub(f)
                                       f.RadioButton3.Checked = True : f.NumericUpDown1.Value = 100
                                       f.RadioButton5.Checked = True : f.NumericUpDown4.Value = 0.5D
                                       f.RadioButton6.Checked = True : f.NumericUpDown11.Value = 2
                                       f.NumericUpDown12.Value = 1.5D
                                   End Sub, {"2", "3", "4"}, {"1", "0", "2"})
        Assert.Equal({"12.75", "9.42", "6.67"}, redovi.Select(Function(r) r(0)))
    End Sub

    ' H_OB_SAN: the stormwater step 1 as offered, then the sanitary step 1 (100 inhabitants/ha,
    ' factor 2, no foreign water); column 8 is c. Each pipe carries both flows: H_OB's rational
    ' flows plus 120, 90, 50 inhabitants * 180 / 86400 * 2.
    <Fact>
    Public Sub CombinedSewerAddsTheStormwaterAndSanitaryFlows()
        FileDialogs.WhenShown(Function(f) TypeOf f Is CysaLor.Form_pos, Sub(f) DirectCast(f, CysaLor.Form_pos).Button2.PerformClick())
        Dim redovi = Dimenzioniraj(Sub(f)
                                       f.RadioButton3.Checked = True : f.NumericUpDown1.Value = 100
                                       f.RadioButton5.Checked = True : f.NumericUpDown4.Value = 0
                                       f.RadioButton6.Checked = True : f.NumericUpDown11.Value = 2
                                   End Sub, {"0.3", "0.4", "0.5"}, {"0.9", "0.7", "0.8"}, "H_OB_SAN")
        Assert.Equal({"138.35", "99.05", "58.25"}, redovi.Select(Function(r) r(0)))
    End Sub

    ' Zatvori in the stormwater step 1 ends H_OB_SAN: the sanitary step 1 shows only when H_SAN
    ' runs after it.
    <Fact>
    Public Sub ClosingTheStormwaterStepEndsTheCombinedSewer()
        Dim prikazan = False
        FileDialogs.WhenShown(Function(f) TypeOf f Is CysaLor.Form_pos, Sub(f) DirectCast(f, CysaLor.Form_pos).Button1.PerformClick())
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form_pos,
            Sub(f)
                prikazan = True
                DirectCast(f, Form_pos).Button1.PerformClick()
            End Sub)
        HostProgram.Execute("H_OB_SAN")
        Dim u_H_OB_SAN = prikazan
        If Not prikazan Then HostProgram.Execute("H_SAN")
        Assert.False(u_H_OB_SAN)
        Assert.True(prikazan)
    End Sub
End Class
