Imports Bricscad.Host
Imports minevo
Imports Xunit

' ESSiskop's job, behind its licence check: Form_iskop1's trench options, then iskop asks for a
' profile's pointer and izracun_iskopa shows the earthworks report (Form_iskop2), which
' "Ispisi na crtez" places in the drawing with ISkop_DrawJig.
Public Class IskopTests
    ' A new drawing with channel 1 (0,0)-(30,40)-(60,40), or through the points given, and its
    ' profile drawn at (0,-50); the pointer's handle.
    Private Shared Function Profil(ParamArray tocke As String()) As String
        HostProgram.Load(GetType(UserControl1).Assembly)
        HostProgram.NewDocument()
        HostProgram.Execute("ESScad")
        Dim crtez = Kanali.Crtaj("Glavni", If(tocke.Length > 0, tocke, {"0,0", "30,40", "60,40"}))
        Dim cijev = Kanali.Redovi(crtez, "1000=CIJEV").First(Function(l) l.Contains(" layer=ESS_KANAL_1 "))
        HostProgram.Input.Enqueue(cijev.Split(" "c)(0))
        HostProgram.Input.Enqueue("0,-50")
        HostProgram.Execute("CALL crtanje_uzduznog_module.crtaj_uzduzni")
        Return Kanali.Redovi(HostProgram.DumpText(), "block=ESSO_POINTER").Single().Split(" "c)(0)
    End Function

    ' Writes the value into the given fields of manhole RO<okno>'s record.
    Private Shared Sub UpisiOknu(okno As Integer, vrijednost As String, ParamArray polja As Integer())
        Dim oib = Module2.nadi_objekt_kanala(Kanali.Redovi(HostProgram.DumpText(), "1000=RO" & okno & " ").First().Split({"1000="}, StringSplitOptions.None)(1).Trim())
        Using tr = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each polje In polja
                Module2.upisi_podatak(tr.GetObject(oib, Teigha.DatabaseServices.OpenMode.ForWrite), "ESScad", polje, vrijednost)
            Next
            tr.Commit()
        End Using
    End Sub

    ' The command's lines after the check: Form_iskop1 answered by opcije, then (unless it was
    ' cancelled) iskop on the pointer. Returns the report's rows, read before izvjestaj acts on
    ' the report.
    Private Shared Function Iskop(pointer As String, opcije As Action(Of Form_iskop1), izvjestaj As Action(Of Form_iskop2)) As String()()
        Dim redovi As String()() = Nothing
        HostProgram.Execute("CALL Module1.Pocetne_postavke")
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form_iskop1, Sub(f) opcije(f))
        HostProgram.Execute("SHOW Form_iskop1")
        If preskoci_naredbu = 0 Then
            FileDialogs.WhenShown(Function(f) TypeOf f Is Form_iskop2,
                Sub(f)
                    redovi = Celije(f)
                    izvjestaj(f)
                End Sub)
            HostProgram.Input.Enqueue(pointer)
            HostProgram.Execute("CALL Module1.iskop")
        End If
        Return redovi
    End Function

    ' The report's rows, each cell as text.
    Private Shared Function Celije(f As Form_iskop2) As String()()
        Return f.DataGridView1.Rows.Cast(Of Windows.Forms.DataGridViewRow)().Select(
            Function(red) red.Cells.Cast(Of Windows.Forms.DataGridViewCell)().Select(Function(c) If(c.Value, "").ToString()).ToArray()).ToArray()
    End Function

    ' Form_iskop1 answered: walls at kut degrees, 0.30 m round the pipe, pits widened by 1 m at
    ' the manholes when okna, no shoring; U redu.
    Private Shared Sub Postavke(f As Form_iskop1, kut As Integer, okna As Boolean)
        f.NumericUpDown1.Value = kut
        f.NumericUpDown2.Value = 0.3D
        f.CheckBox1.Checked = okna
        f.NumericUpDown3.Value = 1
        f.CheckBox2.Checked = False
        f.NumericUpDown5.Value = 0
        f.Button1.PerformClick()
    End Sub

    ' The report's recomputations: from the other depths (RadioButton2), from the first ones
    ' (RadioButton1), and Dodaj with nothing added to the depths (Button3) or to the heights
    ' (Button4).
    Private Shared Function Preracunavanja(f As Form_iskop2) As Action()
        Return {Sub() f.RadioButton2.Checked = True, Sub() f.RadioButton1.Checked = True, Sub() f.Button3.PerformClick(), Sub() f.Button4.PerformClick()}
    End Function

    ' The report with walls at kut degrees and pits widened, and again after each of its
    ' recomputations. Each starts from a grid whose results (cells 8 to 16) were cleared, so a
    ' row that it misses shows.
    Private Shared Function IskopIPonovo(pointer As String, kut As Integer) As String()()()
        Dim ponovo As New List(Of String()())
        Dim redovi = Iskop(pointer, Sub(f) Postavke(f, kut, True),
            Sub(f)
                For Each preracunaj In Preracunavanja(f)
                    For Each red As Windows.Forms.DataGridViewRow In f.DataGridView1.Rows
                        For c = 8 To 16
                            red.Cells(c).Value = ""
                        Next
                    Next
                    preracunaj()
                    ponovo.Add(Celije(f))
                Next
                f.Close()
            End Sub)
        Return {redovi}.Concat(ponovo).ToArray()
    End Function

    ' Section RO1-RO2 by hand. Terrain 100 (field 7), inverts 98 and 98.5 (field 9), chainages 0
    ' and 50 (field 8), bedding 0.1 (the pointer's field 3), DN 250 OD with a 5 mm wall (0.005
    ' rounds to 0.00). Depths 100 - 98 + 0.1 = 2.1 and 100 - 98.5 + 0.1 = 1.6, mean 1.85; width
    ' max(0.9 by depth 1.75-4 m, 0.25 + 0.50 for DN 225-350 with walls over 60 degrees) = 0.9;
    ' area 0.9 x 50 = 45; dig 45 x 1.85 = 83.25, all of it up to 2 m; bedding zone (0.25 + 0.30)
    ' x 45 = 24.75; pipe 0.125^2 x pi x 50 = 2.45; 24.75 - 2.45 = 22.3; bed 0.1 x 45 = 4.5;
    ' backfill 83.25 - 24.75 - 4.5 = 54; carted away 83.25 - 54 = 29.25.
    <Fact>
    Public Sub ReportOfAChannelFollowsItsProfilesLevelsAndIsPlaced()
        Dim pointer = Profil()
        Dim okna = Kanali.Redovi(HostProgram.DumpText(), "1000=""REVIZIJSKO OKNO""")
        Assert.Contains("1000=RO1 1000=100 1000=100 1000=0 1000=98 ", okna(0))
        Assert.Contains("1000=RO2 1000=100 1000=100 1000=50 1000=98.5 ", okna(1))
        Dim redovi = Iskop(pointer, Sub(f) Postavke(f, 90, False),
            Sub(f)
                HostProgram.Input.Enqueue("0,-80")
                f.Button2.PerformClick()
            End Sub)
        Assert.Equal({"RO1", "2"}, redovi(0).Take(2))
        Assert.Equal({"", "", "1.85", "1.85", "50", "250", "0.9", "45", "83.25", "", "24.75", "2.45", "22.3", "4.5", "54", "", "29.25"}, redovi(1))
        Assert.Equal({"RO2", "1.5"}, redovi(2).Take(2))
        Assert.Equal("SUMA", redovi(7)(0))
        Assert.Equal("80", redovi(7)(4))
        Dim tablica = HostProgram.DumpText()
        Assert.Single(Kanali.Redovi(tablica, "text=""ElneVo - Dokaznica zemljanih masa (HRN EN 1610) - Glavni"""))
        Assert.Contains(Kanali.Redovi(tablica, " TEXT "), Function(l) l.Contains("text=54 ") AndAlso l.Contains(",-8"))
    End Sub

    ' RO1's terrain (fields 6 and 7) raised to 100.3: depths 2.4 and 1.6, mean exactly 2.00, all
    ' of it up to 2 m: dig 45 x 2 = 90, backfill 90 - 24.75 - 4.5 = 60.75, carted away 29.25; RO1's
    ' pit: (1 + 1)^2 x 2 - 0.9^2 x 2 = 6.38. The same in each of the report's recomputations.
    <Fact>
    Public Sub TrenchExactly2mDeepIsDug()
        Dim pointer = Profil()
        UpisiOknu(1, "100.3", 6, 7)
        For Each r In IskopIPonovo(pointer, 90)
            Assert.Equal({"2", "90", "60.75", "29.25"}, {r(1)(2), r(1)(8), r(1)(14), r(1)(16)})
            Assert.Equal({"6.38", "6.38"}, {r(0)(8), r(0)(16)})
        Next
    End Sub

    ' Odustani leaves preskoci_naredbu at 1: the command ends without asking for a pointer.
    <Fact>
    Public Sub CancellingTheOptionsEndsTheCommand()
        Dim pointer = Profil()
        preskoci_naredbu = 0
        Assert.Null(Iskop(pointer, Sub(f) f.Button2.PerformClick(), Nothing))
        Assert.Equal(1, preskoci_naredbu)
    End Sub

    ' Walls at 60 degrees and pits widened at the manholes: each manhole's total (cell 16) is its
    ' own part above 2 m plus its part below, not the one before it summed in; a section's carted
    ' away volume (cell 16) is the dug volume less the backfill. Both hold again in each of the
    ' report's recomputations (here from the same depths).
    <Fact>
    Public Sub SlopedTrenchWithPitsKeepsItsVolumesWhenRecomputed()
        Dim pointer = Profil()
        Dim oba = IskopIPonovo(pointer, 60)
        For Each r In oba
            Assert.Equal("RO3", r(4)(0))
            For Each okno In {0, 2, 4}
                Assert.Equal(Math.Round(Val(r(okno)(8)) + Val(r(okno)(9)), 2), CDbl(r(okno)(16)))
            Next
            For Each dionica In {1, 3}
                Assert.InRange(CDbl(r(dionica)(16)) - CDbl(oba(0)(dionica)(16)), -0.011, 0.011)
            Next
        Next
    End Sub

    ' RO3's pit (fields 11 and 12, in cm) larger than RO2's: RO3's row, below the last section,
    ' keeps RO3's own pit in each of the report's recomputations.
    <Fact>
    Public Sub LastManholesPitTakesItsOwnSize()
        Dim pointer = Profil()
        UpisiOknu(3, "200", 11, 12)
        Dim oba = IskopIPonovo(pointer, 90)
        Assert.NotEqual(oba(0)(2)(16), oba(0)(4)(16))
        For Each r In oba
            Assert.Equal(oba(0)(4)(16), r(4)(16))
        Next
    End Sub

    ' A channel of two manholes: its report ends with the SUMA row, as longer ones do.
    <Fact>
    Public Sub ReportOfTwoManholesHasItsTotals()
        Dim redovi = Iskop(Profil("0,0", "30,40"), Sub(f) Postavke(f, 90, False), Sub(f) f.Close())
        Assert.Equal({"SUMA", "50"}, {redovi(5)(0), redovi(5)(4)})
    End Sub

    ' Under a culture with a decimal comma, a trench width typed with a point (cell 6, "0.9") is
    ' read as 0.9 in each recomputation: area 0.9 x 50 = 45.
    <Fact>
    Public Sub WidthTypedWithAPointUnderADecimalComma()
        Dim pointer = Profil()
        Dim kultura = Threading.Thread.CurrentThread.CurrentCulture
        Dim povrsine As New List(Of String)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("hr-HR")
        Try
            Iskop(pointer, Sub(f) Postavke(f, 90, False),
                Sub(f)
                    For Each preracunaj In Preracunavanja(f)
                        f.DataGridView1.Rows(1).Cells(6).Value = "0.9"
                        preracunaj()
                        povrsine.Add(f.DataGridView1.Rows(1).Cells(7).Value)
                    Next
                    f.Close()
                End Sub)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = kultura
        End Try
        Assert.Equal({"45", "45", "45", "45"}, povrsine)
    End Sub

    ' A channel of 19 manholes: its report ends with the SUMA row at index 39 and is placed on
    ' two pages of 21 rows (rows 0 to 20 and 21 to 39), with no third page and no row twice.
    <Fact>
    Public Sub ReportOf39RowsTakesTwoPages()
        Dim pointer = Profil(Enumerable.Range(0, 19).Select(Function(i) (i * 10) & ",0").ToArray())
        Dim prije = Kanali.Redovi(HostProgram.DumpText(), "text=RO11 ").Length
        Dim redovi = Iskop(pointer, Sub(f) Postavke(f, 90, False),
            Sub(f)
                HostProgram.Input.Enqueue("0,-80")
                f.Button2.PerformClick()
            End Sub)
        Assert.Equal({"SUMA", "RO11"}, {redovi(39)(0), redovi(20)(0)})
        Dim stranice = Kanali.Redovi(HostProgram.DumpText(), "text=""Stranica ")
        Assert.Equal(2, stranice.Length)
        Assert.Single(stranice, Function(l) l.Contains("text=""Stranica 2 / 2"""))
        Assert.Equal(prije + 1, Kanali.Redovi(HostProgram.DumpText(), "text=RO11 ").Length)
    End Sub
End Class
