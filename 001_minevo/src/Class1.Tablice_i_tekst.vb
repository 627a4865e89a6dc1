Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.IO
Imports System.Net

Partial Public Class Class1

    ''' <summary>
    ''' Registers the ESSspecmat command with the CAD host. The body does its work only while the
    ''' mypalleteWD palette is visible; otherwise the command just hands focus back to the main
    ''' window.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSspecmat")> _
  Public Shared Sub ESSspecmat()

        If mypalleteWD.Visible = True Then

            ' From here on, every runtime error is swallowed and execution continues with the next
            ' statement. Each step below is therefore judged by setting Err.Number to zero before
            ' it and reading Err.Number right after it.
            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next

            '************************ PROVJERA VIP korisnika

            If brojac_puta = 0 Or brojac_puta >= 35 Then

                ' The licence check runs only when the shared counter brojac_puta is 0 or at least
                ' 35. The check sets it to 1 and each completed command adds 1, so a first run
                ' leaves it at 2. The next 33 calls then skip the check, and the 34th call,
                ' starting at 35, repeats it.
                Dim USBSERIAL As String
                Err.Number = 0
                Dim httpReq As HttpWebRequest
                Dim httpResp As HttpWebResponse
                Dim httpReqA As HttpWebRequest
                Dim httpRespA As HttpWebResponse

                ' USBinformacija's result is compared with a fixed string. A match marks both VIP
                ' flags "DA" and bypasses every COM and network step below.
                USBSERIAL = USBinformacija("<USB_SERIAL_LIST>")

                If USBSERIAL = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0

                    ' With POM_SERVER equal to 1, prov_lic is consulted first. An error there is
                    ' cleared and a result of "XXX" falls through, so both lead to the online
                    ' checks. Any other result sets VIPkorisnik to "DA" and jumps to VIP_KRAJ.
                    If (POM_SERVER = 1) Then
                        Dim POM_Korisnik As String
                        POM_Korisnik = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        Else
                            If POM_Korisnik = "XXX" Then
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo VIP_KRAJ
                            End If
                        End If
                    End If

                    ' WebRequest.Create only builds the request objects; nothing is sent until
                    ' GetResponse is called further down.
                    httpReq = CType(WebRequest.Create("http://www.vendor-downloads.example/notepadA1v18.txt"), HttpWebRequest)
                    httpResp = Nothing
                    httpReqA = CType(WebRequest.Create("http://www.vendor-downloads.example/notepadA.txt"), HttpWebRequest)
                    httpRespA = Nothing

                    Dim racunanje1 As Object
                    Dim POM_kod As String

                    Err.Number = 0
                    ' The late-bound COM object is created and racunanje_proba read to prove the
                    ' component is registered and callable. If either step fails, Err.Number is
                    ' nonzero and the command stops with the incomplete-installation message.
                    racunanje1 = CreateObject("ESSdllv20.klasa_racunanje1")
                    POM_kod = racunanje1.racunanje_proba

                        If Err.Number <> 0 Then
                            MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                            Err.Number = 0
                            Exit Sub
                        End If

                    Err.Number = 0
                    ' HttpWebRequest.GetResponse raises an error both for a network failure and
                    ' for a non-success HTTP status. Any failure of this first request is
                    ' therefore reported as a missing internet connection and ends the command.
                    httpRespA = CType(httpReqA.GetResponse(), HttpWebResponse)

                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    httpRespA.Close()
                    httpReqA.Abort()

                    Err.Number = 0
                    ' The outcome of this request is read in reverse. A successful response means
                    ' the file exists, which the code treats as the running version being
                    ' withdrawn, so it shows that message and exits. Only a failed request lets
                    ' the command continue.
                    httpResp = CType(httpReq.GetResponse(), HttpWebResponse)

                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    ' On the path that reaches here, GetResponse failed and httpResp is still
                    ' Nothing. These calls therefore raise errors that Resume Next skips, and the
                    ' reset that follows clears them before the next test.
                    httpResp.Close()
                    httpReq.Abort()

                    Err.Number = 0

                    ' VIPkorisnik lives in a shared field, so this per-user lookup runs only while
                    ' the status is still empty. Once it holds "DA" or "NE", later periodic checks
                    ' skip this block.
                    If VIPkorisnik = "" Then

                        Err.Number = 0

                        Dim httpReq2 As HttpWebRequest
                        Dim httpResp2 As HttpWebResponse
                        Dim racunanje1_2 As Object
                        Dim POMkorisnik As String

                        racunanje1_2 = CreateObject("ESSdllv20.klasa_racunanje1")
                        ' racunanje_bc1 supplies the name of a per-user file. If this COM call
                        ' fails, the command exits with no message and the counter unchanged.
                        POMkorisnik = racunanje1_2.racunanje_bc1

                        Dim POMkorisnik2 As String = POMkorisnik

                        If Err.Number <> 0 Then
                            Exit Sub
                        End If

                        httpReq2 = CType(WebRequest.Create("http://www.vendor-downloads.example/korisnik_ESScad/" & POMkorisnik2 & ".txt"), HttpWebRequest)
                        httpResp2 = Nothing
                        ' Whether that per-user file can be fetched decides the status: a
                        ' successful response sets "DA" and any error sets "NE".
                        httpResp2 = CType(httpReq2.GetResponse(), HttpWebResponse)

                        If Err.Number = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If

                        httpResp2.Close()
                        httpReq2.Abort()

                    End If

