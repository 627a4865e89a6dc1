Imports System.IO
Imports System.Windows.Forms
Imports Bricscad.Host
Imports Formaelementi
Imports Xunit

' The water-supply node palette "Alat": its tools as a user runs them, from the palette command
' ESSVODAcrtanjecvora and its buttons, with the host's input answering the prompts.
Public Class ElementiTests
    ''' <summary>
    ''' Shared, so every test instance drives the same palette object that FM_Module1.myPalette
    ''' refers to when the class is first used. Its controls keep what earlier tests set, so each
    ''' test sets the values it depends on.
    ''' </summary>
    Private Shared ReadOnly P As Container1 = FM_Module1.myPalette
    ''' <summary>
    ''' A new GUID per test instance gives each test its own folder for the drawing file. xUnit
    ''' builds a new instance for every test, so files never clash between tests.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "elementi" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Load and open come before ESSVODAcrtanjecvora, so the palette command runs against this
    ''' drawing. Tests then type each object's leading word ("2A", "2E 2F") to pick it.
    ''' </summary>
    Public Sub New()
        HostProgram.Load(GetType(Container1).Assembly)
        Directory.CreateDirectory(dir)
        ' 2A and 2B carry equal VcadShema data, so the count merges them into one row of 2. 2D has
        ' no XData and is no element. 2E and 2F are the loose line and circle that become a new
        ' element.
        File.WriteAllLines(Path.Combine(dir, "cvor.txt"), {
            "2A INSERT block=VcadEV_ZASUN0 pos=10,0,0 rot=0 scale=1 1001=VcadShema 1000=""EV zasun"" 1000=""DN 80"" 1000=10 1000=0 1000=0 1000=0 1000=0 1000=0 1000=0 1000=0",
            "2B INSERT block=VcadEV_ZASUN0 pos=20,0,0 rot=0 scale=1 1001=VcadShema 1000=""EV zasun"" 1000=""DN 80"" 1000=10 1000=0 1000=0 1000=0 1000=0 1000=0 1000=0 1000=0",
            "2C INSERT block=VcadT_KOMAD0 pos=30,0,0 rot=0 scale=1 1001=VcadShema 1000=""T komad"" 1000=""DN 100x80"" 1000=16 1000=0 1000=0 1000=0 1000=0 1000=0 1000=0 1000=0",
            "2D INSERT block=OKNO pos=40,0,0 rot=0 scale=1", "2E LINE start=0,5,0 end=1,5,0", "2F CIRCLE center=0.5,5,0 radius=0.2"})
        HostProgram.Open(Path.Combine(dir, "cvor.txt"))
        HostProgram.Execute("ESSVODAcrtanjecvora")
    End Sub

    ' What the command queued by a palette button runs, with these answers.
    Private Shared Function Klik(gumb As Button, ParamArray odgovori As String()) As String
        For Each o In odgovori
            HostProgram.Input.Enqueue(o)
        Next
        ' The click only queues the palette's command. Executing an empty command line lets the
        ' host run that command, which takes the answers enqueued above in order. The dump is read
        ' only after the command has finished.
        gumb.PerformClick()
        HostProgram.Execute("")
        Return HostProgram.DumpText()
    End Function

    ''' <summary>
    ''' Padding the type with spaces matches it only as its own word, as in "2G INSERT layer=0 ...",
    ''' and not inside a block name or a "text=" value. Last throws when no line matches, which
    ''' fails the calling test.
    ''' </summary>
    Private Shared Function Zadnja(dump As String, tip As String) As String
        Return dump.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Last(Function(l) l.Contains(" " & tip & " "))
    End Function

    ''' <summary>
    ''' The first "pos=" word is cut after its four characters and split on commas. It is parsed
    ''' with the invariant culture, so "pos=5.3,5,0" gives 5.3 and 5. Only x and y are compared, to
    ''' 6 decimals, and z is ignored.
    ''' </summary>
    Private Shared Sub Pozicija(redak As String, x As Double, y As Double)
        Dim p = redak.Split(" "c).First(Function(w) w.StartsWith("pos=")).Substring(4).Split(","c).Select(Function(s) Double.Parse(s, Globalization.CultureInfo.InvariantCulture)).ToArray()
        Assert.Equal(x, p(0), 6) : Assert.Equal(y, p(1), 6)
    End Sub

    <Fact>
    Public Sub UbaciInsertsTheChosenElementOfEachGroupWithItsData()
        ' 90 here is what makes every insert carry rot=1.57079633, which is 90° in radians.
        P.NumericUpDown2.Value = 90
        P.NumericUpDown1.Value = 25
        ' The handler is non-public, so reflection fetches it. Setting Selected does not raise a
        ' mouse click, so the handler is invoked by hand with no event args.
        Dim klikVrste = GetType(Container1).GetMethod("ListView1_MouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' Each row holds: the group button, the kind index in ListView1, the size index in
        ' ListView2, two radio buttons, the expected block and position, and the expected named
        ' XData. For some rows the expected position is shifted from the picked 5,5 by 0.34 or
        ' 0.3.
        For Each r In {New Object() {P.Button1, 2, 6, P.RadioButton4, P.RadioButton2, "VcadOKRUGLI_ZASUN0 pos=5,5.34", "1000=""Okrugli zasun"" 1000=""DN 150"" 1000=16 1000=0"},
                       New Object() {P.Button2, 2, 3, P.RadioButton3, P.RadioButton1, "VcadPOVRATNI_VENTIL0 pos=5,5", "1000=""Povratni ventil"" 1000=""DN 350"" 1000=10 1000=0"},
                       New Object() {P.Button3, 4, 4, P.RadioButton6, P.RadioButton1, "VcadPE_T_KOMAD0 pos=5.3,5", "1000=""PE T komad"" 1000=""DN 110"" 1000=10 1000=0"},
                       New Object() {P.Button4, 1, 1, P.RadioButton3, P.RadioButton2, "VcadPODZEMNI_HIDRANT0 pos=5,5", "1000=""Podzemni hidrant"" 1000=""NO 100"" 1000=16 1000=0"},
                       New Object() {P.Button5, 10, 2, P.RadioButton5, P.RadioButton2, "VcadT_KOMAD0 pos=5,4.66", "1000=""T komad"" 1000=""DN 100x80"" 1000=16 1000=0"},
                       New Object() {P.Button6, 3, 4, P.RadioButton6, P.RadioButton8, "VcadMMA_KOMAD0 pos=5.34,5", "1000=""MMA komad"" 1000=""DN 100x50"" 1000=25 1000=0"}}
            ' The group button comes first, because the ListView1 indexes that follow refer to the
            ' list that group shows.
            DirectCast(r(0), Button).PerformClick()
            P.ListView1.Items(r(1)).Focused = True
            P.ListView1.Items(r(1)).Selected = True
            klikVrste.Invoke(P, {P.ListView1, Nothing})
            P.ListView2.Items(r(2)).Selected = True
            DirectCast(r(3), RadioButton).Checked = True
            DirectCast(r(4), RadioButton).Checked = True
            Dim redak = Zadnja(Klik(P.Button9, "5,5"), "INSERT")
            Dim ocekivano = CStr(r(5)).Split(" "c)
            Assert.Contains("block=" & ocekivano(0) & " ", redak)
            Assert.Contains("rot=1.57079633 ", redak)
            ' The named fields from the row are followed by exactly six zero fields, at the very
            ' end of the line.
            Assert.EndsWith("1001=VcadShema " & CStr(r(6)) & " 1000=0 1000=0 1000=0 1000=0 1000=0 1000=0", redak)
            Dim xy = ocekivano(1).Substring(4).Split(","c)
            ' Val reads the expected "5.34" with a decimal point whatever the thread's culture.
            Pozicija(redak, Val(xy(0)), Val(xy(1)))
        Next
    End Sub

    ' Postavke (F_elem1): profile and pressure on, size 2; option 1 labels 2A with one leader, option 2
    ' labels 2C with two.
    <Fact>
    Public Sub LabelsShowTheElementsDataAsSet()
        ' The handler is registered before Button13 opens the settings, because WhenShown only
        ' polls for the form once it is visible.
        FileDialogs.WhenShown(Function(f) TypeOf f Is F_elem1,
            Sub(f)
                Dim postavke = DirectCast(f, F_elem1)
                postavke.CheckBox2.Checked = True : postavke.CheckBox3.Checked = True : postavke.NumericUpDown1.Value = 2
                postavke.Button1.PerformClick()
            End Sub)
        Klik(P.Button13)
        ' "2A" picks the element at 10,0,0 and "12,2" is the label point. The leader runs 10,0,0
        ' to 12,2,0, which rises at 45°, matching the text's rot of 0.785398 rad.
        Dim dump = Klik(P.Button8, "2A", "12,2")
        Assert.EndsWith("TEXT layer=0 color=256 pos=0,0,0 text=""EV zasun DN 80, 10 bara"" height=0.36 rot=0.78539816339744828 width=0.8 hmode=0 vmode=2 align=12,2,0", Zadnja(dump, "TEXT"))
        Assert.EndsWith("LINE layer=0 color=256 start=10,0,0 end=12,2,0", Zadnja(dump, "LINE"))
        ' Option 2 takes the element, a bend point and the label point. For 2C at 30,0,0 the legs
        ' run up to 30,3,0 and across to 32,3,0, and the text sits level (rot 0) at 32,3.
        dump = Klik(P.Button10, "2C", "30,3", "32,3")
        Assert.EndsWith("text=""T komad DN 100x80, 16 bara"" height=0.36 rot=0 width=0.8 hmode=0 vmode=2 align=32,3,0", Zadnja(dump, "TEXT"))
        Assert.EndsWith("LINE layer=0 color=256 start=30,3,0 end=32,3,0", Zadnja(dump, "LINE"))
        ' Contains rather than EndsWith, because this first leg is not the last LINE written.
        Assert.Contains("LINE layer=0 color=256 start=30,0,0 end=30,3,0", dump)
    End Sub

    ' A block without VcadShema XData is no element: neither option asks for a point or draws.
    <Fact>
    Public Sub LabelOfABlockThatIsNoElementDrawsNothing()
        Dim prije = HostProgram.DumpText()
        ' An unchanged dump after each click shows that nothing was added, erased or changed.
        Assert.Equal(prije, Klik(P.Button8, "2D"))
        Assert.Equal(prije, Klik(P.Button10, "2D"))
        ' Only the output after the last run of Vodtekst1 is searched. If that text is missing,
        ' LastIndexOf gives -1 and Substring throws.
        Assert.DoesNotContain("tocku", HostProgram.Output.ToString().Substring(HostProgram.Output.ToString().LastIndexOf("Command: Vodtekst1")))
    End Sub

    ' Izradi element cvorista: the line and circle become the block of a new element, referenced where
    ' they were, with the element's data.
    <Fact>
    Public Sub NewElementBlockReplacesThePickedObjects()
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form_OBJEKT,
            Sub(f)
                Dim novi = DirectCast(f, Form_OBJEKT)
                novi.TextBox1.Text = "Mjerno okno" : novi.TextBox2.Text = "DN 200" : novi.NumericUpDown1.Value = 16
                novi.Button1.PerformClick()
            End Sub)
        ' Both objects are picked with one answer. 0.5,5 is the base point, which becomes the
        ' insert's position.
        Dim dump = Klik(P.Button11, "2E 2F", "0.5,5")
        ' The model dump keeps neither the line nor the circle, so the picked objects were erased
        ' and not copied.
        Assert.DoesNotContain("LINE", dump) : Assert.DoesNotContain("CIRCLE", dump)
        Assert.EndsWith("INSERT layer=0 color=256 block=""VcadMjerno okno0"" pos=0.5,5,0 rot=0 scale=1 1001=VcadShema 1000=""Mjerno okno"" 1000=""DN 200"" 1000=16 1000=0 1000=0 1000=0 1000=0 1000=0 1000=0 1000=0", Zadnja(dump, "INSERT"))
        Dim db = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction()
            ' OpenMode 0 opens both records for read only.
            Dim bt As Teigha.DatabaseServices.BlockTable = tr.GetObject(db.BlockTableId, 0)
            Dim blok As Teigha.DatabaseServices.BlockTableRecord = tr.GetObject(bt("VcadMjerno okno0"), 0)
            ' The new block record holds exactly the two picked entities.
            Assert.Equal(2, blok.Cast(Of Object)().Count())
            Assert.False(blok.Explodable)
        End Using
    End Sub

    ' Brojac objekata: ALL selects the three elements (not the plain block); the equal ones are counted
    ' together, and the table is drawn from 50,0.
    <Fact>
    Public Sub CountsTheElementsAndDrawsTheTable()
        Dim redovi As New List(Of String)
        FileDialogs.WhenShown(Function(f) TypeOf f Is FormZbroj,
            Sub(f)
                ' The handler reads the grid through frm_zbroj, not through the form it is handed.
                ' It skips the empty new-row line and joins each row's cells with "|".
                For Each r As DataGridViewRow In frm_zbroj.DataGridView1.Rows
                    If Not r.IsNewRow Then redovi.Add(String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value))))
                Next
                frm_zbroj.Button2.PerformClick()
            End Sub)
        Dim dump = Klik(P.Button12, "ALL", "50,0")
        Assert.Equal({"EV zasun|DN 80|10|2", "T komad|DN 100x80|16|1"}, redovi)
        ' "text=2 " keeps its trailing space so it matches the count 2 and not a longer number
        ' that starts with 2.
        For Each tekst In {"text=KOMADA", "text=""EV zasun""", "text=""DN 100x80""", "text=2 ", "text=1 "}
            Assert.Contains(tekst, dump)
        Next
    End Sub

    ' A cell left empty in the count is drawn as an empty text; the rest of the table is drawn.
    <Fact>
    Public Sub AnEmptyCellOfTheCountIsDrawnEmpty()
        FileDialogs.WhenShown(Function(f) TypeOf f Is FormZbroj,
            Sub(f)
                ' Row 1 is the T komad row, and cell 1 its size "DN 100x80".
                frm_zbroj.DataGridView1.Rows(1).Cells(1).Value = Nothing
                frm_zbroj.Button2.PerformClick()
            End Sub)
        Dim dump = Klik(P.Button12, "ALL", "50,0")
        Assert.Contains("text=KOMADA", dump) : Assert.Contains("text=""T komad""", dump)
        ' The search starts at the KOMADA header, because 2C's own XData in the dump still holds
        ' "DN 100x80".
        Assert.DoesNotContain("DN 100x80", dump.Substring(dump.IndexOf("text=KOMADA")))
    End Sub

    ' Aktiviraj ESScad: the palette closes and the sewer palette's command is queued.
    <Fact>
    Public Sub OtvoriEssGoesBackToTheSewerPalette()
        Klik(P.Button14)
        Assert.False(Naredbe.m_ps.Visible)
        Assert.Contains("Command: ESScad", HostProgram.Output.ToString())
    End Sub

    ' The size lists a click and a double-click on a fitting give: FFR komad and T komad have DN
    ' 150x125 after DN 150x100, and MMA komad goes on from DN 1000 to DN 1200.
    <Fact>
    Public Sub SizeListsHoldEachSizeOnce()
        ' The click and double-click handlers must each build the same size list.
        For Each ime In {"ListView1_MouseClick", "ListView1_MouseDoubleClick"}
            Dim klikVrste = GetType(Container1).GetMethod(ime, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            For Each r In {New Object() {P.Button5, 7, "DN 150x100", "DN 150x125"}, New Object() {P.Button5, 10, "DN 150x100", "DN 150x125"},
                           New Object() {P.Button6, 3, "DN 1000x1000", "DN 1200x1200"}}
                DirectCast(r(0), Button).PerformClick()
                P.ListView1.Items(r(1)).Focused = True
                P.ListView1.Items(r(1)).Selected = True
                klikVrste.Invoke(P, {P.ListView1, Nothing})
                Dim velicine = P.ListView2.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
                ' Each listed size must appear exactly once. A count of 0 means the size is
                ' missing, and 2 means it is a duplicate.
                Assert.Equal({1, 1}, {velicine.Count(Function(v) v = CStr(r(2))), velicine.Count(Function(v) v = CStr(r(3)))})
            Next
        Next
    End Sub

    ' MMK 11 komad placed by its G end: the end of its bent leg, 0.3 from the block's origin, is on
    ' the picked point.
    <Fact>
    Public Sub Mmk11SitsOnThePointByItsGEnd()
        ' Rotation 90 turns the leg's offset, so only its distance from 5,5 is checked, not its
        ' direction.
        P.NumericUpDown2.Value = 90
        P.Button6.PerformClick()
        P.ListView1.Items(5).Focused = True
        P.ListView1.Items(5).Selected = True
        GetType(Container1).GetMethod("ListView1_MouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(P, {P.ListView1, Nothing})
        P.RadioButton5.Checked = True
        Dim redak = Zadnja(Klik(P.Button9, "5,5"), "INSERT")
        Assert.Contains("block=VcadMMK_11_KOMAD0 ", redak)
        Dim xy = redak.Split(" "c).First(Function(w) w.StartsWith("pos=")).Substring(4).Split(","c).Select(Function(s) Double.Parse(s, Globalization.CultureInfo.InvariantCulture)).ToArray()
        ' The insert lies 0.3 from the picked 5,5, however the offset is rotated.
        Assert.Equal(0.3, Math.Sqrt((xy(0) - 5) ^ 2 + (xy(1) - 5) ^ 2), 6)
    End Sub
End Class
