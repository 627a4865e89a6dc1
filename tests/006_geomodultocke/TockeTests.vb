Imports System.IO
Imports System.Windows.Forms
Imports Bricscad.Host
Imports geomodul_tocke
Imports Xunit

Public Class TockeTests
    ''' <summary>
    ''' The drawing holds three points, two TOCKA blocks and three texts: one numeric, one with a
    ''' decimal comma, and one that is no number. Its line count lets later tests skip these objects
    ''' in the dump and keep only what the import drew.
    ''' </summary>
    Private Shared ReadOnly Crtez As String() = {
        "POINT pos=1.23456,2,3", "POINT pos=10,20,30.5", "POINT pos=-5,6.25,-7",
        "INSERT block=TOCKA pos=100,200,300 rot=0 scale=1", "INSERT block=TOCKA pos=101.5,201,0 rot=0 scale=1",
        "TEXT pos=50,60,0 text=123.45 height=2.5 rot=0", "TEXT pos=51,61,0 text=124,5 height=2.5 rot=0",
        "TEXT pos=52,62,0 text=A1 height=2.5 rot=0"}
    ''' <summary>
    ''' Each test gets its own folder, so export and import files never clash.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "tocke" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
        File.WriteAllLines(Path.Combine(dir, "teren.txt"), Crtez)
        HostProgram.Load(GetType(Forma_tocke).Assembly)
        HostProgram.Open(Path.Combine(dir, "teren.txt"))
    End Sub

    ' ESSISPISTERENA: picks the object type, clicks "Oznaci i ispisi", selects ALL; the list shown.
    Private Function Ispis(vrsta As Func(Of Forma_tocke, RadioButton)) As Form_ispis_tocaka
        ' "ALL" is queued before the command starts, so the selection prompt finds it.
        HostProgram.Input.Enqueue("ALL")
        FileDialogs.WhenShown(Function(f) TypeOf f Is Forma_tocke,
            Sub(f)
                ' The form is reached through frm_tocke, not through the handler's argument.
                vrsta(frm_tocke).Checked = True
                frm_tocke.Button2.PerformClick()
            End Sub)
        HostProgram.Execute("ESSISPISTERENA")
        ' The list window stays open after the command. Redovi closes each one it reads, so Last
        ' is the window just shown.
        Return Application.OpenForms.OfType(Of Form_ispis_tocaka)().Last()
    End Function

    Private Shared Function Redovi(form As Form_ispis_tocaka) As String()
        ' Each row is its subitems joined by spaces: number, x, y and then z, or the text's value
        ' as height. 1.23456 is shown as 1.235.
        Dim r = form.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join(" ", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))).ToArray()
        form.Close()
        Return r
    End Function

    <Fact>
    Public Sub ListsPointsBlocksAndTextsWithTextAsHeight()
        Assert.Equal({"1 1.235 2 3", "2 10 20 30.5", "3 -5 6.25 -7"}, Redovi(Ispis(Function(f) f.RadioButton1)))
        Assert.Equal({"1 100 200 300", "2 101.5 201 0"}, Redovi(Ispis(Function(f) f.RadioButton2)))
        ' "124,5" is read with a decimal point; a text that is no number gives 0.
        Assert.Equal({"1 50 60 123.45", "2 51 61 124.5", "3 52 62 0"}, Redovi(Ispis(Function(f) f.RadioButton3)))
    End Sub

    <Fact>
    Public Sub ExportsTheListToTxtAndCsv()
        Dim form = Ispis(Function(f) f.RadioButton1)
        FileDialogs.AnswerNext(Path.Combine(dir, "tocke.txt"))
        form.Button2.PerformClick()
        Assert.Equal({"1 1.235 2 3", "2 10 20 30.5", "3 -5 6.25 -7"}, File.ReadAllLines(Path.Combine(dir, "tocke.txt")))
        form = Ispis(Function(f) f.RadioButton3)
        FileDialogs.AnswerNext(Path.Combine(dir, "tocke.csv"))
        form.Button3.PerformClick()
        Assert.Equal({"1,50,60,123.45", "2,51,61,124.5", "3,52,62,0"}, File.ReadAllLines(Path.Combine(dir, "tocke.csv")))
        ' No list window is left open, so each export closed the form it was run from.
        Assert.Empty(Application.OpenForms.OfType(Of Form_ispis_tocaka)())
    End Sub

    <Fact>
    Public Sub ImportsTxtAndCsvSortsAndDrawsPoints()
        ' The files hold leading-dot numbers, runs of spaces, an empty line and a CSV line with no
        ' comma. Only the two good rows of each file come through.
        File.WriteAllLines(Path.Combine(dir, "uvoz.txt"), {"T2   .5 -.25 100", "", "T1 3 4 -.5"})
        File.WriteAllLines(Path.Combine(dir, "uvoz.csv"), {"K2,1.5,2,3", "no separator", "K1,-.75,.5,7"})
        HostProgram.Execute("ESSUPISTERENA")
        Dim form = Application.OpenForms.OfType(Of Form_ispis_tocaka)().Last()
        FileDialogs.AnswerNext(Path.Combine(dir, "uvoz.txt"))
        ' Button7 reads the TXT file and Button4 sorts by name, which puts T1 before T2.
        form.Button7.PerformClick()
        form.Button4.PerformClick()
        Assert.Equal({"T1 3 4 -0.5", "T2 0.5 -0.25 100"}, Redovi(form))

        HostProgram.Execute("ESSUPISTERENA")
        form = Application.OpenForms.OfType(Of Form_ispis_tocaka)().Last()
        FileDialogs.AnswerNext(Path.Combine(dir, "uvoz.csv"))
        ' Button5 reads the CSV, Button4 sorts, and Button8 draws the sorted rows as points.
        form.Button5.PerformClick()
        form.Button4.PerformClick()
        form.Button8.PerformClick()
        ' The original eight objects come first in the dump, so skipping them leaves only the
        ' drawn points.
        Dim tocke = HostProgram.DumpText().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Skip(Crtez.Length).ToArray()
        Assert.Equal(2, tocke.Length)
        ' K1 is drawn first because the sort came before the drawing.
        Assert.Contains("POINT", tocke(0)) : Assert.Contains("pos=-0.75,0.5,7", tocke(0))
        Assert.Contains("pos=1.5,2,3", tocke(1))
    End Sub
    ' Two selected files are both read; a short line keeps its row through the sort and is not drawn.
    <Fact>
    Public Sub ImportsEachSelectedFileAndSkipsAShortLine()
        File.WriteAllLines(Path.Combine(dir, "a.txt"), {"A2 1 2 3", "A1 5"})
        File.WriteAllLines(Path.Combine(dir, "b.txt"), {"B1 7 8 9"})
        HostProgram.Execute("ESSUPISTERENA")
        Dim form = Application.OpenForms.OfType(Of Form_ispis_tocaka)().Last()
        ' Two quoted paths in one file-name box select both files at once.
        FileDialogs.AnswerNext("""" & Path.Combine(dir, "a.txt") & """ """ & Path.Combine(dir, "b.txt") & """")
        form.Button7.PerformClick()
        form.Button4.PerformClick()
        ' The sort spans both files. The short row "A1 5" sorts first and keeps its single value.
        Assert.Equal({"A1 5", "A2 1 2 3", "B1 7 8 9"}, form.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join(" ", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))))
        form.Button8.PerformClick()
        Dim tocke = HostProgram.DumpText().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Skip(Crtez.Length).ToArray()
        ' Only the two full rows are drawn. A1 has no y or z and is left out.
        Assert.Equal(2, tocke.Length)
        Assert.Contains("pos=1,2,3", tocke(0)) : Assert.Contains("pos=7,8,9", tocke(1))
    End Sub
End Class
