Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System.Net

Imports System.Object
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Teigha.Geometry
Imports System.Management
Imports Teigha.ApplicationServices
Imports Newtonsoft.Json

Partial Public Class Class1

    ''' <summary>
    ''' Three BricsCAD commands share one license gate before doing their work. ESSspec calls
    ''' Specifikacija, ESSmicanje calls micanje_objekta and brisanje_nevidljivih_objekata, and
    ''' ESSpostavke copies the settings into frm_Postavke and shows it modally. Each command runs
    ''' only while mypalleteWD is visible, and it runs under On Error Resume Next, so failures are
    ''' read from Err.Number instead of being thrown. The gate runs when the shared counter
    ''' brojac_puta is 0 or at least 35. It stores its verdict in VIPkorisnik and
    ''' VIPkorisnik_GEOMODUL, and a completed run then advances the counter.
    ''' </summary>
    <CommandMethod("ESSspec")> _
    Public Shared Sub ESScadSPEC()

        ' When the palette is hidden, the whole body is skipped and only the focus call at the end
        ' runs.
        If mypalleteWD.Visible = True Then


            ' From here on every runtime error is suppressed and execution resumes at the next
            ' statement, so each step that must be tested is preceded by clearing Err.Number and
            ' followed by a check of it.
            On Error Resume Next
            ' This runs before the gate, on every visible call, whether or not a license check is
            ' due.
            PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next
            Dim acaddoc As Bricscad.ApplicationServices.Document
            Dim ESS_INSERTIRANJE_krug As Integer

            Dim httploc1 As HttpWebRequest = Nothing
            Dim urlvb1 As String = Nothing
            Dim respo1 As HttpWebResponse = Nothing

            ' httploc3 tests connectivity and httploc1 tests the version marker; both are created
            ' only on the online path below.
            Dim httploc3 As HttpWebRequest = Nothing
            Dim urlvb3 As String = Nothing
            Dim respo3 As HttpWebResponse = Nothing

            ' The gate runs on the first call (counter 0) and again once the counter reaches 35.
            ' Example: the check sets the counter to 1 and that run ends at 2, and each later
            ' completed run adds 1. The 35th run counted from the checking run therefore starts at
            ' 35 and checks again, which gives one check every 34 completed runs.
            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Err.Number = 0

                Dim str_usb_server As String

                ' Only the exact return value "KoRiSnIk" grants both flags here and skips the
                ' license lookup and every network request; any other value continues to the Else
                ' branch.
                str_usb_server = USBinformacija("YOUR_USB_SERIAL_1;YOUR_USB_SERIAL_2")

                If str_usb_server = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0

                    ' When POM_SERVER is not 1, the local lookup is skipped and control falls
                    ' straight through to the online checks.
                    If POM_SERVER = 1 Then
                        Dim vlasnik_licence As String = prov_lic() 'vraca informaciju o vlasniku licence

                        If Err.Number <> 0 Then    'Bricscad IGRAC nema "findfile" funkciju
                            Err.Number = 0
                        Else
                            ' A result of "XXX" leads to the online checks, which are also reached
                            ' when the lookup raises an error. Any other result sets VIPkorisnik
                            ' and jumps past all network requests, leaving VIPkorisnik_GEOMODUL
                            ' unchanged.
                            If vlasnik_licence = "XXX" Then
                                GoTo pass_ESScad_ONLINE
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo ESScad_ONLINE_VERZIJA
                            End If
                        End If

                    End If

pass_ESScad_ONLINE:

                    ' WebRequest.Create only builds the request objects; nothing is sent until
                    ' GetResponse is called below.
                    httploc1 = WebRequest.Create("http://www.license-host.example/notepadA1v18.txt")
                    respo1 = Nothing

                    httploc3 = WebRequest.Create("http://www.license-host.example/notepadA.txt")
                    respo3 = Nothing

                    Err.Number = 0

                    'OBAVEZNO VIP dio programa TAKO DA KAD SE NAPRAVI INSTALACIJA BIDE I VIP dio programa
                    Dim kl1_1 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                    Dim racun_pro1 As String
                    ' The call tests the installation: if the COM class cannot be created or its
                    ' late-bound member fails, Err.Number is set.
                    racun_pro1 = kl1_1.racunanje_proba

                    ' The command stops here with brojac_puta unchanged, so the next call runs the
                    ' whole gate again.
                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", 0, "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If


                    Err.Number = 0
                    ' Any failure of this request stops the command with the no-connection
                    ' message. That includes an HTTP error status, which GetResponse raises as a
                    ' WebException.
                    respo3 = httploc3.GetResponse()
                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    respo3.Close()
                    httploc3.Abort()


                    Err.Number = 0
                    ' The test is inverted: the command continues only when this request fails. A
                    ' successful response means the file exists on the server, and the user is
                    ' told this version has been withdrawn.
                    respo1 = httploc1.GetResponse()
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    respo1.Close()
                    httploc1.Abort()

                    Err.Number = 0

                    ' The per-user lookup runs only while VIPkorisnik is still empty. Once an
                    ' earlier gate has set it to DA or NE, later gates keep that verdict and
                    ' repeat only the connectivity and version checks.
                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim kl1 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                        Dim racun_pro As String
                        ' racunanje_bc1 supplies the file name used in the URL below.
                        racun_pro = kl1.racunanje_bc1
                        Dim string_provjere_riba As String

                        string_provjere_riba = racun_pro

                        ' If creating the object or calling it failed, the command ends without
                        ' any message and the counter is left unchanged.
                        If Err.Number <> 0 Then
                            Exit Sub
                        End If

                        Dim httploc0 As HttpWebRequest = Nothing
                        Dim urlvb0 As String = Nothing
                        Dim respo0 As HttpWebResponse = Nothing

                        ' The returned string becomes the file name, with .txt appended, inside
                        ' the korisnik_ESScad folder on the same server.
                        urlvb0 = "http://www.license-host.example/korisnik_ESScad/" + string_provjere_riba + ".txt"

                        httploc0 = WebRequest.Create(urlvb0)
                        respo0 = Nothing

                        respo0 = httploc0.GetResponse()

                        ' The file's existence is the whole test, because its body is never read:
                        ' a successful response gives DA, and any error, including a missing file,
                        ' gives NE.
                        If Err.Number = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If
                        respo0.Close()
                        httploc0.Abort()


                    End If


' This point is reached in two ways: by falling through after the online checks, or by the GoTo
' taken after an accepted local license.
ESScad_ONLINE_VERZIJA:
                End If 'if end 

                ' Setting the counter to 1 rather than 0 keeps the next call from running the gate
                ' again, and the increment at the end then counts completed runs toward 35.
                brojac_puta = 1
            End If

            Err.Number = 0

            ' Pocetne_postavke runs on every visible call that gets past the gate, including calls
            ' that skipped the gate.
            Pocetne_postavke()
            ESS_INSERTIRANJE_krug = provjera_kanala()

            ' A value above 3 from provjera_kanala stops the command; for example, 4 stops and 3
            ' continues. This comparison does not consult VIPkorisnik, so it applies whatever the
            ' gate decided.
            If ESS_INSERTIRANJE_krug > 3 Then
                MsgBox("U Online verziji nije moguće koristiti naredbu ukoliko postoji više od 3 kanala na crtežu, potrebno je kupiti Online Premium ili Professional verziju!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                Exit Sub
            End If

            INSERTIRANJE_ro = 0 'svi šahtovi
            b_crtanje_cijevi = False

            INSERTIRANJE_ur = 0 'tlacni
            ' The counter is cleared before Specifikacija, so the regen below happens only if this
            ' run's Specifikacija sets it to 1.
            ime_okna_refresh_broj = 0

            acaddoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument

            ' With the 3D terrain option on, the active drawing's name must equal ime_dwga_3d_PT
            ' or ime_dwga_3d_UT. Otherwise the user is asked to refresh or switch the terrain off,
            ' and the command ends before Specifikacija runs.
            If ESS_3D_TEREN = 1 Then
                If acaddoc.Name <> ime_dwga_3d_PT And acaddoc.Name <> ime_dwga_3d_UT Then
                    MsgBox("Potrebno je dodati 3d teren u memoriju, pritisnite na naredbu osviježi sve ili isključite 3d teren!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                    Exit Sub
                End If
            End If

            Specifikacija()

            ' Without this regen, changes made by Specifikacija that need a regeneration would not
            ' show until the next regen.
            If ime_okna_refresh_broj = 1 Then
                Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.Regen()
            End If
            provjera_kanala_ESS()
            ' This is reached only when nothing above exited, so aborted runs do not count toward
            ' the next license check.
            brojac_puta = brojac_puta + 1

        End If

        ' This call sits outside the visibility test, so it also runs when the palette is hidden;
        ' the Exit Sub paths above skip it.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)

    End Sub

    <CommandMethod("ESSmicanje")> _
    Public Shared Sub ESSmicanje()

        ' The body runs only while the palette is visible, as in ESScadSPEC.
        If mypalleteWD.Visible = True Then

            ' Errors are suppressed from here to the end, so every check below reads Err.Number.
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()

            Dim acaddoc As Bricscad.ApplicationServices.Document
            Dim ESS_INSERTIRANJE_krug As Integer

            Dim httploc1 As HttpWebRequest = Nothing
            Dim urlvb1 As String = Nothing
            Dim respo1 As HttpWebResponse = Nothing

            Dim httploc3 As HttpWebRequest = Nothing
            Dim urlvb3 As String = Nothing
            Dim respo3 As HttpWebResponse = Nothing


            ' This gate is the same as in ESScadSPEC and uses the same brojac_puta, so completed
            ' runs of all three commands in this class count together toward the recheck at 35.
            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Err.Number = 0

                Dim str_usb_server As String

                ' Only the exact return value "KoRiSnIk" sets both flags and skips the rest of the
                ' gate.
                str_usb_server = USBinformacija("YOUR_USB_SERIAL_1;YOUR_USB_SERIAL_2")

                If str_usb_server = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0

                    ' With POM_SERVER equal to 1, a lookup error or the result "XXX" leads on to
                    ' the online checks, and any other result grants VIPkorisnik and jumps to the
                    ' label below.
                    If POM_SERVER = 1 Then
                        Dim vlasnik_licence As String = prov_lic() 'vraca informaciju o vlasniku licence

                        If Err.Number <> 0 Then    'Bricscad IGRAC nema "findfile" funkciju
                            Err.Number = 0
                        Else
                            If vlasnik_licence = "XXX" Then
                                GoTo pass_ESScad_ONLINE
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo ESScad_ONLINE_VERZIJA
                            End If
                        End If

                    End If


pass_ESScad_ONLINE:

                    httploc1 = WebRequest.Create("http://www.license-host.example/notepadA1v18.txt")
                    respo1 = Nothing

                    httploc3 = WebRequest.Create("http://www.license-host.example/notepadA.txt")
                    respo3 = Nothing

                    Err.Number = 0

                    'OBAVEZNO VIP dio programa TAKO DA KAD SE NAPRAVI INSTALACIJA BIDE I VIP dio programa
                    Dim kl1_1 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                    Dim racun_pro1 As String
                    racun_pro1 = kl1_1.racunanje_proba

                    ' An incomplete installation ends the command before any network request is
                    ' sent.
                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", 0, "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If

                    Err.Number = 0
                    ' A failure here means no connection or an error status, and the command ends.
                    respo3 = httploc3.GetResponse()
                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    respo3.Close()
                    httploc3.Abort()

                    Err.Number = 0
                    ' A successful response here means the version has been withdrawn, so the
                    ' command ends; only a failed request lets it go on.
                    respo1 = httploc1.GetResponse()
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    respo1.Close()
                    httploc1.Abort()

                    Err.Number = 0

                    ' This lookup is skipped once VIPkorisnik already holds any value.
                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim kl1 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                        Dim racun_pro As String
                        racun_pro = kl1.racunanje_bc1
                        Dim string_provjere_riba As String

                        string_provjere_riba = racun_pro

                        ' A failure to obtain the file name ends the command without a message.
                        If Err.Number <> 0 Then
                            Exit Sub
                        End If

                        Dim httploc0 As HttpWebRequest = Nothing
                        Dim urlvb0 As String = Nothing
                        Dim respo0 As HttpWebResponse = Nothing

                        urlvb0 = "http://www.license-host.example/korisnik_ESScad/" + string_provjere_riba + ".txt"
                        httploc0 = WebRequest.Create(urlvb0)
                        respo0 = Nothing

                        respo0 = httploc0.GetResponse()

                        ' A successful response gives DA and any error gives NE; the response body
                        ' is not read.
                        If Err.Number = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If
                        respo0.Close()
                        httploc0.Abort()
                    End If
ESScad_ONLINE_VERZIJA:
                End If 'if end 
                ' The counter restarts at 1 after every completed gate, whichever branch granted
                ' or refused the license.
                brojac_puta = 1
            End If

            Err.Number = 0

            Pocetne_postavke()
            ESS_INSERTIRANJE_krug = provjera_kanala()
            ' The limit of 3 channels applies here as in ESScadSPEC, before the drawing is
            ' touched.
            If ESS_INSERTIRANJE_krug > 3 Then
                MsgBox("U Online verziji nije moguće koristiti naredbu ukoliko postoji više od 3 kanala na crtežu, potrebno je kupiti Online Premium ili Professional verziju!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                Exit Sub
            End If
            acaddoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument

            ' The 3D terrain test uses the same two stored drawing names as in ESScadSPEC.
            If ESS_3D_TEREN = 1 Then
                If acaddoc.Name <> ime_dwga_3d_PT And acaddoc.Name <> ime_dwga_3d_UT Then
                    MsgBox("Potrebno je dodati 3d teren u memoriju, pritisnite na naredbu osviježi sve ili isključite 3d teren!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                    Exit Sub
                End If
            End If
            ' Unlike ESScadSPEC, no INSERTIRANJE flags or refresh counter are reset before these
            ' calls, and no regen follows.
            micanje_objekta()
            ' This runs right after micanje_objekta and before the channel check.
            brisanje_nevidljivih_objekata()
            provjera_kanala_ESS()
            ' An early exit above leaves the counter unchanged, so that run does not count.
            brojac_puta = brojac_puta + 1

        End If

        ' Focus is returned to the main window only when the command reaches its end or the
        ' palette is hidden.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)

    End Sub


    <CommandMethod("ESSpostavke")> _
    Public Shared Sub ESScadPOSTAVKE()

        ' The body runs only while the palette is visible.
        If mypalleteWD.Visible = True Then

            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()

            Dim httploc1 As HttpWebRequest = Nothing
            Dim urlvb1 As String = Nothing
            Dim respo1 As HttpWebResponse = Nothing

            Dim httploc3 As HttpWebRequest = Nothing
            Dim urlvb3 As String = Nothing
            Dim respo3 As HttpWebResponse = Nothing

            On Error Resume Next
            ' This is the same gate and the same shared counter as in the other two commands in
            ' this class.
            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Err.Number = 0

                Dim str_usb_server As String

                ' The USB result must be exactly "KoRiSnIk" to grant both flags.
                str_usb_server = USBinformacija("YOUR_USB_SERIAL_1;YOUR_USB_SERIAL_2")

                If str_usb_server = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0

                    If POM_SERVER = 1 Then
                        Dim vlasnik_licence As String = prov_lic() 'vraca informaciju o vlasniku licence

                        If Err.Number <> 0 Then    'Bricscad IGRAC nema "findfile" funkciju
                            Err.Number = 0
                        Else
                            ' "XXX" continues to the online checks, and any other owner value
                            ' grants VIPkorisnik and skips them.
                            If vlasnik_licence = "XXX" Then
                                GoTo pass_ESScad_ONLINE
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo ESScad_ONLINE_VERZIJA
                            End If
                        End If

                    End If

pass_ESScad_ONLINE:

                    httploc1 = WebRequest.Create("http://www.license-host.example/notepadA1v18.txt")
                    respo1 = Nothing

                    httploc3 = WebRequest.Create("http://www.license-host.example/notepadA.txt")
                    respo3 = Nothing

                    Err.Number = 0

                    'OBAVEZNO VIP dio programa TAKO DA KAD SE NAPRAVI INSTALACIJA BIDE I VIP dio programa
                    Dim kl1_1 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                    Dim racun_pro1 As String
                    racun_pro1 = kl1_1.racunanje_proba

                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", 0, "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If

                    Err.Number = 0
                    ' An error from this request is reported as a missing internet connection.
                    respo3 = httploc3.GetResponse()
                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    respo3.Close()
                    httploc3.Abort()

                    Err.Number = 0
                    ' The command continues only when this request fails.
                    respo1 = httploc1.GetResponse()
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    respo1.Close()
                    httploc1.Abort()

                    Err.Number = 0

                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim kl1 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                        Dim racun_pro As String
                        racun_pro = kl1.racunanje_bc1
                        Dim string_provjere_riba As String

                        string_provjere_riba = racun_pro

                        If Err.Number <> 0 Then
                            Exit Sub
                        End If

                        Dim httploc0 As HttpWebRequest = Nothing
                        Dim urlvb0 As String = Nothing
                        Dim respo0 As HttpWebResponse = Nothing

                        urlvb0 = "http://www.license-host.example/korisnik_ESScad/" + string_provjere_riba + ".txt"
                        httploc0 = WebRequest.Create(urlvb0)
                        respo0 = Nothing

                        ' The file for this user is requested, and its existence alone decides
                        ' between DA and NE.
                        respo0 = httploc0.GetResponse()

                        If Err.Number = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If
                        respo0.Close()
                        httploc0.Abort()
                    End If
ESScad_ONLINE_VERZIJA:
                End If 'if end 
                brojac_puta = 1
            End If

            Err.Number = 0

            ' NAREDBA_POSTAVKE is 1 during Pocetne_postavke and while the form is open, and
            ' returns to 0 once ShowModalDialog returns.
            NAREDBA_POSTAVKE = 1
            Pocetne_postavke()
            ' ESS_SKALA is compared as a string. Only "1", "2", "5", "10", "20", "50" and "100"
            ' select a button (RadioButton3 to RadioButton9); any other value leaves the buttons
            ' as the form already has them.
            If ESS_SKALA = "1" Then
                frm_Postavke.RadioButton3.Checked = True
            End If
            If ESS_SKALA = "2" Then
                frm_Postavke.RadioButton4.Checked = True
            End If
            If ESS_SKALA = "5" Then
                frm_Postavke.RadioButton5.Checked = True
            End If
            If ESS_SKALA = "10" Then
                frm_Postavke.RadioButton6.Checked = True
            End If
            If ESS_SKALA = "20" Then
                frm_Postavke.RadioButton7.Checked = True
            End If
            If ESS_SKALA = "50" Then
                frm_Postavke.RadioButton8.Checked = True
            End If
            If ESS_SKALA = "100" Then
                frm_Postavke.RadioButton9.Checked = True
            End If

            ' Exact Double equality picks one of three preset buttons. Any other depth, for
            ' example 0.25, selects RadioButton14 and is copied into NumericUpDown7.
            If ESS_D_ISKOPA = 0.1 Or ESS_D_ISKOPA = 0.15 Or ESS_D_ISKOPA = 0.2 Then
                If ESS_D_ISKOPA = 0.1 Then
                    frm_Postavke.RadioButton11.Checked = True
                End If
                If ESS_D_ISKOPA = 0.15 Then
                    frm_Postavke.RadioButton12.Checked = True
                End If
                If ESS_D_ISKOPA = 0.2 Then
                    frm_Postavke.RadioButton13.Checked = True
                End If
            Else
                frm_Postavke.RadioButton14.Checked = True
                ' Only the custom option copies the depth into the spinner; the presets leave
                ' NumericUpDown7 as it was.
                frm_Postavke.NumericUpDown7.Value = ESS_D_ISKOPA
            End If
            ' NumericUpDown.Value raises an exception for a value outside Minimum..Maximum. Under
            ' Resume Next that assignment is skipped, and the control keeps its earlier value.
            frm_Postavke.NumericUpDown1.Value = ESS_V_TEKSTA
            frm_Postavke.NumericUpDown4.Value = ESS_V_RO1_TEKSTA
            frm_Postavke.NumericUpDown5.Value = ESS_V_RO2_TEKSTA
            frm_Postavke.NumericUpDown2.Value = ESS_N_DULJINA
            frm_Postavke.NumericUpDown3.Value = ESS_P_PAD


            ' This call blocks until the form closes, and this method reads nothing back from
            ' frm_Postavke afterwards.
            Bricscad.ApplicationServices.Application.ShowModalDialog(frm_Postavke)

            NAREDBA_POSTAVKE = 0
            ' This command has no channel limit and no 3D terrain test, and these calls run after
            ' the dialog closes.
            brisanje_nevidljivih_objekata()
            provjera_kanala_ESS()
            brojac_puta = brojac_puta + 1

        End If
        ' Focus returns to the main window after the dialog closes, or at once when the palette is
        ' hidden.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)

    End Sub

End Class
