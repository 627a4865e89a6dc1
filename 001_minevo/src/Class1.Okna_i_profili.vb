Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports Bricscad.Internal
Imports System.Windows.Forms
Imports Teigha.Colors
Imports System.Net
Imports System.IO
Imports Teigha.BoundaryRepresentation
Imports Teigha.Geometry
Imports Teigha.GraphicsSystem

Imports System.Management
Imports System.Security.Cryptography

Partial Public Class Class1
    '---------------------------- glavni programi

    <Teigha.Runtime.CommandMethod("ESSbrisokna")>
    Public Shared Sub ESScadbrisokna()
        ' When the palette is hidden, the whole body is skipped and only the focus call at the end
        ' runs. The command then does nothing except return focus to the main window.
        If mypalleteWD.Visible = True Then
            ' From here on, runtime errors are recorded in Err instead of thrown. Each later step
            ' clears Err.Number first and reads it straight after the call it guards, so a value
            ' left by an earlier call cannot trip a check.
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next
            ' brojac_puta is shared by all four commands here. The check block runs when it is 0
            ' or at least 35. A completed check sets it to 1 and the increment at the end makes it
            ' 2, so values 2 to 34 skip the block: it runs on the first call and then on every
            ' 34th call. An Exit Sub inside the block leaves the counter unchanged, so the next
            ' call checks again.
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                Dim brojac_lic_greska As String

                Err.Number = 0

                Dim informacija As String = ""

                ' The string is passed exactly as written. Only the one return value compared on
                ' the next line counts as a match; any other result, including an error, goes on
                ' to the next check.
                informacija = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;" &
                "74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;" &
                "130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;" &
                "UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")
                ' A match sets both flags to "DA" and jumps past every COM call and network
                ' request.
                If informacija = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo preskok
                End If

                Err.Number = 0

                ' With POM_SERVER 1, prov_lic is tried first. An error or the result "XXX" falls
                ' through to preskok1. Any other result sets VIPkorisnik to "DA" and jumps to
                ' preskok. This path leaves VIPkorisnik_GEOMODUL untouched.
                If POM_SERVER = 1 Then

                    Dim lic_kljuc As String

                    lic_kljuc = prov_lic()
                    If Err.Number <> 0 Then
                        Err.Number = 0
                        GoTo preskok1
                    End If
                    If lic_kljuc = "XXX" Then
                        GoTo preskok1
                    Else
                        VIPkorisnik = "DA"
                        Err.Number = 0
                        GoTo preskok
                    End If


                End If
' Reached when POM_SERVER is not 1, or when prov_lic raised an error or returned "XXX".
preskok1:


                ' Creating the two requests only builds them; nothing is sent until GetResponse is
                ' called further down.
                Dim whygreska As HttpWebRequest
                whygreska = WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                Dim myHttpWebrespgreska As HttpWebResponse

                Dim why1 As HttpWebRequest = WebRequest.Create("http://www.licence-server.example/notepadA.txt")
                Dim myHttpWebResp1 As HttpWebResponse


                Err.Number = 0


                ' The COM object is created late-bound from its ProgID. If creation or
                ' racunanje_proba fails, Err is set and the command stops with an
                ' incomplete-installation message, before any request is sent.
                Dim racunanjegrrr As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                brojac_lic_greska = racunanjegrrr.racunanje_proba()
                If Err.Number <> 0 Then
                    MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "ESScad")
                    Err.Number = 0
                    Exit Sub
                End If



                Err.Number = 0
                ' GetResponse throws on a failed connection or an error HTTP status, and here that
                ' shows up as a nonzero Err.Number. Fetching this first file counts as proof of a
                ' working connection; failure shows a no-connection message and exits.
                myHttpWebResp1 = why1.GetResponse
                If Err.Number <> 0 Then

                    MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", vbOKOnly, "ESScad - Upozorenje")

                    Err.Number = 0
                    Exit Sub
                End If
                myHttpWebResp1.Close()
                why1.Abort()


                Err.Number = 0
                ' The test is the other way round here. If this second file can be fetched, the
                ' command stops with a message asking for a newer version; only a failed request
                ' lets it continue.
                myHttpWebrespgreska = whygreska.GetResponse
                If Err.Number = 0 Then

                    MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", vbOKOnly, "ESScad - Upozorenje")

                    Err.Number = 0
                    Exit Sub
                End If
                myHttpWebrespgreska.Close()
                whygreska.Abort()
                Err.Number = 0
                ' The per-user lookup runs only while VIPkorisnik is still empty. Once it holds
                ' "DA" or "NE", later checks skip this branch, so the first answer stays until
                ' something else clears the flag.
                If VIPkorisnik = "" Then
                    Dim usbboxid As String
                    Err.Number = 0

                    Dim racunanje1 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                    ' An error from this COM call makes the command return with no message and no
                    ' counter reset, so the next call repeats the whole check.
                    usbboxid = racunanje1.racunanje_bc1()

                    Dim imefajlabc1 As String
                    imefajlabc1 = usbboxid
                    If Err.Number <> 0 Then
                        Exit Sub
                    End If
                    ' The id returned by racunanje_bc1 becomes the file name. A successful fetch
                    ' sets "DA" and any error sets "NE".
                    Dim why780 As HttpWebRequest = WebRequest.Create("http://www.licence-server.example/korisnik_ESScad/" + imefajlabc1 + ".txt")
                    Dim myHttpWebResp780 As HttpWebResponse = Nothing

                    myHttpWebResp780 = why780.GetResponse
                    If Err.Number = 0 Then

                        VIPkorisnik = "DA"
                    Else
                        VIPkorisnik = "NE"
                    End If
                    myHttpWebResp780.Close()
                    why780.Abort()
                End If


