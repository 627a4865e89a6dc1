Imports BricscadApp = Bricscad.ApplicationServices.Application
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.IO.Ports
Imports System.Math
Imports System.Text.Encoding

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Bricscad.Runtime
Imports System.IO
Imports AutoSetup.commands
Partial Public Class Class1
    ''' <summary>
    ''' Shared palette set that stays Nothing until ESScad first builds it. ESScad tests it against
    ''' Nothing to choose between one-time setup and simply showing it again, and ESSVODA hides it
    ''' only when it exists.
    ''' </summary>
    Friend Shared m_ps As Bricscad.Windows.PaletteSet = Nothing
    <CommandMethod("ESSIMKTKN")> _
    Public Shared Sub ESSIMKTKN()
        ' Errors are ignored for the whole command, so even if the dialog fails the closing
        ' SetFocus still runs and hands keyboard focus back to the BricsCAD main window.
        On Error Resume Next
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)

        Dim frm_podloga As New frm_import_kt
        ' ShowModalDialog blocks until frm_import_kt closes, so the second SetFocus runs only
        ' after the user has finished with the form.
        Bricscad.ApplicationServices.Application.ShowModalDialog(frm_podloga)
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub
    <CommandMethod("ESSVODA")> _
    Public Shared Sub ESSVODA()
        ' m_ps is Nothing until ESScad has run in this session, so the palette is hidden only when
        ' it has been created.
        If m_ps IsNot Nothing Then m_ps.Visible = False
        Dim doc As Document = BricscadApp.DocumentManager.MdiActiveDocument
        ' Two Escape characters cancel any command still running. The queued ESSVODAcrtanjecvora
        ' string then starts at a clean prompt, and its trailing space works as Enter to submit
        ' it.
        doc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        doc.SendStringToExecute("ESSVODAcrtanjecvora ", True, False, False)
    End Sub
    <CommandMethod("ESSILK")> _
    Public Shared Sub ESSILK()
        ' Refreshes the palette's list view on demand, using the same call that ESScad makes each
        ' time it shows the palette.
        ispuni_listview_kanalima()
    End Sub

    'Loading palette user control
    <CommandMethod("ESScad")>
    Public Shared Sub ESScad()
        ' With Resume Next, a failing registry read, setting lookup or control update is skipped,
        ' and the rest of the palette setup still runs.
        On Error Resume Next

        UKLJUCI_ROLLOVER()

        ' With no POMserver_ESS value, POM_SERVER is 0 and the prov_lic branch of the license gate
        ' in the other commands is skipped. Otherwise POM_SERVER and POM_SERVER_EMAIL are both
        ' read from the same registry key.
        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ESSmonitor", "POMserver_ESS", Nothing) Is Nothing Then

            POM_SERVER = 0
        Else

            POM_SERVER = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ESSmonitor", "POMserver_ESS", Nothing)
            POM_SERVER_EMAIL = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ESSmonitor", "POMemail_ESS", Nothing)

        End If

        ' Each of the three flags becomes 1 only when its stored setting is exactly "1". Any other
        ' value, including a setting that was never saved, gives 0.
        If GetSetting("ESScad", "Provjera", "FUZDUZNI") = "1" Then
            v19_farbaj_uzduzni = 1
        Else
            v19_farbaj_uzduzni = 0
        End If
        If GetSetting("ESScad", "Provjera", "ROLLOVER") = "1" Then
            v19_rollover = 1
        Else
            v19_rollover = 0
        End If
        If GetSetting("ESScad", "Provjera", "PTEREN") = "1" Then
            v19_postojeci_teren = 1

        Else
            v19_postojeci_teren = 0

        End If

        gasi_start_bar()
        ' First-run branch: it configures the palette control, builds the palette set and
        ' subscribes the document handlers. Each later call takes the Else branch.
        If m_ps Is Nothing Then
            mypalleteWD.CheckBox3.Checked = True
            mypalleteWD.RadioButton3.Checked = True
            mypalleteWD.RadioButton3.Enabled = False
            mypalleteWD.CheckBox7.Text = "DN/OD"
            ' Default pipe identifier, set together with the checkbox caption so that both start
            ' in step on the first run.
            G_PODATAK4_CIJEV_ID = "PE-HD KOR"
            ' The four network types are added only on the first run, so opening the palette again
            ' does not duplicate the combo box entries.
            mypalleteWD.ComboBox1.Items.Add("plinovod")
            mypalleteWD.ComboBox1.Items.Add("struja")
            mypalleteWD.ComboBox1.Items.Add("vodovod")
            mypalleteWD.ComboBox1.Items.Add("telefon")

            ' The palette set is created once and kept in m_ps for the session. Its title is the
            ' same string that the setting lookups above use as the application name.
            m_ps = New Bricscad.Windows.PaletteSet("ESScad")

            m_ps.Size = New Size(310, 630)
            m_ps.MinimumSize = New Size(310, 630)

            ' DockEnabled limits docking to the top edge, matching the Dock value set around it.
            ' MinimumSize keeps the 310 x 630 layout from shrinking.
            m_ps.Dock = Bricscad.Windows.DockSides.Top
            m_ps.DockEnabled = Bricscad.Windows.DockSides.Top
            m_ps.Dock = Bricscad.Windows.DockSides.Top
            m_ps.Size = New Size(310, 630)
            ' The shared mypalleteWD user control is hosted as the single tab. RadioButton1 is
            ' checked only after the control has been added.
            m_ps.Add("ESScad Palette", mypalleteWD)
            mypalleteWD.RadioButton1.Checked = True

            m_ps.KeepFocus = True
            m_ps.Visible = True
            ' The list view is filled after the palette becomes visible, so its first display
            ' already shows current data.
            ispuni_listview_kanalima()
            ' All three DocumentBecameCurrent handlers are attached only here, once per session.
            ' Attaching them on every ESScad call would run each handler several times for a
            ' single document switch.
            AddHandler Bricscad.ApplicationServices.Application.DocumentManager.DocumentBecameCurrent, AddressOf document_fokus
            AddHandler Bricscad.ApplicationServices.Application.DocumentManager.DocumentBecameCurrent, AddressOf document_fokus1
            AddHandler Bricscad.ApplicationServices.Application.DocumentManager.DocumentBecameCurrent, AddressOf document_fokus2

        Else

            ' On later runs only the radio button state, visibility and list contents are
            ' refreshed. The controls and handlers from the first run are reused.
            mypalleteWD.RadioButton3.Checked = True
            mypalleteWD.RadioButton3.Enabled = False
            m_ps.Visible = True
            ispuni_listview_kanalima()

        End If

        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub

    <CommandMethod("ESSuvoz")> _
    Public Shared Sub ESScaduvoz()
        ' The command does its work only while the palette control is visible. Otherwise it just
        ' returns focus to the main window.
        If mypalleteWD.Visible = True Then
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next
            ' The license gate runs when brojac_puta is 0 or at least 35. It resets the counter to
            ' 1 and the final increment makes it 2. Runs then start at 2, 3, … 34 and skip the
            ' gate, and the run that starts at 35 checks again, so after the first run the check
            ' repeats every 34 completed runs.
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                '------dodatno------------------
                Err.Number() = 0
                'ispitajmo da li ima USB ključa
                Dim serijskiPC As String = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")

                ' A USB lookup result equal to the fixed marker grants both the main and the
                ' GEOMODUL access flags. All server and online checks are skipped.
                If serijskiPC = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number() = 0
                Else

                    Err.Number() = 0
                    Dim dll As Object
                    ' prov_lic is tried only when ESScad found POMserver_ESS set to 1. An error
                    ' from it, or the result "XXX", falls through to the online checks. Any other
                    ' result grants access and jumps to kraj, skipping the version and network
                    ' checks.
                    If POM_SERVER = 1 Then
                        Dim oso = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number() = 0
                        Else

                            If oso = "XXX" Then
                                GoTo ovdje_u_provjeru_prog
                            End If
                            VIPkorisnik = "DA"
                            Err.Number() = 0
                            GoTo kraj
                        End If
                    End If

' Creating these requests sends nothing. Traffic happens only at the GetResponse calls below, in a
' fixed order: first connectivity, then version.
ovdje_u_provjeru_prog: Dim myRequest1 As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create("http://www.cadtools.example/notepadA1v18.txt")
                    Dim myResponse1 As System.Net.HttpWebResponse = Nothing
                    Dim Alaz_Probaj As String

                    Dim myRequest2 As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create("http://www.cadtools.example/notepadA.txt")
                    Dim myResponse2 As System.Net.HttpWebResponse = Nothing
                    Err.Number() = 0
                    ' The COM component must be creatable and its property readable. If either
                    ' fails, Err is set and the command stops with an installation message, before
                    ' any network request is made.
                    dll = CreateObject("ESSdllv20.klasa_racunanje1")
                    Alaz_Probaj = dll.racunanje_proba
                    If Err.Number() <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", 0, "ESScad")
                        Err.Number() = 0
                        Exit Sub
                    End If
                    Err.Number() = 0

                    ' This first request serves as the connectivity probe. If GetResponse fails,
                    ' the command shows a warning and ends without running its action.
                    myResponse2 = myRequest2.GetResponse
                    If Err.Number() <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", 0, "ESScad - Upozorenje")
                        Err.Number() = 0
                        Exit Sub
                    End If

                    myResponse2.Close()
                    myRequest2.Abort()

                    Err.Number() = 0

                    ' The logic is inverted here: a successful response means this version has
                    ' been withdrawn, so the command stops. A failed request (Err set) is the case
                    ' that lets execution continue.
                    myResponse1 = myRequest1.GetResponse
                    If Err.Number() = 0 Then

                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", 0, "ESScad - Upozorenje")
                        Err.Number() = 0
                        Exit Sub
                    End If
                    ' On the continuing path myResponse1 is Nothing, so Close raises an error that
                    ' Resume Next swallows. The reset below clears it before the next check.
                    myResponse1.Close()
                    myRequest1.Abort()

                    Err.Number() = 0
                    ' The per-user lookup runs only while VIPkorisnik is still empty. Once it
                    ' holds "DA" or "NE" in shared state, later passes through this gate reuse
                    ' that answer.
                    If VIPkorisnik = "" Then
                        Dim myRequest3 As System.Net.HttpWebRequest

                        Dim myResponse3 As System.Net.HttpWebResponse
                        Dim BC_1, Provjeren_zaglavlje_1 As String
                        Dim dll1 As Object
                        Err.Number() = 0
                        dll1 = CreateObject("ESSdllv20.klasa_racunanje1")
                        ' The identifier returned by the COM component becomes the file name
                        ' requested from the per-user folder. If reading it fails, the command
                        ' ends silently.
                        BC_1 = dll1.racunanje_bc1
                        Provjeren_zaglavlje_1 = BC_1
                        If Err.Number() <> 0 Then
                            Exit Sub
                        End If

                        myRequest3 = System.Net.HttpWebRequest.Create("http://www.cadtools.example/korisnik_ESScad/" & Provjeren_zaglavlje_1 & ".txt")
                        myResponse3 = Nothing
                        myResponse3 = myRequest3.GetResponse
                        ' A reachable per-user file marks the user "DA", and any request error
                        ' marks "NE". Either value stops this lookup on later passes.
                        If Err.Number() = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If
                        myResponse3.Close()
                        myRequest3.Abort()
                    End If
                End If

' kraj is reached both by normal fall-through and by the prov_lic jump. Setting the counter to 1
' starts the next 34-run cycle.
kraj:           brojac_puta = 1
            End If
            If VIPkorisnik = "NE" Then
            End If
            Err.Number() = 0

            ' Pocetne_postavke runs after the gate on every call, whether or not this call re-ran
            ' the license checks, and before the import form opens.
            Pocetne_postavke()
            '-------------------------------
            Dim Forma_uvoz1 As Forma_uvoz
            Forma_uvoz1 = New Forma_uvoz()
            BricscadApp.ShowModalDialog(Forma_uvoz1)
            provjera_kanala_ESS()

            ' Every early Exit Sub in the gate skips this increment, leaving the counter at 0 or
            ' at least 35, so the next call runs the full gate again.
            brojac_puta = brojac_puta + 1
        End If
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub
    <CommandMethod("ESSKORIGIRAJTROKUT")> _
    Public Shared Sub ESScadKORIGITAJTROKUT()
        ' Same gate as ESSuvoz, driven by the same shared brojac_puta. Runs of any of the three
        ' gated commands therefore count toward one common 34-run cycle. Only the action after
        ' Pocetne_postavke differs.
        If mypalleteWD.Visible = True Then
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next
            If brojac_puta = 0 Or brojac_puta >= 35 Then

                '------dodatno------------------
                Err.Number() = 0
                'ispitajmo da li ima USB ključa
                Dim serijskiPC As String = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")

                If serijskiPC = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number() = 0
                Else

                    Err.Number() = 0
                    Dim dll As Object
                    If POM_SERVER = 1 Then
                        Dim oso = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number() = 0
                        Else

                            If oso = "XXX" Then
                                GoTo ovdje_u_provjeru_prog
                            End If
                            VIPkorisnik = "DA"
                            Err.Number() = 0
                            GoTo kraj
                        End If
                    End If

' The labels here are local to this method, so the same names as in ESSuvoz do not conflict. The
' jump targets and the request order are the same.
ovdje_u_provjeru_prog: Dim myRequest1 As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create("http://www.cadtools.example/notepadA1v18.txt")
                    Dim myResponse1 As System.Net.HttpWebResponse = Nothing
                    Dim Alaz_Probaj As String

                    Dim myRequest2 As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create("http://www.cadtools.example/notepadA.txt")
                    Dim myResponse2 As System.Net.HttpWebResponse = Nothing
                    Err.Number() = 0
                    dll = CreateObject("ESSdllv20.klasa_racunanje1")
                    Alaz_Probaj = dll.racunanje_proba
                    If Err.Number() <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", 0, "ESScad")
                        Err.Number() = 0
                        Exit Sub
                    End If
                    Err.Number() = 0

                    myResponse2 = myRequest2.GetResponse
                    If Err.Number() <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", 0, "ESScad - Upozorenje")
                        Err.Number() = 0
                        Exit Sub
                    End If

                    myResponse2.Close()
                    myRequest2.Abort()

                    Err.Number() = 0

                    myResponse1 = myRequest1.GetResponse
                    If Err.Number() = 0 Then

                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", 0, "ESScad - Upozorenje")
                        Err.Number() = 0
                        Exit Sub
                    End If
                    myResponse1.Close()
                    myRequest1.Abort()

                    Err.Number() = 0
                    If VIPkorisnik = "" Then
                        Dim myRequest3 As System.Net.HttpWebRequest

                        Dim myResponse3 As System.Net.HttpWebResponse
                        Dim BC_1, Provjeren_zaglavlje_1 As String
                        Dim dll1 As Object
                        Err.Number() = 0
                        dll1 = CreateObject("ESSdllv20.klasa_racunanje1")
                        BC_1 = dll1.racunanje_bc1
                        Provjeren_zaglavlje_1 = BC_1
                        If Err.Number() <> 0 Then
                            Exit Sub
                        End If

                        myRequest3 = System.Net.HttpWebRequest.Create("http://www.cadtools.example/korisnik_ESScad/" & Provjeren_zaglavlje_1 & ".txt")
                        myResponse3 = Nothing
                        myResponse3 = myRequest3.GetResponse
                        If Err.Number() = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If
                        myResponse3.Close()
                        myRequest3.Abort()
                    End If
                End If
' Both the prov_lic jump and the normal path arrive here to restart the counter cycle.
kraj:

                brojac_puta = 1

            End If
            If VIPkorisnik = "NE" Then
            End If
            Err.Number() = 0

            ' After the common initialisation, this command runs the triangle correction in
            ' Class_tri instead of opening a form, then runs the same channel check.
            Pocetne_postavke()
            '-------------------------------
            Class_tri.korigiraj_trokut()
            provjera_kanala_ESS()
            brojac_puta = brojac_puta + 1
        End If
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub

    <CommandMethod("ESScopy")>
    Public Shared Sub ESScadcopy()
        ' Same visibility condition, license gate and shared counter as the other two gated
        ' commands.
        If mypalleteWD.Visible = True Then
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                '------dodatno------------------
                Err.Number() = 0
                'ispitajmo da li ima USB ključa
                Dim serijskiPC As String = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")

                If serijskiPC = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number() = 0
                Else

                    Err.Number() = 0
                    Dim dll As Object
                    If POM_SERVER = 1 Then
                        Dim oso = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number() = 0
                        Else

                            If oso = "XXX" Then
                                GoTo ovdje_u_provjeru_prog
                            End If
                            VIPkorisnik = "DA"
                            Err.Number() = 0
                            GoTo kraj
                        End If
                    End If

' Identical online sequence: COM probe, connectivity request, inverted version request, then the
' optional per-user lookup.
ovdje_u_provjeru_prog: Dim myRequest1 As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create("http://www.cadtools.example/notepadA1v18.txt")
                    Dim myResponse1 As System.Net.HttpWebResponse = Nothing
                    Dim Alaz_Probaj As String

                    Dim myRequest2 As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create("http://www.cadtools.example/notepadA.txt")
                    Dim myResponse2 As System.Net.HttpWebResponse = Nothing
                    Err.Number() = 0
                    dll = CreateObject("ESSdllv20.klasa_racunanje1")
                    Alaz_Probaj = dll.racunanje_proba
                    If Err.Number() <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", 0, "ESScad")
                        Err.Number() = 0
                        Exit Sub
                    End If
                    Err.Number() = 0

                    myResponse2 = myRequest2.GetResponse
                    If Err.Number() <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", 0, "ESScad - Upozorenje")
                        Err.Number() = 0
                        Exit Sub
                    End If

                    myResponse2.Close()
                    myRequest2.Abort()

                    Err.Number() = 0

                    myResponse1 = myRequest1.GetResponse
                    If Err.Number() = 0 Then

                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", 0, "ESScad - Upozorenje")
                        Err.Number() = 0
                        Exit Sub
                    End If
                    myResponse1.Close()
                    myRequest1.Abort()

                    Err.Number() = 0
                    If VIPkorisnik = "" Then
                        Dim myRequest3 As System.Net.HttpWebRequest

                        Dim myResponse3 As System.Net.HttpWebResponse
                        Dim BC_1, Provjeren_zaglavlje_1 As String
                        Dim dll1 As Object
                        Err.Number() = 0
                        dll1 = CreateObject("ESSdllv20.klasa_racunanje1")
                        BC_1 = dll1.racunanje_bc1
                        Provjeren_zaglavlje_1 = BC_1
                        If Err.Number() <> 0 Then
                            Exit Sub
                        End If

                        myRequest3 = System.Net.HttpWebRequest.Create("http://www.cadtools.example/korisnik_ESScad/" & Provjeren_zaglavlje_1 & ".txt")
                        myResponse3 = Nothing
                        myResponse3 = myRequest3.GetResponse
                        If Err.Number() = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If
                        myResponse3.Close()
                        myRequest3.Abort()
                    End If
                End If
' Shared exit of the gate for both the jump and the fall-through path.
kraj:

                brojac_puta = 1
            End If
            If VIPkorisnik = "NE" Then
            End If
            Err.Number() = 0

            ' After initialisation, this command copies a channel with kopiranjekanala, then runs
            ' the same channel check. The increment that follows counts the run toward the next
            ' gate check.
            Pocetne_postavke()
            '-------------------------------
            kopiranjekanala()
            provjera_kanala_ESS()

            brojac_puta = brojac_puta + 1
        End If
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub


End Class