' VIP_KRAJ is reached both by falling through and by the jump from the prov_lic branch, so both
' paths end with the counter reset.
VIP_KRAJ:
                End If


                ' Every Exit Sub inside the check block returns before this reset. That leaves the
                ' counter at 0 or at 35 or more, so the next call of any command in this file
                ' repeats the whole check.
                brojac_puta = 1
            End If

            If VIPkorisnik = "NE" Then
            End If

            ' Clears any error left over from the check block, so later Err tests see only new
            ' failures.
            Err.Number = 0
            Call Pocetne_postavke()
            ' copy_ident is set to 0 before spec_materijala runs, so that call starts from this
            ' value rather than one left by an earlier call.
            copy_ident = 0
            spec_materijala()
            ' provjera_kanala_ESS runs after the specification work and before the counter is
            ' advanced.
            Call provjera_kanala_ESS()

            ' Only a run that gets this far moves the counter toward the next periodic check.
            brojac_puta = brojac_puta + 1
        End If

        ' Runs whether or not the palette was visible, but every Exit Sub above returns before
        ' reaching it, so a blocked command leaves focus where it was.
        SetFocus(Application.MainWindow.Handle)

    End Sub

    ''' <summary>
    ''' Registers ESStablicaro. Its licence preamble matches ESSspecmat step for step; what differs
    ''' is a limit on channels and a modal dialog after it.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESStablicaro")> _
  Public Shared Sub ESScadtablicaro()

        If mypalleteWD.Visible = True Then

            ' Error trapping is switched on before PROVJERI_POSTAVKE_ESSCAD, so a failure in that
            ' call does not stop the command.
            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next

            '************************ PROVJERA VIP korisnika

            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Dim USBSERIAL As String
                Err.Number = 0
                Dim httpReq As HttpWebRequest
                Dim httpResp As HttpWebResponse
                Dim httpReqA As HttpWebRequest
                Dim httpRespA As HttpWebResponse

                ' Because brojac_puta and VIPkorisnik are shared, a check already done by another
                ' command in this file also counts for this one.
                USBSERIAL = USBinformacija("<USB_SERIAL_LIST>")

                If USBSERIAL = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0

                    If (POM_SERVER = 1) Then
                        Dim POM_Korisnik As String
                        POM_Korisnik = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        Else
                            If POM_Korisnik = "XXX" Then
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo VIP_KRAJ
                            End If
                        End If
                    End If

                    ' Of the two requests, the one built second is sent first as the connectivity
                    ' probe. The one built first is sent only after that probe succeeds.
                    httpReq = CType(WebRequest.Create("http://www.vendor-downloads.example/notepadA1v18.txt"), HttpWebRequest)
                    httpResp = Nothing
                    httpReqA = CType(WebRequest.Create("http://www.vendor-downloads.example/notepadA.txt"), HttpWebRequest)
                    httpRespA = Nothing

                    Dim racunanje1 As Object
                    Dim POM_kod As String

                    Err.Number = 0
                    racunanje1 = CreateObject("ESSdllv20.klasa_racunanje1")
                    POM_kod = racunanje1.racunanje_proba

                        If Err.Number <> 0 Then
                            MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                            Err.Number = 0
                            Exit Sub
                        End If

                    Err.Number = 0
                    ' A failure here ends the command before the counter is reset, so the next
                    ' call tries the probe again.
                    httpRespA = CType(httpReqA.GetResponse(), HttpWebResponse)

                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    httpRespA.Close()
                    httpReqA.Abort()

                    Err.Number = 0
                    httpResp = CType(httpReq.GetResponse(), HttpWebResponse)

                    ' A zero Err.Number after this call is the blocking case; a nonzero one is the
                    ' normal path.
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    httpResp.Close()
                    httpReq.Abort()

                    Err.Number = 0

                    If VIPkorisnik = "" Then

                        Err.Number = 0

                        Dim httpReq2 As HttpWebRequest
                        Dim httpResp2 As HttpWebResponse
                        Dim racunanje1_2 As Object
                        Dim POMkorisnik As String

                        racunanje1_2 = CreateObject("ESSdllv20.klasa_racunanje1")
                        POMkorisnik = racunanje1_2.racunanje_bc1

                        Dim POMkorisnik2 As String = POMkorisnik

                        If Err.Number <> 0 Then
                            Exit Sub
                        End If

                        httpReq2 = CType(WebRequest.Create("http://www.vendor-downloads.example/korisnik_ESScad/" & POMkorisnik2 & ".txt"), HttpWebRequest)
                        httpResp2 = Nothing
                        httpResp2 = CType(httpReq2.GetResponse(), HttpWebResponse)

                        ' Any error in fetching the per-user file gives "NE", whether the file is
                        ' absent or the request failed for another reason.
                        If Err.Number = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If

                        httpResp2.Close()
                        httpReq2.Abort()

                    End If

VIP_KRAJ:
                End If


                brojac_puta = 1
            End If

            If VIPkorisnik = "NE" Then
            End If

            Err.Number = 0
            Call Pocetne_postavke()

            Dim ukupno_kan As Integer
            ' provjera_kanala returns the number of channels in the drawing. With 3 the command
            ' proceeds; with 4 or more it shows the limit message and exits before the counter
            ' increment and before SetFocus.
            ukupno_kan = provjera_kanala()

            If ukupno_kan > 3 Then
                MsgBox("U Online verziji nije moguće koristiti naredbu ukoliko postoji više od 3 kanala na crtežu, potrebno je kupiti Online Premium ili Professional verziju!", , "ESScad - Upozorenje")
                Exit Sub
            End If

            ' ShowModalDialog blocks until the tablicaro1 form is closed. provjera_kanala_ESS and
            ' the counter increment therefore run only after the user has finished with the
            ' dialog.
            Dim forma_pz As New tablicaro1
            Application.ShowModalDialog(forma_pz)


            Call provjera_kanala_ESS()

            ' Advancing the counter here, after the dialog closes, means a run stopped by the
            ' channel limit does not count toward the next check.
            brojac_puta = brojac_puta + 1
        End If

        SetFocus(Application.MainWindow.Handle)

    End Sub

    ''' <summary>
    ''' Registers ESStekst. It has the same preamble and the same three-channel limit as
    ''' ESStablicaro, then calls tekstokna_KT_I_KN instead of showing a dialog.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESStekst")> _
  Public Shared Sub ESScadtekst()

        If mypalleteWD.Visible = True Then

            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next

            '************************ PROVJERA VIP korisnika

            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Dim USBSERIAL As String
                Err.Number = 0
                Dim httpReq As HttpWebRequest
                Dim httpResp As HttpWebResponse
                Dim httpReqA As HttpWebRequest
                Dim httpRespA As HttpWebResponse

                USBSERIAL = USBinformacija("<USB_SERIAL_LIST>")

                If USBSERIAL = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0

                    ' prov_lic is consulted here only when POM_SERVER equals 1; for any other
                    ' value the command goes straight to the COM and online checks.
                    If (POM_SERVER = 1) Then
                        Dim POM_Korisnik As String
                        POM_Korisnik = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        Else
                            If POM_Korisnik = "XXX" Then
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo VIP_KRAJ
                            End If
                        End If
                    End If

                    httpReq = CType(WebRequest.Create("http://www.vendor-downloads.example/notepadA1v18.txt"), HttpWebRequest)
                    httpResp = Nothing
                    httpReqA = CType(WebRequest.Create("http://www.vendor-downloads.example/notepadA.txt"), HttpWebRequest)
                    httpRespA = Nothing

                    Dim racunanje1 As Object
                    Dim POM_kod As String

                    Err.Number = 0
                    racunanje1 = CreateObject("ESSdllv20.klasa_racunanje1")
                    ' The value read into POM_kod matters only through Err.Number; the command
                    ' stops if the component cannot be created or the property cannot be read.
                    POM_kod = racunanje1.racunanje_proba

                        If Err.Number <> 0 Then
                            MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                            Err.Number = 0
                            Exit Sub
                        End If

                    Err.Number = 0
                    httpRespA = CType(httpReqA.GetResponse(), HttpWebResponse)

                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    httpRespA.Close()
                    httpReqA.Abort()

                    Err.Number = 0
                    httpResp = CType(httpReq.GetResponse(), HttpWebResponse)

                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    httpResp.Close()
                    httpReq.Abort()

                    Err.Number = 0

                    If VIPkorisnik = "" Then

                        Err.Number = 0

                        Dim httpReq2 As HttpWebRequest
                        Dim httpResp2 As HttpWebResponse
                        Dim racunanje1_2 As Object
                        Dim POMkorisnik As String

                        racunanje1_2 = CreateObject("ESSdllv20.klasa_racunanje1")
                        ' If the component that passed the earlier test fails at this point, the
                        ' command ends silently and VIPkorisnik stays empty, so the lookup is
                        ' tried again on the next call.
                        POMkorisnik = racunanje1_2.racunanje_bc1

                        Dim POMkorisnik2 As String = POMkorisnik

                        If Err.Number <> 0 Then
                            Exit Sub
                        End If

                        httpReq2 = CType(WebRequest.Create("http://www.vendor-downloads.example/korisnik_ESScad/" & POMkorisnik2 & ".txt"), HttpWebRequest)
                        httpResp2 = Nothing
                        httpResp2 = CType(httpReq2.GetResponse(), HttpWebResponse)

                        If Err.Number = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If

                        httpResp2.Close()
                        httpReq2.Abort()

                    End If

