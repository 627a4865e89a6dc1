Imports System.IO
Imports System.Windows.Forms
Imports Bricscad.Host
Imports minevo
Imports Xunit

' The sewer palette: ESScad shows it with the drawing's channels; its buttons queue their commands.
Public Class PaletaTests
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "paleta" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        HostProgram.Load(GetType(UserControl1).Assembly)
        HostProgram.Load(GetType(Formaelementi.Container1).Assembly)
        Directory.CreateDirectory(dir)
        File.WriteAllLines(Path.Combine(dir, "kanali.txt"), {
            "CIRCLE layer=0 center=0,0,0 radius=0.1 1001=ESScad_KANAL 1000=1",
            "CIRCLE layer=0 center=0,0,0 radius=0.1 1001=ESScad_KANAL 1000=2;3"})
        HostProgram.Open(Path.Combine(dir, "kanali.txt"))
    End Sub

    Private Shared Function Kanali() As String()
        Return mypalleteWD.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & " " & i.SubItems(1).Text).ToArray()
    End Function

    <Fact>
    Public Sub ESScadListsTheDrawingsChannelsAndGivesEachItsSettings()
        HostProgram.Execute("ESScad")
        Assert.True(mypalleteWD.Visible)
        Assert.Equal({"1 Kanal_1", "2 Kanal_2", "3 Kanal_3"}, Kanali())
        Assert.Contains("1001=ESScad_KANAL_POSTAVKE_3 1000=Kanal_3", HostProgram.DumpText())
    End Sub

    ' The list's menu acts on the picked channel: it opens on a picked row, and not once a refresh
    ' has left no row picked.
    <Fact>
    Public Sub TheListsMenuOpensOnlyWithAPickedChannel()
        HostProgram.Execute("ESScad")
        mypalleteWD.ListView1.Items(0).Selected = True
        mypalleteWD.ContextMenuStrip1.Show(mypalleteWD.ListView1, New Drawing.Point(5, 5))
        Assert.True(mypalleteWD.ContextMenuStrip1.Visible)
        mypalleteWD.ContextMenuStrip1.Close()
        HostProgram.Execute("ESScad")
        mypalleteWD.ContextMenuStrip1.Show(mypalleteWD.ListView1, New Drawing.Point(5, 5))
        Assert.False(mypalleteWD.ContextMenuStrip1.Visible)
    End Sub

    ' Cvor (RadioButton4), a round manhole, leaves only NumericUpDown3 editable, as RadioButton1 does.
    <Fact>
    Public Sub CvorTakesTheRoundManholesSizes()
        HostProgram.Execute("ESScad")
        mypalleteWD.RadioButton2.Checked = True
        mypalleteWD.RadioButton4.Checked = True
        Assert.False(mypalleteWD.NumericUpDown4.Enabled)
        mypalleteWD.RadioButton1.Checked = True
    End Sub

    ' Vikona (Button72) hides the palette for part 005's; a palette command then does nothing.
    <Fact>
    Public Sub ButtonsRunTheirCommandsAndCommandsNeedThePalette()
        HostProgram.Execute("ESScad")
        mypalleteWD.Button72.PerformClick()
        HostProgram.Execute("")
        Assert.False(mypalleteWD.Visible)
        Assert.True(Formaelementi.FM_Module1.myPalette.Visible)
        Dim prije = HostProgram.DumpText()
        HostProgram.Execute("ESScopy")
        Assert.Equal(prije, HostProgram.DumpText())
    End Sub

    ' A licensed command from the palette: ESSkanal (Button1) finds no dongle and no licence
    ' server here, shows its message (no internet connection to the licence server) and stops: no
    ' form, the drawing as it was (with the settings that it writes first where the drawing has none).
    <Fact>
    Public Sub ALicensedCommandStopsAtItsLicenceMessage()
        HostProgram.Execute("ESScad")
        HostProgram.Execute("CALL Module1.PROVJERI_POSTAVKE_ESSCAD")
        Dim prije = HostProgram.DumpText()
        Dim tekst = Poruka(tekst:=True)
        mypalleteWD.Button1.PerformClick()
        HostProgram.Execute("")
        Assert.Equal("ESScad Online nije u mogućnosti pronaći internet vezu", tekst())
        Assert.False(frm_kanal.Visible)
        Assert.Equal(prije, HostProgram.DumpText())
    End Sub

    ' ESSVODA before the sewer palette was ever shown: there is none to hide, the water palette's
    ' command is queued.
    <Fact>
    Public Sub ESSVODAWithoutTheSewerPaletteQueuesTheWaterOne()
        Dim paleta = Class1.m_ps
        Class1.m_ps = Nothing
        HostProgram.Output.Clear()
        Try
            HostProgram.Execute("ESSVODA")
        Finally
            Class1.m_ps = paleta
        End Try
        Assert.Contains("Command: ESSVODAcrtanjecvora", HostProgram.Output.ToString())
    End Sub
End Class