' Every path that is not an early exit lands here and restarts the counter at 1.
preskok:
                brojac_puta = 1
            End If


            If VIPkorisnik = "NE" Then
            End If

            Err.Number = 0


            ' Normal exception handling is restored before the real work, so errors in the
            ' routines below are thrown instead of silently skipped.
            On Error GoTo 0
            ' In each command here, Pocetne_postavke runs first and provjera_kanala_ESS last. In
            ' this command the work between them is brisanje_okna followed by
            ' brisanje_nevidljivih_objekata.
            Pocetne_postavke()
            brisanje_okna()

            brisanje_nevidljivih_objekata()
            provjera_kanala_ESS()
            ' Together with the reset at preskok, this counts calls until the next check.
            brojac_puta = brojac_puta + 1
        End If

        ' Runs both after normal completion and when the palette is hidden, but not after any Exit
        ' Sub inside the check block.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub
    <Teigha.Runtime.CommandMethod("ESSposprof")>
    Public Shared Sub ESScadPOSPROF()
        ' Same gate and check block as ESSbrisokna, using the same shared counter and flags. A
        ' check completed by any of the four commands therefore also covers this one.
        If mypalleteWD.Visible = True Then
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next
            ' Example: if other commands have left the counter at 34, this call skips the block
            ' and raises it to 35, so the next call of any of the four commands runs the check.
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                Dim brojac_lic_greska As String

                Err.Number = 0

                Dim informacija As String = ""

                informacija = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;" &
                "74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;" &
                "130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;" &
                "UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")
                If informacija = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo preskok
                End If

                Err.Number = 0

                ' A prov_lic result other than "XXX" grants access here without any COM call or
                ' network request.
                If POM_SERVER = 1 Then

                    Dim lic_kljuc As String

                    lic_kljuc = prov_lic()
                    If Err.Number <> 0 Then
                        Err.Number = 0
                        GoTo preskok1
                    End If
                    If lic_kljuc = "XXX" Then
                        GoTo preskok1
                    Else
                        VIPkorisnik = "DA"
                        Err.Number = 0
                        GoTo preskok
                    End If


                End If
preskok1:


                Dim whygreska As HttpWebRequest
                whygreska = WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                Dim myHttpWebrespgreska As HttpWebResponse

                Dim why1 As HttpWebRequest = WebRequest.Create("http://www.licence-server.example/notepadA.txt")
                Dim myHttpWebResp1 As HttpWebResponse

                Err.Number = 0


                ' Fails when the COM class cannot be created or called; the message is shown and
                ' the counter keeps its old value.
                Dim racunanjegrrr As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                brojac_lic_greska = racunanjegrrr.racunanje_proba()
                If Err.Number <> 0 Then
                    MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "ESScad")
                    Err.Number = 0
                    Exit Sub
                End If


                Err.Number = 0
                myHttpWebResp1 = why1.GetResponse
                If Err.Number <> 0 Then

                    MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", vbOKOnly, "ESScad - Upozorenje")

                    Err.Number = 0
                    Exit Sub
                End If
                myHttpWebResp1.Close()
                why1.Abort()


                Err.Number = 0
                ' A successful fetch ends the command here, after the connectivity request has
                ' already succeeded.
                myHttpWebrespgreska = whygreska.GetResponse
                If Err.Number = 0 Then

                    MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", vbOKOnly, "ESScad - Upozorenje")

                    Err.Number = 0
                    Exit Sub
                End If
                myHttpWebrespgreska.Close()
                whygreska.Abort()
                Err.Number = 0
                ' Skipped when an earlier check has already set VIPkorisnik, whether to "DA" or
                ' "NE".
                If VIPkorisnik = "" Then
                    Dim usbboxid As String
                    Err.Number = 0

                    Dim racunanje1 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                    usbboxid = racunanje1.racunanje_bc1()

                    Dim imefajlabc1 As String
                    imefajlabc1 = usbboxid
                    If Err.Number <> 0 Then
                        Exit Sub
                    End If
                    Dim why780 As HttpWebRequest = WebRequest.Create("http://www.licence-server.example/korisnik_ESScad/" + imefajlabc1 + ".txt")
                    Dim myHttpWebResp780 As HttpWebResponse = Nothing

                    myHttpWebResp780 = why780.GetResponse
                    If Err.Number = 0 Then

                        VIPkorisnik = "DA"
                    Else
                        VIPkorisnik = "NE"
                    End If
                    myHttpWebResp780.Close()
                    why780.Abort()
                End If


