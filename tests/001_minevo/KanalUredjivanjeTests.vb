Imports System.IO
Imports System.Windows.Forms
Imports CadApp = Bricscad.ApplicationServices.Application
Imports Bricscad.Host
Imports minevo
Imports Teigha.DatabaseServices
Imports Xunit

' Editing and checking whole channels, on the two-channel drawing (Kanali.DvaKanala), through the
' lines the commands run behind their licence checks: ESScopy, ESSkanalbris, ESSrotKANAL, ESSboja,
' ESSopkan, the channel-record check with ESSprovjerakanalada/ne, ESSKORIGIRAJTROKUT and ESSfixkanal,
' ESSprovjera/1, the USERS commands ESSZOOMK/GASIK/PALIK/ZOOMU and ESSuvoz.
Public Class KanalUredjivanjeTests

    ''' <summary>
    ''' Reads the named layer's record from the active drawing's layer table in its own short
    ''' transaction; the tests check only its Color and IsOff.
    ''' </summary>
    Private Shared Function Lejer(ime As String) As LayerTableRecord
        Dim db = CadApp.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction()
            Return CType(tr.GetObject(CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)(ime), OpenMode.ForRead), LayerTableRecord)
        End Using
    End Function

    <Fact>
    Public Sub ESScopyCopiesAChannelOntoANewOne()
        Dim crtez = Kanali.DvaKanala()
        ' The two points give a displacement of 100 along x, so the copy of channel 1 lands 100 to
        ' the right and its branch manhole moves from (30,40) to (130,40). With channels 1 and 2
        ' already present, the copy becomes channel 3.
        crtez = Kanali.Pokreni("CALL Module1.kopiranjekanala", Kanali.Rucka(crtez, "LINE layer=ESS_KANAL_1 "), "0,0", "100,0")
        ' Channel 1 has three manholes, (0,0), (30,40) and (60,40), so the copy has three as well.
        Assert.Equal(3, Kanali.Redovi(crtez, "layer=ESS_KANAL_3 ").Count(Function(l) l.Contains("REVIZIJSKO OKNO")))
        ' Two lines touch (130,40): the pipe that starts there and the pipe that ends there, since
        ' each pipe runs from the later manhole back to the earlier one.
        Assert.Equal(2, Kanali.Redovi(crtez, "LINE layer=ESS_KANAL_3 ").Count(Function(l) l.Contains("130,40,0")))
        ' Its pipes too carry channel 3 (field 22).
        Assert.All(Kanali.Redovi(crtez, "LINE layer=ESS_KANAL_3 "), Sub(l) Assert.Contains(" 1000=3 1000=# 1000=# 1000=# 1000=# 1000=# 1000=# 1000=", l))
        ' Exactly one palette marker record exists for the new channel.
        Assert.Single(Kanali.Redovi(crtez, "1001=ESScad_KANAL 1000=3"))
        ' The copied branch manhole belongs to channel 3 only.
        Assert.Contains("1000=3 1000=98.5 ", Kanali.Redovi(crtez, "pos=130,40,0 rot")(0))
        ' The copied list holds the three manholes and the two pipes between them, which makes
        ' five ids.
        Assert.Equal(5, Kanali.Redovi(crtez, "1001=ESScad_KANAL3 ")(0).Split(";"c).Length)
    End Sub

    <Fact>
    Public Sub ESSkanalbrisErasesTheChannelAndItsRecordsButNotTheSharedManhole()
        Dim crtez = Kanali.DvaKanala()
        ' The drawing returned here is not needed; brisanje_nevidljivih_objekata then removes what
        ' the erase left hidden, and only the drawing after that step is checked.
        Kanali.Pokreni("CALL Module1.bris_kanal", Kanali.Rucka(crtez, "LINE layer=ESS_KANAL_2 "))
        crtez = Kanali.Pokreni("CALL Module1.brisanje_nevidljivih_objekata")
        ' No line names channel 2's layer, channel 2's list record ("KANAL2 " does not match the
        ' settings record) or its palette marker, while channel 1's marker stays.
        Assert.Empty(Kanali.Redovi(crtez, "ESS_KANAL_2"))
        Assert.Empty(Kanali.Redovi(crtez, "KANAL2 "))
        Assert.Empty(Kanali.Redovi(crtez, "1001=ESScad_KANAL 1000=2"))
        Assert.Single(Kanali.Redovi(crtez, "1001=ESScad_KANAL 1000=1"))
        ' The junction manhole survives, and its field 22 now holds only "1" instead of "1;2".
        Assert.Contains("1000=1 1000=98.5 ", Kanali.Redovi(crtez, "pos=30,40,0 rot")(0))
    End Sub

    <Fact>
    Public Sub ESSrotKANALTurnsTheMainChannelsOrderAndChainages()
        Dim crtez = Kanali.DvaKanala()
        Dim lista = Kanali.Redovi(crtez, "1001=ESScad_KANAL1 ")(0)
        ' The text after the last "=" is the ordered id list, so the expected value is that list
        ' reversed.
        lista = lista.Substring(lista.LastIndexOf("=") + 1)
        FileDialogs.WhenShown(Function(f) TypeOf f Is Form_zakreni_kan, Sub(f) CType(f, Form_zakreni_kan).Button1.PerformClick())
        crtez = Kanali.Pokreni("CALL Module1.zakreni_kanal", Kanali.Rucka(crtez, "LINE layer=ESS_KANAL_1 "))
        Assert.EndsWith("=" & String.Join(";", lista.Split(";"c).Reverse()), Kanali.Redovi(crtez, "1001=ESScad_KANAL1 ")(0))
        Assert.Single(Kanali.Redovi(crtez, "1001=ESScad_KANAL_POSTAVKE_1 1000=Glavni 1000=Mjesoviti 1000=1"))
        ' Chainage (field 8) now runs from the manhole at (60,40).
        Assert.Contains("1000=RO1 1000=100 1000=100 1000=80 ", Kanali.Redovi(crtez, "pos=0,0,0 rot")(0))
        Assert.Contains("1000=RO3 1000=100 1000=100 1000=0 ", Kanali.Redovi(crtez, "pos=60,40,0 rot")(0))
    End Sub

    <Fact>
    Public Sub ESSbojaRecoloursTheLayerAndESSopkanRenamesTheChannel()
        Dim crtez = Kanali.DvaKanala()
        FileDialogs.WhenShown(Function(f) TypeOf f Is Bricscad.Windows.ColorDialog,
            Sub(f)
                ' ACI index 3 is green, which is what ColorNameForDisplay reports afterwards.
                CType(f, Bricscad.Windows.ColorDialog).Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, 3)
                f.DialogResult = DialogResult.OK
            End Sub)
        Kanali.Pokreni("CALL Module1.mjenjaj_boju_kanala", Kanali.Rucka(crtez, "LINE layer=ESS_KANAL_2 "))
        Assert.Equal("green", Lejer("ESS_KANAL_2").Color.ColorNameForDisplay)
        ' Only the picked channel's layer changes colour.
        Assert.NotEqual("green", Lejer("ESS_KANAL_1").Color.ColorNameForDisplay)

        ' The rename prompt is recognised by its "ESScad" title and a text box; its first text box
        ' takes the new name.
        FileDialogs.WhenShown(Function(f) f.Text = "ESScad" AndAlso f.Controls.OfType(Of TextBox)().Any(),
            Sub(f)
                f.Controls.OfType(Of TextBox)().First().Text = "Sporedni B"
                f.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
            End Sub)
        crtez = Kanali.Pokreni("CALL Module1.mjenjaj_opis_kanala", Kanali.Rucka(crtez, "LINE layer=ESS_KANAL_2 "))
        ' A name containing a space appears quoted in the DUMP line.
        Assert.Single(Kanali.Redovi(crtez, "1001=ESScad_KANAL_POSTAVKE_2 1000=""Sporedni B"""))
        ' The palette row shows the channel number followed by the new name.
        Assert.Contains("2 Sporedni B", mypalleteWD.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & " " & i.SubItems(1).Text))
    End Sub

    ' ESSprovjerakanalada turns on the check each command runs last (ESSKORIGIRAJTROKUT runs only
    ' it); a list out of manhole, pipe order is reported, ESSfixkanal writes it again from the
    ' drawing, and ESSprovjerakanalane turns the check off.
    <Fact>
    Public Sub TheChannelCheckReportsABrokenListAndESSfixkanalRepairsIt()
        ' The check's on/off state lives in the user's settings, so it is read here and written
        ' back in Finally, whatever the test leaves behind.
        Dim bio = GetSetting("ESScad", "Provjera", "Provjerakanalada", "")
        Try
            Dim crtez = Kanali.DvaKanala()
            Dim ispravna = Kanali.Redovi(crtez, "1001=ESScad_KANAL1 ")(0)
            Dim oibovi = ispravna.Substring(ispravna.LastIndexOf("=") + 1).Split(";"c)
            ' Swapping the second and third ids breaks the alternating manhole, pipe order the
            ' check expects. The whole list string is replaced in the dumped text, which is then
            ' opened as a new document.
            Dim pokvareni = crtez.Replace(String.Join(";", oibovi), String.Join(";", {oibovi(0), oibovi(2), oibovi(1), oibovi(3), oibovi(4)}))
            Dim put = Path.Combine(Path.GetTempPath(), "kanal_los" & Guid.NewGuid().ToString("N") & ".txt")
            File.WriteAllText(put, pokvareni)
            HostProgram.Open(put)
            HostProgram.Execute("ESScad")

            ' Each call of zatvori arms a handler that records the next message box's title and
            ' closes it, so every expected box must have zatvori called before it.
            Dim poruke As New List(Of String)
            Dim zatvori = Sub() FileDialogs.WhenShown(Function(f) f.GetType().Name = "MessageBoxForm",
                Sub(f)
                    poruke.Add(f.Text)
                    f.Close()
                End Sub)
            ' With the check off, the first check call is expected to show nothing, so no handler
            ' is armed for it.
            HostProgram.Execute("ESSprovjerakanalane")
            HostProgram.Execute("CALL Module2.provjera_kanala_ESS")
            HostProgram.Execute("ESSprovjerakanalada")
            zatvori()
            HostProgram.Execute("CALL Module2.provjera_kanala_ESS")
            ' Once the check is turned on, the broken list yields exactly one warning.
            Assert.Equal({"ESScad - Upozorenje"}, poruke)

            ' The FIX form's list contributes "Kanal 1"; zatvori is armed before Button1 so that
            ' the "ESScad" box following the repair is caught too.
            FileDialogs.WhenShown(Function(f) TypeOf f Is FIX,
                Sub(f)
                    poruke.AddRange(CType(f, FIX).ListBox1.Items.Cast(Of String)())
                    zatvori()
                    CType(f, FIX).Button1.PerformClick()
                End Sub)
            crtez = Kanali.Pokreni("ESSfixkanal")
            ' The repair restores the original list exactly.
            Assert.Equal(ispravna, Kanali.Redovi(crtez, "1001=ESScad_KANAL1 ")(0))
            Assert.Equal({"ESScad - Upozorenje", "Kanal 1", "ESScad"}, poruke)
            HostProgram.Execute("CALL Module2.provjera_kanala_ESS")
            ' Checking again after the repair opens no box, so the count stays at 3.
            Assert.Equal(3, poruke.Count)
            ' Only output written after this point is searched.
            Dim od = HostProgram.Output.Length
            HostProgram.Execute("ESSprovjera")
            HostProgram.Execute("ESSprovjera1")
            Assert.Contains("Zapisi kanala su ispravni.", HostProgram.Output.ToString(od, HostProgram.Output.Length - od))
            Assert.Contains("Svi objekti su u zapisima svojih kanala.", HostProgram.Output.ToString(od, HostProgram.Output.Length - od))
        Finally
            SaveSetting("ESScad", "Provjera", "Provjerakanalada", bio)
        End Try
    End Sub

    ' ESSprovjera finds a listed object missing, ESSprovjera1 an object left off its channel's list.
    <Fact>
    Public Sub ESSprovjeraAndESSprovjera1ReportWhatTheListsMiss()
        Dim crtez = Kanali.DvaKanala()
        Dim ispravna = Kanali.Redovi(crtez, "1001=ESScad_KANAL2 ")(0)
        Dim oibovi = ispravna.Substring(ispravna.LastIndexOf("=") + 1).Split(";"c)
        Dim put = Path.Combine(Path.GetTempPath(), "kanal_nepotpun" & Guid.NewGuid().ToString("N") & ".txt")
        ' The third id of channel 2 (a manhole) is replaced by "R0", which names no object. The
        ' list therefore points at something missing and omits a real manhole.
        File.WriteAllText(put, crtez.Replace(ispravna, ispravna.Replace(oibovi(2), "R0")))
        HostProgram.Open(put)
        Dim od = HostProgram.Output.Length
        HostProgram.Execute("ESSprovjera")
        HostProgram.Execute("ESSprovjera1")
        Dim izlaz = HostProgram.Output.ToString(od, HostProgram.Output.Length - od)
        Assert.Contains("Kanal 2: objekt R0 ne postoji na crtezu.", izlaz)
        ' The omitted manhole is reported by its id and its kind.
        Assert.Contains("Objekt " & oibovi(2) & " (REVIZIJSKO OKNO) nije u zapisu kanala 2.", izlaz)
    End Sub

    ' Another program names the channel in USERS1-5 (ESSCAD, USERS2 to zoom, USERS3 to switch); the
    ' palette's context menu works on the channel picked in its list.
    <Fact>
    Public Sub TheUsersCommandsAndThePalettesMenuZoomAndSwitchAChannel()
        Kanali.DvaKanala()
        Dim ed = CadApp.DocumentManager.MdiActiveDocument.Editor
        CadApp.SetSystemVariable("USERS1", "ESSCAD")
        ' USERS2 names channel 2, which runs from (30,40) to (30,80), so its view centre is
        ' (30,60).
        CadApp.SetSystemVariable("USERS2", "2")
        HostProgram.Execute("ESSZOOMK")
        Assert.Equal(New Teigha.Geometry.Point2d(30, 60), ed.GetCurrentView().CenterPoint)
        ' The command clears USERS1 after use.
        Assert.Equal("", CadApp.GetSystemVariable("USERS1"))

        ' The first palette row is channel 1.
        mypalleteWD.ListView1.Items(0).Selected = True
        mypalleteWD.PaligasiKanalToolStripMenuItem.PerformClick()
        ' Running an empty line only dumps the drawing.
        Dim crtez = Kanali.Pokreni("")
        Assert.True(Lejer("ESS_KANAL_1").IsOff)
        ' Switching the channel off also turns off its pipe-label layer.
        Assert.True(Lejer("ESS_KANAL_1_T_CIJEVI").IsOff)
        Assert.False(Lejer("ESS_KANAL_2").IsOff)
        ' The switched-off state is recorded in the drawing.
        Assert.Single(Kanali.Redovi(crtez, "1001=ElneVo_UGASEN1 1000=1"))

        CadApp.SetSystemVariable("USERS1", "ESSCAD")
        CadApp.SetSystemVariable("USERS3", "1")
        ' USERS3 picks channel 1 to switch back on, and its record goes away.
        crtez = Kanali.Pokreni("ESSPALIK")
        Assert.False(Lejer("ESS_KANAL_1").IsOff)
        Assert.Empty(Kanali.Redovi(crtez, "ElneVo_UGASEN"))

        ' A channel with no objects: the view and the drawing stay as they are.
        CadApp.SetSystemVariable("USERS1", "ESSCAD")
        ' Channel 9 does not exist.
        CadApp.SetSystemVariable("USERS3", "9")
        Assert.Equal(crtez, Kanali.Pokreni("ESSGASIK"))
        HostProgram.Execute("ESSZOOMU")
        ' The view keeps the centre set by the earlier zoom.
        Assert.Equal(New Teigha.Geometry.Point2d(30, 60), ed.GetCurrentView().CenterPoint)
    End Sub

    ' "Da", then a saved drawing: this drawing's channels become plain graphics, the other's come in.
    <Fact>
    Public Sub ESSuvozConvertsTheChannelsAndImportsThoseOfAnotherDrawing()
        ' The two-channel drawing is written out as the source to import into a fresh document
        ' that holds one channel of its own.
        Dim izvor = Kanali.DvaKanala()
        Dim put = Path.Combine(Path.GetTempPath(), "kanal_izvor" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(put, izvor)
        HostProgram.NewDocument()
        HostProgram.Execute("ESScad")
        Kanali.Crtaj("Stari", "500,0", "500,50")
        ' Button2 answers "Da", and the next file prompt receives the saved path.
        FileDialogs.WhenShown(Function(f) TypeOf f Is Forma_uvoz, Sub(f) CType(f, Forma_uvoz).Button2.PerformClick())
        FileDialogs.AnswerNext(put)
        Dim crtez = Kanali.Pokreni("SHOW Forma_uvoz")
        ' The existing channel's pipe at (500,50) keeps its geometry but loses its extended data.
        Assert.DoesNotContain("1001", Kanali.Redovi(crtez, "LINE layer=ESS_KANAL_1 ").Single(Function(l) l.Contains("500,50,0")))
        ' Its manholes no longer remain as block references.
        Assert.DoesNotContain(Kanali.Redovi(crtez, " INSERT "), Function(l) l.Contains("pos=500,"))
        ' Every record-bearing line now comes from the import, so the count matches the source's.
        Assert.Equal(Kanali.Redovi(izvor, "1001=").Length, Kanali.Redovi(crtez, "1001=").Length)
        Assert.Single(Kanali.Redovi(crtez, "1001=ESScad_KANAL_POSTAVKE_2 1000=Sporedni"))
    End Sub

    ' ESSuvoz on a tagged text of the default alignment (left, on its baseline), with an empty
    ' drawing to import: the plain text that replaces it stays at its insertion point.
    <Fact>
    Public Sub ESSuvozLeavesAConvertedTextInItsPlace()
        Dim put = Path.Combine(Path.GetTempPath(), "tekst" & Guid.NewGuid().ToString("N") & ".txt")
        ' A single tagged TEXT line forms the drawing; an empty file is the one to import.
        File.WriteAllText(put, "TEXT layer=0 pos=500,10,0 text=RO9 height=0.25 1001=ESScad 1000=x" & vbLf)
        File.WriteAllText(put & ".prazan.txt", "")
        HostProgram.Load(GetType(UserControl1).Assembly)
        HostProgram.Open(put)
        HostProgram.Execute("ESScad")
        FileDialogs.WhenShown(Function(f) TypeOf f Is Forma_uvoz, Sub(f) CType(f, Forma_uvoz).Button2.PerformClick())
        FileDialogs.AnswerNext(put & ".prazan.txt")
        Dim crtez = Kanali.Pokreni("SHOW Forma_uvoz")
        ' The replacing text has no extended data, keeps its position, height and rotation, and
        ' takes colour 256 (ByLayer).
        Assert.EndsWith(" TEXT layer=0 color=256 pos=500,10,0 text=RO9 height=0.25 rot=0", Kanali.Redovi(crtez, "text=RO9").Single())
    End Sub

End Class
