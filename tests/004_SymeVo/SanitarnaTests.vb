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
        ' 20 % foreign water.
        Dim redovi = Dimenzioniraj(Sub(f)
                                       f.RadioButton2.Checked = True : f.NumericUpDown5.Value = 20000
                                       f.RadioButton4.Checked = True : f.RadioButton1.Checked = True
                                   End Sub, {"0", "0", "0"}, {"0", "0", "0"})
        Assert.Equal({"46.21", "84.16", "118.85"}, redovi.Select(Function(r) r(0)))
        Assert.Equal({"250", "400", "400"}, redovi.Select(Function(r) r(1)))
        Assert.Contains("1000=PVC 1000=250", Kanal.Linija("1000=C1 1000=CIJEV"))
        Assert.Contains("text=DN400", Kanal.Linija("1000=C3 1000=TDN"))
    End Sub

    <Fact>
    Public Sub DensityForeignWaterPerHectareAndIndustryMakeTheFlow()
        ' 100 inhabitants/ha, factor 2, industry x 1.5, 0.5 l/s per ha: pipe 1 (2 ha, 1 l/s)
        ' 200 * 180 / 86400 * 2 + 1.5 + 1 = 3.33.
        Dim redovi = Dimenzioniraj(Sub(f)
                                       f.RadioButton3.Checked = True : f.NumericUpDown1.Value = 100
                                       f.RadioButton5.Checked = True : f.NumericUpDown4.Value = 0.5D
                                       f.RadioButton6.Checked = True : f.NumericUpDown11.Value = 2
                                       f.NumericUpDown12.Value = 1.5D
                                   End Sub, {"2", "3", "4"}, {"1", "0", "2"})
        Assert.Equal({"3.33", "6.08", "12.75"}, redovi.Select(Function(r) r(0)))
    End Sub

    ' H_OB_SAN: the stormwater step 1 as offered, then the sanitary step 1 (100 inhabitants/ha,
    ' factor 2, no foreign water); column 8 is c. Each pipe carries both flows: H_OB's rational
    ' flows plus 30, 70, 120 inhabitants * 180 / 86400 * 2.
    <Fact>
    Public Sub CombinedSewerAddsTheStormwaterAndSanitaryFlows()
        FileDialogs.WhenShown(Function(f) TypeOf f Is CysaLor.Form_pos, Sub(f) DirectCast(f, CysaLor.Form_pos).Button2.PerformClick())
        Dim redovi = Dimenzioniraj(Sub(f)
                                       f.RadioButton3.Checked = True : f.NumericUpDown1.Value = 100
                                       f.RadioButton5.Checked = True : f.NumericUpDown4.Value = 0
                                       f.RadioButton6.Checked = True : f.NumericUpDown11.Value = 2
                                   End Sub, {"0.3", "0.4", "0.5"}, {"0.9", "0.7", "0.8"}, "H_OB_SAN")
        Assert.Equal({"39.31", "80.10", "138.35"}, redovi.Select(Function(r) r(0)))
    End Sub
End Class