preskok:
                brojac_puta = 1
            End If


            If VIPkorisnik = "NE" Then
            End If

            Err.Number = 0


            ' From here on, errors from spec_uzduzni and the calls around it propagate normally.
            On Error GoTo 0
            Pocetne_postavke()
            ' spec_uzduzni is this command's only work step between the shared setup and the
            ' channel check.
            spec_uzduzni()
            provjera_kanala_ESS()
            brojac_puta = brojac_puta + 1

        End If

        ' Returns keyboard focus to the main window whether or not the palette was visible.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub
    <Teigha.Runtime.CommandMethod("ESSmicprof")>
    Public Shared Sub ESScadMICPROF()
        ' Identical gate and check flow to the two commands above, with mic_uzduzni as the work
        ' step.
        If mypalleteWD.Visible = True Then
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                Dim brojac_lic_greska As String

                Err.Number = 0

                Dim informacija As String = ""

                informacija = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;" &
                "74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;" &
                "130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;" &
                "UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")
                If informacija = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo preskok
                End If

                Err.Number = 0

                ' prov_lic is consulted only when POM_SERVER is exactly 1. Other values go
                ' straight to the online checks.
                If POM_SERVER = 1 Then

                    Dim lic_kljuc As String

                    lic_kljuc = prov_lic()
                    If Err.Number <> 0 Then
                        Err.Number = 0
                        GoTo preskok1
                    End If
                    If lic_kljuc = "XXX" Then
                        GoTo preskok1
                    Else
                        VIPkorisnik = "DA"
                        Err.Number = 0
                        GoTo preskok
                    End If


                End If
preskok1:


                Dim whygreska As HttpWebRequest
                whygreska = WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                Dim myHttpWebrespgreska As HttpWebResponse

                Dim why1 As HttpWebRequest = WebRequest.Create("http://www.licence-server.example/notepadA.txt")
                Dim myHttpWebResp1 As HttpWebResponse

                Err.Number = 0


                Dim racunanjegrrr As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                brojac_lic_greska = racunanjegrrr.racunanje_proba()
                If Err.Number <> 0 Then
                    MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "ESScad")
                    Err.Number = 0
                    Exit Sub
                End If


                Err.Number = 0
                ' A failed connectivity request shows the no-connection message and leaves the
                ' counter unchanged, so the next call retries the checks.
                myHttpWebResp1 = why1.GetResponse
                If Err.Number <> 0 Then

                    MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", vbOKOnly, "ESScad - Upozorenje")

                    Err.Number = 0
                    Exit Sub
                End If
                myHttpWebResp1.Close()
                why1.Abort()


                Err.Number = 0
                ' As in the other commands, success here means the command must not continue.
                myHttpWebrespgreska = whygreska.GetResponse
                If Err.Number = 0 Then

                    MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", vbOKOnly, "ESScad - Upozorenje")

                    Err.Number = 0
                    Exit Sub
                End If
                myHttpWebrespgreska.Close()
                whygreska.Abort()
                Err.Number = 0
                If VIPkorisnik = "" Then
                    Dim usbboxid As String
                    Err.Number = 0

                    Dim racunanje1 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                    usbboxid = racunanje1.racunanje_bc1()

                    Dim imefajlabc1 As String
                    imefajlabc1 = usbboxid
                    If Err.Number <> 0 Then
                        Exit Sub
                    End If
                    Dim why780 As HttpWebRequest = WebRequest.Create("http://www.licence-server.example/korisnik_ESScad/" + imefajlabc1 + ".txt")
                    Dim myHttpWebResp780 As HttpWebResponse = Nothing

                    ' Err.Number was cleared before the COM call and checked after it, so a
                    ' nonzero value here comes only from this request.
                    myHttpWebResp780 = why780.GetResponse
                    If Err.Number = 0 Then

                        VIPkorisnik = "DA"
                    Else
                        VIPkorisnik = "NE"
                    End If
                    myHttpWebResp780.Close()
                    why780.Abort()
                End If


