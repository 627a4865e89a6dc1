Imports System.IO
Imports System.Windows.Forms
Imports Bricscad.Host
Imports minevo
Imports Xunit

' The other tools of the sewer palette: 3D solids (ESS3d), the zone polylines (ESSPOLY,
' ESSBRISIPOLY, behind their licence check), the settings (ESSpostavke, behind its check), the
' registration request (ESSregO) and the KT/KN points import (ESSIMKTKN).
Public Class AlatiTests
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "alati" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        HostProgram.Load(GetType(UserControl1).Assembly)
        Directory.CreateDirectory(dir)
    End Sub

    ' The two-channel drawing with a record of one of its entities changed, as a user's edit leaves it.
    Private Sub DvaKanala(koji As Func(Of String, Boolean), staro As String, novo As String)
        Dim put = Path.Combine(dir, "kanali.txt")
        File.WriteAllLines(put, Kanali.DvaKanala().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) If(koji(l), l.Replace(staro, novo), l)))
        HostProgram.Open(put)
    End Sub

    ' ESS3d: a solid for each pipe and manhole, falling toward the outlet. A pipe starts at its
    ' upstream manhole's invert and ends at the inlet level its downstream manhole keeps for the
    ' pipe's channel: RO2 takes channel 1 at its invert 98.50, the branch with a drop at 98.70 (the
    ' branch's end manhole lies at 98.90); the axis lies a bore radius (0.12) above.
    <Fact>
    Public Sub ESS3dSolidsAtTheManholesInletLevels()
        DvaKanala(Function(l) l.Contains("1000=1;2 "), "1000=98.5;98.5", "1000=98.5;98.7")
        HostProgram.Input.Enqueue("ALL")
        HostProgram.Execute("ESS3d")
        Dim solidi = Kanali.Redovi(HostProgram.DumpText(), " 3DSOLID ")
        Assert.Equal(7, solidi.Length)
        Assert.Single(solidi, Function(s) s.Contains("radius=0.125 ") AndAlso s.Contains("path=60,40,98.92 path=30,40,98.62"))
        Assert.Single(solidi, Function(s) s.Contains("layer=ESS_KANAL_2 ") AndAlso s.Contains("path=30,80,99.02") AndAlso s.Contains("path=30,40,98.82"))
        Assert.Equal(4, solidi.Count(Function(s) s.Contains("radius=0.65 ")))
        ' Run again, it erases the solids it made before.
        HostProgram.Input.Enqueue("ALL")
        HostProgram.Execute("ESS3d")
        Assert.Equal(7, Kanali.Redovi(HostProgram.DumpText(), " 3DSOLID ").Length)
    End Sub

    ' ESSPOLY: the pipes as polylines tagged for the zones, as wide as the pipe's outside (DN 250 by
    ' its outside, DN 250 by its bore with a 20 mm wall: 0.29) or as typed; cancelled, it leaves
    ' them; ESSBRISIPOLY erases them.
    <Fact>
    Public Sub ESSPOLYZonesAsWideAsThePipesAndESSBRISIPOLYErasesThem()
        DvaKanala(Function(l) l.Contains(" LINE ") AndAlso l.Contains("=60,40,0 ") AndAlso l.Contains("1000=CIJEV "), "1000=5 1000=OD", "1000=20 1000=ID")
        For Each odgovor In {"0", "0"}
            HostProgram.Input.Enqueue(odgovor)
        Next
        HostProgram.Execute("CALL Module1.CRTAJ_POLY")
        Dim zone = Kanali.Redovi(HostProgram.DumpText(), "1001=ElneVo_ZONA")
        Assert.Equal(3, zone.Length)
        Assert.Single(zone, Function(z) z.Contains("v=30,40,0,0.29,0.29 ") AndAlso z.Contains("v=60,40,0,0.29,0.29 "))
        Assert.Equal(2, zone.Count(Function(z) z.Contains(",0.25,0.25 ")))
        HostProgram.Input.Enqueue("ESC")
        HostProgram.Execute("CALL Module1.CRTAJ_POLY")
        Assert.Equal(3, Kanali.Redovi(HostProgram.DumpText(), "1001=ElneVo_ZONA").Length)
        HostProgram.Execute("CALL Module1.brisi_POLY")
        Assert.Empty(Kanali.Redovi(HostProgram.DumpText(), "1001=ElneVo_ZONA"))
    End Sub

    ' ESSpostavke: the dialog shows the drawing's settings (cm, pointer 3); the text height 2 and the
    ' scale 1:50 chosen are stored, and the next command's texts (ESSIMKTKN) are 0.18 x 2 m high,
    ' in cm.
    <Fact>
    Public Sub ESSpostavkeShowsStoresAndTheNextCommandUsesThem()
        File.WriteAllText(Path.Combine(dir, "postavke.txt"), "CIRCLE layer=0 visible=0 center=0,0,0 radius=2 1001=ESScad_POSTAVKE 1040=1 1040=0.15 1070=1 1070=1 1070=1 1070=5 1040=0.5 1000=cm 1070=1 1070=3 1070=0")
        File.WriteAllText(Path.Combine(dir, "tocka.txt"), "T1 1 2 100")
        HostProgram.Open(Path.Combine(dir, "postavke.txt"))
        HostProgram.Execute("ESScad")
        HostProgram.Execute("CALL Module1.Pocetne_postavke")
        Dim prikazano As String = Nothing
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form4,
            Sub(f)
                prikazano = frm_Postavke.RadioButton2.Checked & " " & frm_Postavke.NumericUpDown6.Value
                frm_Postavke.NumericUpDown1.Value = 2
                frm_Postavke.RadioButton8.Checked = True
                frm_Postavke.Button1.PerformClick()
            End Sub)
        HostProgram.Execute("SHOW Module1.frm_Postavke")
        Assert.Equal("True 3", prikazano)
        Assert.Contains("1001=ESScad_POSTAVKE 1040=50 1040=0.15 1070=2 ", HostProgram.DumpText())
        Assert.Contains("1000=cm 1070=1 1070=3 1070=0", HostProgram.DumpText())

        FileDialogs.WhenShown(Function(f) TypeOf f Is frm_import_kt,
            Sub(f)
                CType(f, frm_import_kt).TextBox1.Text = Path.Combine(dir, "tocka.txt")
                CType(f, frm_import_kt).Button2.PerformClick()
            End Sub)
        HostProgram.Execute("ESSIMKTKN")
        Assert.Contains("text=100.00 height=36 ", HostProgram.DumpText())
    End Sub

    ' ESSregO: the request goes to the mail server the settings name; without an e-mail it is not
    ' sent.
    <Fact>
    Public Sub ESSregOMailsTheRequestToTheServerOfTheSettings()
        HostProgram.NewDocument()
        HostProgram.Execute("ESScad")
        Using posluzitelj As New Servers.PostaServer
            SaveSetting("ESScad", "Registracija", "SMTP", "127.0.0.1")
            SaveSetting("ESScad", "Registracija", "SMTPport", posluzitelj.Port.ToString())
            SaveSetting("ESScad", "Registracija", "Adresa", "registracija@ess.example")
            Dim naslovi As New List(Of String)
            Try
                FileDialogs.WhenShown(Function(f) TypeOf f Is Form_mail,
                    Sub(f)
                        Dim forma = CType(f, Form_mail)
                        forma.TextBox1.Text = "Ivan Horvat"
                        Dim upozorenje = Kanali.Poruka()
                        forma.Button1.PerformClick()
                        naslovi.Add(upozorenje())
                        forma.TextBox3.Text = "ivan@vodovod.example"
                        forma.TextBox5.Text = "Dva korisnika"
                        Dim poslano = Kanali.Poruka()
                        forma.Button1.PerformClick()
                        naslovi.Add(poslano())
                    End Sub)
                HostProgram.Execute("ESSregO")
            Finally
                DeleteSetting("ESScad", "Registracija")
            End Try
            Assert.Equal({"ESScad - Upozorenje", "ESScad"}, naslovi)
            Dim primljeno = posluzitelj.Primljeno()
            Assert.Contains("RCPT TO:<registracija@ess.example>", primljeno)
            Assert.Contains("Ime i prezime: Ivan Horvat", primljeno)
            Assert.Contains("Napomena: Dva korisnika", primljeno)
        End Using
    End Sub

    ' ESSIMKTKN: each point row of the file (spaces or ";", decimal "." or ",") becomes a point at
    ' its KT with the KT text, and the KN text below on ESS_KN; other rows are skipped. An empty
    ' field or an unreadable file is refused and the form stays.
    <Fact>
    Public Sub ESSIMKTKNImportsThePointRows()
        HostProgram.NewDocument()
        Dim put = Path.Combine(dir, "kt.txt")
        File.WriteAllLines(put, {"naziv x y KT KN", "T1 10.5 20.25 101.30 99.80", "T2;15,0;25,0;102,10", "T3 1 2"})
        Dim naslovi As New List(Of String)
        FileDialogs.WhenShown(Function(f) TypeOf f Is frm_import_kt,
            Sub(f)
                Dim forma = CType(f, frm_import_kt)
                For Each datoteka In {"", Path.Combine(dir, "nema.txt")}
                    forma.TextBox1.Text = datoteka
                    Dim naslov = Kanali.Poruka()
                    forma.Button2.PerformClick()
                    naslovi.Add(naslov())
                Next
                FileDialogs.AnswerNext(put)
                forma.Button1.PerformClick()
                forma.Button2.PerformClick()
            End Sub)
        HostProgram.Execute("ESSIMKTKN")
        Assert.Equal({"ESScad - Upozorenje", "ESScad - Upozorenje"}, naslovi)
        Dim crtez = HostProgram.DumpText()
        Assert.Equal(2, Kanali.Redovi(crtez, " POINT ").Length)
        Assert.Single(Kanali.Redovi(crtez, "POINT layer=ESS_KT color=256 pos=10.5,20.25,101.3"))
        Assert.Single(Kanali.Redovi(crtez, "TEXT layer=ESS_KT color=256 pos=15,25,102.1 text=102.10 height=0.18 "))
        Assert.Single(Kanali.Redovi(crtez, "TEXT layer=ESS_KN color=256 pos=10.5,19.98,99.8 text=99.80 "))
        Assert.Contains("Uvezeno tocaka: 2", HostProgram.Output.ToString())
    End Sub

    ' ESS3d: a pipe whose record names neither ID nor OD gets a solid of its DN (250: radius 0.125).
    <Fact>
    Public Sub ESS3dPipeWithoutIdOrOdIsAsWideAsItsDN()
        DvaKanala(Function(l) l.Contains(" LINE ") AndAlso l.Contains("=60,40,0 ") AndAlso l.Contains("1000=CIJEV "), "1000=5 1000=OD", "1000=5 1000=#")
        HostProgram.Input.Enqueue("ALL")
        HostProgram.Execute("ESS3d")
        Assert.Single(Kanali.Redovi(HostProgram.DumpText(), " 3DSOLID "), Function(s) s.Contains("radius=0.125 ") AndAlso s.Contains("path=60,40,"))
    End Sub
End Class
