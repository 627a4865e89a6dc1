Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Runtime

Imports System.Net
Imports System.IO
Imports Microsoft.Win32
Imports System.Net.Mail


Partial Public Class Class1

    ''' <summary>
    ''' Registers the ESSpop1 command. It does anything only while the palette mypalleteWD is
    ''' visible. It then passes the shared licence gate and opens frm_pop1 set up for drawing an
    ''' installation or object as a polyline. All errors are suppressed by On Error Resume Next.
    ''' Each step's success is therefore read from Err.Number, which is reset to 0 before every call
    ''' that is tested.
    ''' </summary>
    <CommandMethod("ESSpop1")>
    Public Shared Sub ESScadpop1()
        If mypalleteWD.Visible = True Then
            On Error Resume Next

            ' PROVJERI_POSTAVKE_ESSCAD runs on every invocation, before the gate, whatever the
            ' counter holds.
            PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next

            ' The gate runs only on first use (counter 0) or once the counter reaches 15. After a
            ' pass the counter is set to 1, and the finished command adds 1, so it holds 2. Runs
            ' that start at 2 through 14 skip the gate and each add 1. The next check therefore
            ' happens on the 15th run, then on every 14th run after that. An Exit Sub before the
            ' final increment leaves the counter unchanged.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then

                Err.Number = 0

                ' The semicolon-separated list is passed to USBinformacija as it stands. Only the
                ' value it returns is compared below.
                Dim mylas As String = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")

                ' This marker return value sets both the general and the module VIP flag. It then
                ' jumps straight to the counter reset, skipping the server, installation,
                ' connectivity and version checks.
                If mylas = "KoRiSnIk" Then

                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo oslobodi_GEOMODUL

                End If

                Err.Number = 0

                ' When POM_SERVER is 1, prov_lic_geomodul is asked first. An error from it is
                ' cleared and treated as a refusal, and so is the result "XXX". In both cases
                ' control falls through to the online checks. Any other result grants the module
                ' and jumps to the counter reset.
                If POM_SERVER = 1 Then

                    Dim server_lic As String = prov_lic_geomodul()

                    If Err.Number <> 0 Then
                        Err.Number = 0
                    Else
                        If server_lic = "XXX" Then

                        Else
                            VIPkorisnik_GEOMODUL = "DA"

                            Err.Number = 0

                            GoTo oslobodi_GEOMODUL
                        End If
                    End If
                End If


                ' Two probe requests are prepared. providerHttpRequest tests connectivity and
                ' providerHttpRequest22 tests whether this version has been withdrawn. Creating
                ' them sends nothing; the GetResponse calls below do.
                Dim providerHttpRequest22 As HttpWebRequest = HttpWebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                Dim providerHttpResponse22 As HttpWebResponse = Nothing

                Dim providerHttpRequest As HttpWebRequest = HttpWebRequest.Create("http://www.licence-server.example/notepadA.txt")
                Dim providerHttpResponse As HttpWebResponse = Nothing

                Dim ExportIstek As HttpWebRequest
                Dim ExportOdgovor As HttpWebResponse

                Err.Number = 0

                ' Creating the COM object by its ProgID and calling racunanje_proba act as an
                ' installation check. If either fails, the incomplete-installation message appears
                ' and the command ends without changing the counter.
                Dim proba2 = CreateObject("ESSdllv20.klasa_racunanje1")

                Dim secretID2 As String = proba2.racunanje_proba()

                If Err.Number <> 0 Then

                    MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")

                    Err.Number = 0

                    Exit Sub
                Else
                    Err.Number = 0
                End If

                ' GetResponse raises on a network failure or a non-success HTTP status. A nonzero
                ' Err.Number here is reported as no internet connection and ends the command.
                providerHttpResponse = CType(providerHttpRequest.GetResponse, HttpWebResponse)


                If Err.Number <> 0 Then

                    MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")

                    Err.Number = 0

                    Exit Sub

                End If

                ' Close releases the connection held by the response, then Abort cancels the
                ' request object.
                providerHttpResponse.Close()

                providerHttpRequest.Abort()


                'da li je u medjuvremenu verzija ukinuta
                Err.Number = 0

                ' The logic is the reverse of the probe above. A successful response means the
                ' file exists, which marks this version as withdrawn, so the user is told to fetch
                ' a new version and the command ends. A failing request is the normal case and
                ' lets execution continue.
                providerHttpResponse22 = CType(providerHttpRequest22.GetResponse, HttpWebResponse)

                If Err.Number = 0 Then

                    MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")

                    Err.Number = 0

                    Exit Sub

                End If

                providerHttpResponse22.Close()

                providerHttpRequest22.Abort()

                ' Clears the error left by the expected failing withdrawal probe, so it cannot be
                ' mistaken for a failure of the next test.
                Err.Number = 0


                ' The per-user lookup runs only while the module flag is still empty. Once an
                ' earlier run has stored "DA" or "NE", this block is skipped and the stored value
                ' stands.
                If VIPkorisnik_GEOMODUL = "" Then

                    Err.Number = 0

                    Dim proba = CreateObject("ESSdllv20.klasa_racunanje1")

                    ' racunanje_bc1 supplies the name of the file requested from the user folder
                    ' on the server. If the COM call fails, the command ends silently, with no
                    ' message and no counter change.
                    Dim provjera_2 As String = proba.racunanje_bc1()

                    Dim provjera_web As String = provjera_2

                    If Err.Number <> 0 Then
                        Exit Sub
                    End If

                    ExportIstek = CType(WebRequest.Create("http://www.licence-server.example/korisnik_GEOMODUL/" & provjera_web & ".txt"), HttpWebRequest)

                    ExportOdgovor = Nothing

                    ' The module is granted when that file is fetched without error. Any failure,
                    ' including a missing file, stores "NE".
                    ExportOdgovor = CType(ExportIstek.GetResponse, HttpWebResponse)

                    If Err.Number = 0 Then
                        VIPkorisnik_GEOMODUL = "DA"
                    Else
                        VIPkorisnik_GEOMODUL = "NE"
                    End If

                    ExportOdgovor.Close()
                    ExportIstek.Abort()

                End If

oslobodi_GEOMODUL:
                ' Every gate path that is not exited early arrives here and restarts the count at
                ' 1.
                brojac_puta_GEOMODUL = 1
            End If

            ' This test runs on every invocation, also when the gate was skipped, so a stored "NE"
            ' blocks the command. It exits before the final increment, so the counter stays at 1
            ' and the gate is not repeated. The refusal therefore repeats on each run until the
            ' flag is changed.
            If VIPkorisnik_GEOMODUL = "NE" Then

                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", , "ESScad - Upozorenje")
                Exit Sub
            End If

            Err.Number = 0

            ' The shared mode value, caption, button text and GroupBox2 state are all set before
            ' the dialog opens, because ShowModalDialog blocks until the dialog closes. The modes
            ' are 0 here, 1 in ESSpop2 and 2 in ESSpop3.
            PUBLIC_POPRECNI_NAREDBA_INT = 0
            frm_pop1.Text = "Crtaj instalaciju ili objekt kao Polyliniju"
            frm_pop1.Button2.Text = "Crtaj"
            frm_pop1.GroupBox2.Enabled = True
            Application.ShowModalDialog(frm_pop1)
            ' Counts this run only after the dialog has closed. This increment decides when the
            ' gate is repeated.
            brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
        End If
    End Sub

    ''' <summary>
    ''' Registers ESSpop2, which has the same visibility check and licence gate as ESSpop1, on the
    ''' same shared counter and flags. A gate pass in one of these commands therefore covers the
    ''' others until the counter reaches 15. It differs only in opening frm_pop1 in mode 1, for
    ''' drawing as a line.
    ''' </summary>
    <CommandMethod("ESSpop2")>
    Public Shared Sub ESScadpop2()
        If mypalleteWD.Visible = True Then
            On Error Resume Next

            PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next

            ' Runs of ESSpop1 to ESSpop4 all add to this one counter, so together they count
            ' toward the 15 that triggers the next check.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then

                Err.Number = 0

                Dim mylas As String = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")

                If mylas = "KoRiSnIk" Then

                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo oslobodi_GEOMODUL

                End If

                Err.Number = 0

                ' As in ESSpop1, a server refusal ("XXX") or a server error continues to the
                ' online checks instead of ending the command.
                If POM_SERVER = 1 Then

                    Dim server_lic As String = prov_lic_geomodul()

                    If Err.Number <> 0 Then
                        Err.Number = 0
                    Else
                        If server_lic = "XXX" Then

                        Else
                            VIPkorisnik_GEOMODUL = "DA"

                            Err.Number = 0

                            GoTo oslobodi_GEOMODUL
                        End If
                    End If
                End If


                Dim providerHttpRequest22 As HttpWebRequest = HttpWebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                Dim providerHttpResponse22 As HttpWebResponse = Nothing

                Dim providerHttpRequest As HttpWebRequest = HttpWebRequest.Create("http://www.licence-server.example/notepadA.txt")
                Dim providerHttpResponse As HttpWebResponse = Nothing

                Dim ExportIstek As HttpWebRequest
                Dim ExportOdgovor As HttpWebResponse

                Err.Number = 0

                ' A failure to create or call the COM object stops the command here, before any
                ' network request is made.
                Dim proba2 = CreateObject("ESSdllv20.klasa_racunanje1")

                Dim secretID2 As String = proba2.racunanje_proba()

                If Err.Number <> 0 Then

                    MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")

                    Err.Number = 0

                    Exit Sub
                Else
                    Err.Number = 0
                End If

                providerHttpResponse = CType(providerHttpRequest.GetResponse, HttpWebResponse)


                If Err.Number <> 0 Then

                    MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")

                    Err.Number = 0

                    Exit Sub

                End If

                providerHttpResponse.Close()

                providerHttpRequest.Abort()


                'da li je u medjuvremenu verzija ukinuta
                Err.Number = 0

                ' The same withdrawal probe is made by all four commands, so a reachable file
                ' stops each of them.
                providerHttpResponse22 = CType(providerHttpRequest22.GetResponse, HttpWebResponse)

                If Err.Number = 0 Then

                    MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")

                    Err.Number = 0

                    Exit Sub

                End If

                providerHttpResponse22.Close()

                providerHttpRequest22.Abort()

                Err.Number = 0

                ' The per-user lookup is skipped when the flag was already set by the marker, the
                ' server, or an earlier run of any of the four commands.
                If VIPkorisnik_GEOMODUL = "" Then

                    Err.Number = 0

                    Dim proba = CreateObject("ESSdllv20.klasa_racunanje1")

                    Dim provjera_2 As String = proba.racunanje_bc1()

                    Dim provjera_web As String = provjera_2

                    If Err.Number <> 0 Then
                        Exit Sub
                    End If

                    ExportIstek = CType(WebRequest.Create("http://www.licence-server.example/korisnik_GEOMODUL/" & provjera_web & ".txt"), HttpWebRequest)

                    ExportOdgovor = Nothing

                    ExportOdgovor = CType(ExportIstek.GetResponse, HttpWebResponse)

                    If Err.Number = 0 Then
                        VIPkorisnik_GEOMODUL = "DA"
                    Else
                        VIPkorisnik_GEOMODUL = "NE"
                    End If

                    ExportOdgovor.Close()
                    ExportIstek.Abort()

                End If

oslobodi_GEOMODUL:
                ' This restarts the shared count, so the other commands also skip the gate on
                ' their next runs.
                brojac_puta_GEOMODUL = 1
            End If

            If VIPkorisnik_GEOMODUL = "NE" Then

                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", , "ESScad - Upozorenje")
                Exit Sub
            End If

            Err.Number = 0


            ' In mode 1 GroupBox2 is disabled, which also disables the controls inside it, so they
            ' cannot be used for line drawing.
            PUBLIC_POPRECNI_NAREDBA_INT = 1
            frm_pop1.Text = "Crtaj instalaciju ili objekt kao liniju"
            frm_pop1.Button2.Text = "Crtaj"
            frm_pop1.GroupBox2.Enabled = False
            Application.ShowModalDialog(frm_pop1)
            brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
        End If
    End Sub

    ''' <summary>
    ''' Registers ESSpop3, which uses the same gate. It then opens frm_pop1 in mode 2, titled for
    ''' converting an existing installation or object into a polyline, with the action button
    ''' labelled for marking rather than drawing.
    ''' </summary>
    <CommandMethod("ESSpop3")>
    Public Shared Sub ESScadpop3()
        If mypalleteWD.Visible = True Then
            On Error Resume Next

            PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next

            ' If the gate is skipped, the flags stored by whichever command last ran the gate
            ' decide whether this command may continue.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then

                Err.Number = 0

                Dim mylas As String = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")

                If mylas = "KoRiSnIk" Then

                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo oslobodi_GEOMODUL

                End If

                Err.Number = 0

                If POM_SERVER = 1 Then

                    Dim server_lic As String = prov_lic_geomodul()

                    If Err.Number <> 0 Then
                        Err.Number = 0
                    Else
                        If server_lic = "XXX" Then

                        Else
                            VIPkorisnik_GEOMODUL = "DA"

                            Err.Number = 0

                            GoTo oslobodi_GEOMODUL
                        End If
                    End If
                End If


                Dim providerHttpRequest22 As HttpWebRequest = HttpWebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                Dim providerHttpResponse22 As HttpWebResponse = Nothing

                Dim providerHttpRequest As HttpWebRequest = HttpWebRequest.Create("http://www.licence-server.example/notepadA.txt")
                Dim providerHttpResponse As HttpWebResponse = Nothing

                Dim ExportIstek As HttpWebRequest
                Dim ExportOdgovor As HttpWebResponse

                Err.Number = 0

                Dim proba2 = CreateObject("ESSdllv20.klasa_racunanje1")

                Dim secretID2 As String = proba2.racunanje_proba()

                If Err.Number <> 0 Then

                    MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")

                    Err.Number = 0

                    Exit Sub
                Else
                    Err.Number = 0
                End If

                providerHttpResponse = CType(providerHttpRequest.GetResponse, HttpWebResponse)


                If Err.Number <> 0 Then

                    MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")

                    Err.Number = 0

                    Exit Sub

                End If

                providerHttpResponse.Close()

                providerHttpRequest.Abort()


                'da li je u medjuvremenu verzija ukinuta
                Err.Number = 0

                providerHttpResponse22 = CType(providerHttpRequest22.GetResponse, HttpWebResponse)

                If Err.Number = 0 Then

                    MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")

                    Err.Number = 0

                    Exit Sub

                End If

                providerHttpResponse22.Close()

                providerHttpRequest22.Abort()

                Err.Number = 0

                ' If this lookup fails, "NE" is stored, and every later run of any of the four
                ' commands is refused at the flag test.
                If VIPkorisnik_GEOMODUL = "" Then

                    Err.Number = 0

                    Dim proba = CreateObject("ESSdllv20.klasa_racunanje1")

                    Dim provjera_2 As String = proba.racunanje_bc1()

                    Dim provjera_web As String = provjera_2

                    If Err.Number <> 0 Then
                        Exit Sub
                    End If

                    ExportIstek = CType(WebRequest.Create("http://www.licence-server.example/korisnik_GEOMODUL/" & provjera_web & ".txt"), HttpWebRequest)

                    ExportOdgovor = Nothing

                    ExportOdgovor = CType(ExportIstek.GetResponse, HttpWebResponse)

                    If Err.Number = 0 Then
                        VIPkorisnik_GEOMODUL = "DA"
                    Else
                        VIPkorisnik_GEOMODUL = "NE"
                    End If

                    ExportOdgovor.Close()
                    ExportIstek.Abort()

                End If

