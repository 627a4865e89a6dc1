Imports System.IO
Imports Bricscad.Host
Imports Export_to_epanet
Imports Xunit

Public Class ExportTests
    Private Const Manhole = "INSERT block=RO pos={0} 1001=ESScad 1000=a 1000=""REVIZIJSKO OKNO"" 1000=x 1000=x 1000={1} 1000=x 1000=x 1000=x 1000={2}"
    Private Const Pipe = "LINE start={0} end={1} 1001=ESScad 1000=a 1000=CIJEV 1000=x 1000=x 1000={2}"

    ' Opens the drawing, runs ESSEPANET, clicks Izvoz, selects ALL and saves as <dir>/mreza.inp.
    Private Function Export(ParamArray drawing As String()) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "epanet" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.WriteAllLines(Path.Combine(dir, "net.txt"), drawing)
        HostProgram.Load(GetType(For_export1).Assembly)
        HostProgram.Open(Path.Combine(dir, "net.txt"))
        HostProgram.Input.Enqueue("ALL")
        FileDialogs.AnswerNext(Path.Combine(dir, "mreza.inp"))
        FileDialogs.WhenShown(Function(f) TypeOf f Is For_export1, Sub(f) CType(f, For_export1).Button2.PerformClick())
        HostProgram.Execute("ESSEPANET")
        Return dir
    End Function

    Private Shared Function Section(file As String, name As String) As String()
        Return IO.File.ReadAllLines(file).SkipWhile(Function(l) l <> name).Skip(1).TakeWhile(Function(l) l <> "").ToArray()
    End Function

    <Fact>
    Public Sub ManholesBecomeJunctionsAndPipesJoinThem()
        Dim dir = Export(String.Format(Manhole, "0,0", "C1", "101.5"), String.Format(Manhole, "30,40", "C2", "100.25"),
                         String.Format(Manhole, "30,0", "C3/", "99"), String.Format(Manhole, "30.1,0", "C4", "98"),
                         String.Format(Pipe, "0,0", "30,40", "110"), String.Format(Pipe, "30,40", "30,0", "90"))
        For n = 1 To 3
            Dim inp = Path.Combine(dir, "mreza_Uzorak_" & n & ".inp")
            ' 150 l * 500 users / 86400 s = 0.8681 l/s over the two consumers; "/" marks C3/ as no
            ' consumer, and C4 lies within 0.15 of C3/, so it is the same node.
            Assert.Equal({"C1   101.5   0.434   " & n, "C2   100.25   0.434   " & n, "C3/   99   0   " & n}, Section(inp, "[JUNCTIONS]"))
            Assert.Equal({"C1   0   0", "C2   30   40", "C3/   30   0"}, Section(inp, "[COORDINATES]"))
            Assert.Equal({"C1-C2   C1   C2   50   110", "C2-C3/   C2   C3/   40   90"}, Section(inp, "[PIPES]"))
        Next
        Assert.Contains("2   0.8681   1.3022   2.6043", File.ReadAllText(Path.Combine(dir, "mreza_Uzorak_2.inp")))
    End Sub

    <Fact>
    Public Sub SelectionWithoutNetworkObjectsWritesEmptySections()
        Dim dir = Export("INSERT block=X pos=0,0 1001=ESScad 1000=a 1000=HIDRANT", String.Format(Pipe, "0,0", "5,5", "110").Replace("CIJEV", "KABEL"))
        Dim inp = Path.Combine(dir, "mreza_Uzorak_1.inp")
        Assert.Empty(Section(inp, "[JUNCTIONS]"))
        Assert.Empty(Section(inp, "[PIPES]"))
        Assert.Contains("[END]", File.ReadAllText(inp))
    End Sub

    ' Two pipes from C1 to C2 get IDs of their own; C3 without an elevation and the pipe without a
    ' diameter are left out, and the other nodes keep their own elevations.
    <Fact>
    Public Sub EachPipeGetsItsOwnIdAndEachNodeItsOwnElevation()
        Dim dir = Export(String.Format(Manhole, "0,0", "C1", "101.5"), String.Format(Manhole, "30,0", "C3", "x"),
                         String.Format(Manhole, "30,40", "C2", "100.25"), String.Format(Pipe, "0,0", "30,40", "110"),
                         String.Format(Pipe, "0,0", "30,40", "90"), String.Format(Pipe, "30,40", "0,0", "x"))
        Dim inp = Path.Combine(dir, "mreza_Uzorak_1.inp")
        Assert.Equal({"C1   101.5   0.434   1", "C2   100.25   0.434   1"}, Section(inp, "[JUNCTIONS]"))
        Assert.Equal({"C1-C2   C1   C2   50   110", "C1-C2-2   C1   C2   50   90"}, Section(inp, "[PIPES]"))
    End Sub
End Class