VIP_KRAJ:
                End If


                brojac_puta = 1
            End If

            If VIPkorisnik = "NE" Then
            End If

            Err.Number = 0
            Call Pocetne_postavke()

            Dim ukupno_kan As Integer
            ' The channel count is taken fresh on every call, even when the licence block was
            ' skipped. Adding channels to the drawing between calls can therefore block a later
            ' call.
            ukupno_kan = provjera_kanala()

            If ukupno_kan > 3 Then
                MsgBox("U Online verziji nije moguće koristiti naredbu ukoliko postoji više od 3 kanala na crtežu, potrebno je kupiti Online Premium ili Professional verziju!", , "ESScad - Upozorenje")
                Exit Sub
            End If

            ' tekstokna_KT_I_KN runs only after Pocetne_postavke and the channel limit, and
            ' provjera_kanala_ESS always follows it.
            Call tekstokna_KT_I_KN()
            Call provjera_kanala_ESS()

            brojac_puta = brojac_puta + 1
        End If

        ' As in the other commands, this line is skipped whenever the channel limit or a licence
        ' step exits early.
        SetFocus(Application.MainWindow.Handle)

    End Sub


    ''' <summary>
    ''' Registers ESStekstoic2. Unlike ESStablicaro and ESStekst, it applies no channel limit and
    ''' goes from Pocetne_postavke straight to tekst_vise_cijevi.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESStekstoic2")> _
  Public Shared Sub ESScadtekstoic2()

        If mypalleteWD.Visible = True Then

            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next

            '************************ PROVJERA VIP korisnika

            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Dim USBSERIAL As String
                Err.Number = 0
                Dim httpReq As HttpWebRequest
                Dim httpResp As HttpWebResponse
                Dim httpReqA As HttpWebRequest
                Dim httpRespA As HttpWebResponse

                ' The USB result is compared case-sensitively with the fixed string, since VB's
                ' default Option Compare is Binary.
                USBSERIAL = USBinformacija("<USB_SERIAL_LIST>")

                If USBSERIAL = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0

                    If (POM_SERVER = 1) Then
                        Dim POM_Korisnik As String
                        POM_Korisnik = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        Else
                            If POM_Korisnik = "XXX" Then
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo VIP_KRAJ
                            End If
                        End If
                    End If

                    httpReq = CType(WebRequest.Create("http://www.vendor-downloads.example/notepadA1v18.txt"), HttpWebRequest)
                    httpResp = Nothing
                    httpReqA = CType(WebRequest.Create("http://www.vendor-downloads.example/notepadA.txt"), HttpWebRequest)
                    httpRespA = Nothing

                    Dim racunanje1 As Object
                    Dim POM_kod As String

                    Err.Number = 0
                    ' CreateObject resolves the component by its registered ProgID when it is
                    ' called, so a missing registration shows up only here, as a trapped error.
                    racunanje1 = CreateObject("ESSdllv20.klasa_racunanje1")
                    POM_kod = racunanje1.racunanje_proba

                        If Err.Number <> 0 Then
                            MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                            Err.Number = 0
                            Exit Sub
                        End If

                    Err.Number = 0
                    httpRespA = CType(httpReqA.GetResponse(), HttpWebResponse)

                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    httpRespA.Close()
                    httpReqA.Abort()

                    Err.Number = 0
                    ' This request is sent only after the connectivity probe has succeeded, so a
                    ' failure here is taken to mean the file is absent rather than that the
                    ' network is down.
                    httpResp = CType(httpReq.GetResponse(), HttpWebResponse)

                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    httpResp.Close()
                    httpReq.Abort()

                    Err.Number = 0

                    If VIPkorisnik = "" Then

                        Err.Number = 0

                        Dim httpReq2 As HttpWebRequest
                        Dim httpResp2 As HttpWebResponse
                        Dim racunanje1_2 As Object
                        Dim POMkorisnik As String

                        racunanje1_2 = CreateObject("ESSdllv20.klasa_racunanje1")
                        POMkorisnik = racunanje1_2.racunanje_bc1

                        Dim POMkorisnik2 As String = POMkorisnik

                        If Err.Number <> 0 Then
                            Exit Sub
                        End If

                        httpReq2 = CType(WebRequest.Create("http://www.vendor-downloads.example/korisnik_ESScad/" & POMkorisnik2 & ".txt"), HttpWebRequest)
                        httpResp2 = Nothing
                        httpResp2 = CType(httpReq2.GetResponse(), HttpWebResponse)

                        ' Because the status is cached in a shared field, the result set here also
                        ' decides what the other three commands see until it changes.
                        If Err.Number = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If

                        httpResp2.Close()
                        httpReq2.Abort()

                    End If

VIP_KRAJ:
                End If


                ' The counter is reset only on success or on the USB or prov_lic shortcut; the
                ' early exits above leave it unchanged.
                brojac_puta = 1
            End If

            If VIPkorisnik = "NE" Then
            End If

            Err.Number = 0
            ' Pocetne_postavke runs on every visible-palette call, whether or not the licence
            ' block ran this time.
            Call Pocetne_postavke()

            ' tekst_vise_cijevi is called without any count of channels in the drawing, so
            ' drawings with more than three channels are handled here too.
            tekst_vise_cijevi()
            Call provjera_kanala_ESS()

            brojac_puta = brojac_puta + 1
        End If

        ' Returns keyboard focus to the CAD main window through its handle after the command's
        ' work or when the palette is hidden.
        SetFocus(Application.MainWindow.Handle)

    End Sub

End Class