preskok:
                brojac_puta = 1
            End If


            If VIPkorisnik = "NE" Then
            End If

            Err.Number = 0


            On Error GoTo 0
            Pocetne_postavke()
            ' mic_uzduzni runs only after settings are loaded and the checks have passed or been
            ' skipped by the counter.
            mic_uzduzni()
            provjera_kanala_ESS()
            brojac_puta = brojac_puta + 1
        End If
        ' Not reached after an early exit from the check block.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub

    <Teigha.Runtime.CommandMethod("ESSbrisprof")>
    Public Shared Sub ESScadbrisprof()

        ' Same gate and check block as the other three commands. This one adds a reset of
        ' ess_brisanje_kanala before its work step.
        If mypalleteWD.Visible = True Then
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next
            ' Shared counter: a check finished in ESSbrisokna, ESSposprof or ESSmicprof also lets
            ' this command skip the block until the counter reaches 35.
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                Dim brojac_lic_greska As String

                Err.Number = 0

                Dim informacija As String = ""

                informacija = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;" &
                "74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;" &
                "130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;" &
                "UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")
                If informacija = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo preskok
                End If

                Err.Number = 0

                If POM_SERVER = 1 Then

                    Dim lic_kljuc As String

                    lic_kljuc = prov_lic()
                    If Err.Number <> 0 Then
                        Err.Number = 0
                        GoTo preskok1
                    End If
                    If lic_kljuc = "XXX" Then
                        GoTo preskok1
                    Else
                        VIPkorisnik = "DA"
                        Err.Number = 0
                        GoTo preskok
                    End If


                End If
preskok1:


                Dim whygreska As HttpWebRequest
                whygreska = WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                Dim myHttpWebrespgreska As HttpWebResponse

                Dim why1 As HttpWebRequest = WebRequest.Create("http://www.licence-server.example/notepadA.txt")
                Dim myHttpWebResp1 As HttpWebResponse

                Err.Number = 0


                Dim racunanjegrrr As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                brojac_lic_greska = racunanjegrrr.racunanje_proba()
                If Err.Number <> 0 Then
                    MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "ESScad")
                    Err.Number = 0
                    Exit Sub
                End If


                Err.Number = 0
                myHttpWebResp1 = why1.GetResponse
                If Err.Number <> 0 Then

                    MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", vbOKOnly, "ESScad - Upozorenje")

                    Err.Number = 0
                    Exit Sub
                End If
                myHttpWebResp1.Close()
                why1.Abort()


                Err.Number = 0
                ' A reachable second file stops the command with the version message; only an
                ' error lets execution continue.
                myHttpWebrespgreska = whygreska.GetResponse
                If Err.Number = 0 Then

                    MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", vbOKOnly, "ESScad - Upozorenje")

                    Err.Number = 0
                    Exit Sub
                End If
                myHttpWebrespgreska.Close()
                whygreska.Abort()
                Err.Number = 0
                If VIPkorisnik = "" Then
                    Dim usbboxid As String
                    Err.Number = 0

                    Dim racunanje1 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                    usbboxid = racunanje1.racunanje_bc1()

                    Dim imefajlabc1 As String
                    imefajlabc1 = usbboxid
                    If Err.Number <> 0 Then
                        Exit Sub
                    End If

                    Dim why780 As HttpWebRequest = WebRequest.Create("http://www.licence-server.example/korisnik_ESScad/" + imefajlabc1 + ".txt")
                    Dim myHttpWebResp780 As HttpWebResponse = Nothing

                    ' Success sets "DA" and any error sets "NE". Either value then stops this
                    ' lookup from running on later checks.
                    myHttpWebResp780 = why780.GetResponse
                    If Err.Number = 0 Then

                        VIPkorisnik = "DA"
                    Else
                        VIPkorisnik = "NE"
                    End If
                    myHttpWebResp780.Close()
                    why780.Abort()
                End If


preskok:
                brojac_puta = 1
            End If
            If VIPkorisnik = "NE" Then
            End If

            Err.Number = 0


            On Error GoTo 0
            Pocetne_postavke()
            ' The shared flag is set to 0 before bris_uzduzni runs, so that routine starts from 0
            ' whatever an earlier run left in it.
            ess_brisanje_kanala = 0
            ' bris_uzduzni is followed by provjera_kanala_ESS, as in the other commands.
            bris_uzduzni()
            provjera_kanala_ESS()
            brojac_puta = brojac_puta + 1

        End If
        ' Runs on normal completion and when the palette is hidden, giving focus back to the main
        ' window.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub

End Class
