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
    ' areas 0.3, 0.4, 0.5 ha and c 0.9, 0.7, 0.8. The rows' Q, DN, h/D, v.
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

    <Fact>
    Public Sub SizesEachPipeForItsRationalFlowAndWritesTheDrawing()
        Dim redovi = Dimenzioniraj(160, 70, 5)
        Assert.Equal({"39.18", "79.81", "137.85"}, redovi.Select(Function(r) r(0)))
        ' PP OD 315 would run 72.5 % full, so C2 gets 400.
        Assert.Equal({"250", "400", "400"}, redovi.Select(Function(r) r(1)))
        Assert.Contains("1000=PVC 1000=250", Kanal.Linija("1000=C1 1000=CIJEV"))
        Assert.Contains("1000=15.2 1000=OD", Kanal.Linija("1000=C2 1000=CIJEV"))
        Assert.Contains("text=DN400", Kanal.Linija("1000=C2 1000=TDN"))
        ' The trench depth at R3, the manhole after C2, follows C2's thicker wall.
        Assert.Contains("text=3.61", Kanal.Linija("1000=TDIL"))
        Assert.DoesNotContain("ElneVo_DIONICA", HostProgram.DumpText())
    End Sub

    <Fact>
    Public Sub MinimumProfileAboveEveryNeedGivesEveryPipeTheMinimum()
        Assert.Equal({"500", "500", "500"}, Dimenzioniraj(500, 70, 5).Select(Function(r) r(1)))
    End Sub

    <Fact>
    Public Sub FillAndVelocityLimitsChooseLargerProfiles()
        Assert.Equal({"250", "400", "500"}, Dimenzioniraj(160, 50, 5).Select(Function(r) r(1)))
        Kanal.Otvori()
        ' At most 1.58 m/s: C1 needs 400; no size keeps C2 and C3 that slow, so they keep the
        ' smallest that is not smaller than C1, marked.
        Dim redovi = Dimenzioniraj(160, 70, 1.58D)
        Assert.Equal({"400", "400", "400"}, redovi.Select(Function(r) r(1)))
        Assert.Equal({False, True, True}, redovi.Select(Function(r) r(3).EndsWith("!")))
    End Sub
End Class