oslobodi_GEOMODUL:
                brojac_puta_GEOMODUL = 1
            End If

            If VIPkorisnik_GEOMODUL = "NE" Then

                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", , "ESScad - Upozorenje")
                Exit Sub
            End If

            Err.Number = 0

            ' Mode 2 keeps GroupBox2 enabled as in mode 0, since both modes produce polylines.
            PUBLIC_POPRECNI_NAREDBA_INT = 2
            frm_pop1.Text = "Konvertiraj instalaciju ili objekt u Polyliniju"
            frm_pop1.Button2.Text = "Oznaci"
            frm_pop1.GroupBox2.Enabled = True
            Application.ShowModalDialog(frm_pop1)
            ' When the dialog returns, the shared counter advances in the same way as in the
            ' drawing commands.
            brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
        End If
    End Sub

    ''' <summary>
    ''' Registers ESSpop4, which uses the same gate. Instead of opening the dialog, it resets the
    ''' initial settings, checks the 3D terrain state and runs poprecni directly.
    ''' </summary>
    <CommandMethod("ESSpop4")>
    Public Shared Sub ESScadpop4()
        If mypalleteWD.Visible = True Then
            On Error Resume Next

            PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next

            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then

                Err.Number = 0

                Dim mylas As String = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")

                If mylas = "KoRiSnIk" Then

                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo oslobodi_GEOMODUL

                End If

                Err.Number = 0

                If POM_SERVER = 1 Then

                    Dim server_lic As String = prov_lic_geomodul()

                    If Err.Number <> 0 Then
                        Err.Number = 0
                    Else
                        If server_lic = "XXX" Then

                        Else
                            VIPkorisnik_GEOMODUL = "DA"

                            Err.Number = 0

                            GoTo oslobodi_GEOMODUL
                        End If
                    End If
                End If


                Dim providerHttpRequest22 As HttpWebRequest = HttpWebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                Dim providerHttpResponse22 As HttpWebResponse = Nothing

                Dim providerHttpRequest As HttpWebRequest = HttpWebRequest.Create("http://www.licence-server.example/notepadA.txt")
                Dim providerHttpResponse As HttpWebResponse = Nothing

                Dim ExportIstek As HttpWebRequest
                Dim ExportOdgovor As HttpWebResponse

                Err.Number = 0

                Dim proba2 = CreateObject("ESSdllv20.klasa_racunanje1")

                Dim secretID2 As String = proba2.racunanje_proba()

                If Err.Number <> 0 Then

                    MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")

                    Err.Number = 0

                    Exit Sub
                Else
                    Err.Number = 0
                End If

                providerHttpResponse = CType(providerHttpRequest.GetResponse, HttpWebResponse)


                If Err.Number <> 0 Then

                    MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")

                    Err.Number = 0

                    Exit Sub

                End If

                providerHttpResponse.Close()

                providerHttpRequest.Abort()


                'da li je u medjuvremenu verzija ukinuta
                Err.Number = 0

                providerHttpResponse22 = CType(providerHttpRequest22.GetResponse, HttpWebResponse)

                If Err.Number = 0 Then

                    MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")

                    Err.Number = 0

                    Exit Sub

                End If

                providerHttpResponse22.Close()

                providerHttpRequest22.Abort()

                Err.Number = 0

                If VIPkorisnik_GEOMODUL = "" Then

                    Err.Number = 0

                    Dim proba = CreateObject("ESSdllv20.klasa_racunanje1")

                    Dim provjera_2 As String = proba.racunanje_bc1()

                    Dim provjera_web As String = provjera_2

                    If Err.Number <> 0 Then
                        Exit Sub
                    End If

                    ExportIstek = CType(WebRequest.Create("http://www.licence-server.example/korisnik_GEOMODUL/" & provjera_web & ".txt"), HttpWebRequest)

                    ExportOdgovor = Nothing

                    ExportOdgovor = CType(ExportIstek.GetResponse, HttpWebResponse)

                    If Err.Number = 0 Then
                        VIPkorisnik_GEOMODUL = "DA"
                    Else
                        VIPkorisnik_GEOMODUL = "NE"
                    End If

                    ExportOdgovor.Close()
                    ExportIstek.Abort()

                End If

oslobodi_GEOMODUL:
                brojac_puta_GEOMODUL = 1
            End If

            If VIPkorisnik_GEOMODUL = "NE" Then

                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", , "ESScad - Upozorenje")
                Exit Sub
            End If

            Err.Number = 0

            ' Pocetne_postavke runs only after the licence gate has passed and before the terrain
            ' test.
            Pocetne_postavke()

            ' The active drawing is read so that its name can be compared with the stored terrain
            ' drawing names.
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument

            ' When ESS_3D_TEREN is 1, the active drawing must be one of the two whose names are
            ' held in ime_dwga_3d_PT and ime_dwga_3d_UT. Otherwise the user is asked to load the
            ' terrain or switch it off. The command then ends without incrementing the counter.
            If ESS_3D_TEREN = 1 Then

                If acDoc.Name <> ime_dwga_3d_PT And acDoc.Name <> ime_dwga_3d_UT Then
                    MsgBox("Potrebno je dodati 3d teren u memoriju, pritisnite na naredbu osviježi sve ili isključite 3d teren!", , "ESScad - Upozorenje")
                    Exit Sub
                End If

            End If

            ' poprecni works on the active document. The counter is incremented after it returns,
            ' just as the dialog commands increment it after the dialog closes.
            poprecni()

            brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1

        End If
    End Sub
End Class
