Imports System.IO
Imports System.Math
Imports System.Object
Imports Teigha
Imports Teigha.Runtime
Imports System.Runtime.InteropServices
Imports Bricscad.ApplicationServices
Imports Bricscad.ApplicationServices.Application
Imports Bricscad.DatabaseServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Bricscad.Geometry
Imports ess_v20_1
Imports System.Net
Imports System.Security.Cryptography
Partial Public Class Class1

    ''' <summary>
    ''' ESSuzduzni works only while the mypalleteWD palette is visible; otherwise it just hands
    ''' focus back to the main window. The online gate below runs only on the first call, when
    ''' brojac_puta is 0, or once the counter reaches 35. Any call in between goes straight to
    ''' Pocetne_postavke and the drawing steps.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSuzduzni")> _
    Public Shared Sub ESScaduzduzni()
        If mypalleteWD.Visible = True Then
            ' From here on, every failure is silent. Each risky call is therefore followed by a
            ' read of Err.Number, and Err.Number is reset to 0 before the next call so that a
            ' stale code does not trigger a later check.
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()
            ' brojac_puta is shared state. A completed gate sets it to 1, and the increment at the
            ' end of the command raises it to 2. Full checks therefore recur only after the
            ' counter climbs back to 35, which is 33 further calls. Until then, VIPkorisnik keeps
            ' whatever value the last check left.
            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Err.Number = 0
                Dim ucitano_stanje_web_verzija0 As HttpWebResponse = Nothing
                Dim odgovor_server As String
                Dim aplikativni As String
                Dim security As String
                ' If this value equals "KoRiSnIk", both VIP flags are set to "DA" and every check
                ' below is skipped; control falls through to label 222.
                security = USB_Serial2.USBinformacija("USB_SERIALS_PLACEHOLDER")
                odgovor_server = "n"
                If security = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0
                    ' With POM_SERVER = 1, prov_lic is asked first. If it raises an error, the
                    ' error is cleared and the web checks run as if prov_lic had not been called.
                    ' A reply of "XXX" also continues to the web checks. Any other reply marks the
                    ' user VIP and jumps to 222, bypassing them.
                    If POM_SERVER = 1 Then
                        odgovor_server = prov_lic()
                        If Err.Number <> 0 Then 'nisu dostupni parametri (greska 429, sve opet otpoceti na staro)
                            Err.Number = 0
                        Else
                            If odgovor_server = "XXX" Then   'korisnik sa vazecom licencom
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo 222 'DA NE BUDE PROVJERE, SAMO DA TRAZI NADOGRADNJE I SL
                            End If
                        End If
                    End If


                    'PROVJERA INTERNETA, VAZECE VERZIJE, WEB GASENJEm
                    Dim web_verzija0 As WebRequest = WebRequest.Create("http://www.updates.example/notepadA1v18.txt")
                    ' WebRequest.Create only builds the requests; nothing is sent until
                    ' GetResponse is called further down.
                    Dim web_verzija1 As WebRequest = WebRequest.Create("http://www.updates.example/notepadA.txt")
                    Dim response_web1 As HttpWebResponse = Nothing


                    Err.Number = 0
                    Dim racuna As Object
                    ' This is a late-bound COM call. If the class is not registered, or
                    ' racunanje_proba fails, Err is set, the incomplete-installation message is
                    ' shown, and the command ends before any drawing. The returned value itself is
                    ' not used afterwards.
                    racuna = CreateObject("ESSdllv20.klasa_racunanje1")
                    aplikativni = racuna.racunanje_proba
                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", MsgBoxStyle.OkOnly, "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If
                    Err.Number = 0
                    ' This is a reachability probe. Any failure to get a response for this file,
                    ' whatever the cause, is reported as no internet connection and ends the
                    ' command.
                    response_web1 = web_verzija1.GetResponse()
                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    response_web1.Close()
                    web_verzija1.Abort()
                    Err.Number = 0
                    'EDICIJA ZA VIP - GASI ESSCAD
                    ucitano_stanje_web_verzija0 = web_verzija0.GetResponse()
                    ' The logic is inverted here: success is the blocking case. If this file can
                    ' be fetched, the version is declared discontinued and the command exits.
                    ' Execution continues only if GetResponse raised an error, for example the
                    ' WebException that HttpWebRequest throws for a 404 response.
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    ucitano_stanje_web_verzija0.Close()
                    web_verzija0.Abort()
                    ' This clears any error left by the Close and Abort calls above, so the
                    ' Err.Number test in the VIP lookup starts from 0.
                    Err.Number = 0

                    ' The per-user lookup runs only while VIPkorisnik is still empty. Once an
                    ' earlier step or an earlier run has stored "DA" or "NE", later gates skip it.
                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim racuna1 As Object
                        Dim aplikativni1 As String
                        racuna1 = CreateObject("ESSdllv20.klasa_racunanje1")
                        ' The string returned by racunanje_bc1 replaces security and becomes the
                        ' file name requested from the server. If the COM call fails, the command
                        ' exits with no message and no drawing.
                        aplikativni1 = racuna1.racunanje_bc1
                        security = aplikativni1

                        If Err.Number <> 0 Then
                            Exit Sub 'Poprimanje vrijednosti file-a na serveru
                        Else				'USB

                            Dim web_vip_or_not As WebRequest = WebRequest.Create("http://www.updates.example/korisnik_ESScad/" & security & ".txt")
                            Dim ucitano_stanje_vip_or_not As HttpWebResponse = Nothing
                            ' This is an existence test. A response means the per-user file
                            ' exists, so the user is VIP ("DA"). Any error, whether a missing
                            ' file, no access or no network, stores "NE". That value is then kept
                            ' until something resets VIPkorisnik.
                            ucitano_stanje_vip_or_not = web_vip_or_not.GetResponse()
                            If Err.Number = 0 Then  'postoji file, VIP korisnik
                                VIPkorisnik = "DA"
                            Else  'ne postoji file ili nema pristupa, bilo koji problem odmah blokira VIP kao moguce svojstvo
                                VIPkorisnik = "NE"
                            End If
                            ucitano_stanje_vip_or_not.Close()
                            web_vip_or_not.Abort()

                        End If
                    End If

                End If
222:
                ' Reached either by falling through the checks or by GoTo 222. The counter
                ' restarts at 1 here, so with the increment at the end the next gate is 33 calls
                ' away.
                brojac_puta = 1
            End If
            If VIPkorisnik = "NE" Then
            End If
            Err.Number = 0

            ' Runs on every call while the palette is visible, whether or not the gate ran this
            ' time.
            Call Pocetne_postavke()

            ' Order matters here: the longitudinal profile is drawn first, then the list view is
            ' filled with channels, and finally provjera_kanala_ESS runs on the result.
            Call crtanje_uzduznog_module.crtaj_uzduzni()
            Call Module2.ispuni_listview_kanalima_uzduzni()
            Call provjera_kanala_ESS()

            ' Counts completed runs. Runs that left through any Exit Sub above do not reach this
            ' line, so they leave the counter unchanged.
            brojac_puta = brojac_puta + 1

        End If
        ' Focus is returned to the main window even when the palette is hidden. The Exit Sub paths
        ' above skip this.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub
    <Teigha.Runtime.CommandMethod("ESSregO")> _
    Public Shared Sub ESScadreg()
        ' ESSregO opens Form_mail modally, and only while the palette is visible.
        On Error Resume Next
        If mypalleteWD.Visible = True Then
            Err.Number = 0
            Dim forma_mail As New Form_mail
            Application.ShowModalDialog(forma_mail)
        End If
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub

    <Teigha.Runtime.CommandMethod("ESSZOOMK")> _
    Public Shared Sub ESSZOOMK()
        On Error Resume Next

        ' ESSZOOMK takes its channel from USERS2 when USERS1 holds "ESSCAD", and otherwise from
        ' SELEKTIRANI_BR_KANALA_PUBLIC. For example, USERS1 = "ESSCAD" and USERS2 = "7" zooms to
        ' "ESS_KANAL_7".
        Dim USERS1 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS1")
        Dim USERS2 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS2")
        Dim USERS3 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS3")
        Dim USERS4 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS4")
        Dim USERS5 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS5")
        ' All five variables are emptied after their values are copied into locals. The next
        ' command therefore falls back to the selected channel unless USERS1 is set again.
        Application.SetSystemVariable("USERS1", "")
        Application.SetSystemVariable("USERS2", "")
        Application.SetSystemVariable("USERS3", "")
        Application.SetSystemVariable("USERS4", "")
        Application.SetSystemVariable("USERS5", "")
        ' If USERS1 was never filled, it reads back as an empty string, which is not "ESSCAD", so
        ' the selected channel is used.
        If USERS1.ToString = "ESSCAD" Then
            Call Module2.ZOOM_NA_KANAL("ESS_KANAL_" & USERS2.ToString)
        Else
            Call Module2.ZOOM_NA_KANAL("ESS_KANAL_" & SELEKTIRANI_BR_KANALA_PUBLIC.ToString)
        End If
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub
    <Teigha.Runtime.CommandMethod("ESSGASIK")> _
    Public Shared Sub ESSGASIK()
        On Error Resume Next
        ' Unlike ESSZOOMK, this command also sets focus before reading the USERS variables.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)

        ' ESSGASIK follows the ESSZOOMK pattern, but its channel number comes from USERS3 rather
        ' than USERS2, and it passes the layer-style name to GASI_KANAL.
        Dim USERS1 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS1")
        Dim USERS2 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS2")
        Dim USERS3 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS3")
        Dim USERS4 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS4")
        Dim USERS5 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS5")
        ' Clearing happens before the branch, so a failure inside GASI_KANAL still leaves the
        ' USERS variables empty.
        Application.SetSystemVariable("USERS1", "")
        Application.SetSystemVariable("USERS2", "")
        Application.SetSystemVariable("USERS3", "")
        Application.SetSystemVariable("USERS4", "")
        Application.SetSystemVariable("USERS5", "")
        If USERS1.ToString = "ESSCAD" Then
            Call Module2.GASI_KANAL("ESS_KANAL_" & USERS3.ToString)
        Else
            Call Module2.GASI_KANAL("ESS_KANAL_" & SELEKTIRANI_BR_KANALA_PUBLIC.ToString)
        End If

        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub
    <Teigha.Runtime.CommandMethod("ESSPALIK")> _
    Public Shared Sub ESSPALIK()
        On Error Resume Next
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)

        ' ESSPALIK is the counterpart of ESSGASIK. It also reads the channel from USERS3, but
        ' calls PALI_KANAL.
        Dim USERS1 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS1")
        Dim USERS2 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS2")
        Dim USERS3 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS3")
        Dim USERS4 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS4")
        Dim USERS5 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS5")
        Application.SetSystemVariable("USERS1", "")
        Application.SetSystemVariable("USERS2", "")
        Application.SetSystemVariable("USERS3", "")
        Application.SetSystemVariable("USERS4", "")
        Application.SetSystemVariable("USERS5", "")
        ' For example, USERS1 = "ESSCAD" and USERS3 = "12" passes "ESS_KANAL_12" to PALI_KANAL.
        If USERS1.ToString = "ESSCAD" Then
            Call Module2.PALI_KANAL("ESS_KANAL_" & USERS3.ToString)
        Else
            Call Module2.PALI_KANAL("ESS_KANAL_" & SELEKTIRANI_BR_KANALA_PUBLIC.ToString)
        End If

        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub
    <Teigha.Runtime.CommandMethod("ESSZOOMU")> _
    Public Shared Sub ESSZOOMU()
        On Error Resume Next

        ' ESSZOOMU takes its channel from USERS2, like ESSZOOMK, but zooms with ZOOM_NA_UZDUZNI
        ' instead of ZOOM_NA_KANAL.
        Dim USERS1 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS1")
        Dim USERS2 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS2")
        Dim USERS3 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS3")
        Dim USERS4 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS4")
        Dim USERS5 As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS5")
        Application.SetSystemVariable("USERS1", "")
        Application.SetSystemVariable("USERS2", "")
        Application.SetSystemVariable("USERS3", "")
        Application.SetSystemVariable("USERS4", "")
        Application.SetSystemVariable("USERS5", "")
        If USERS1.ToString = "ESSCAD" Then
            Call Module2.ZOOM_NA_UZDUZNI("ESS_KANAL_" & USERS2.ToString)
        Else
            Call Module2.ZOOM_NA_UZDUZNI("ESS_KANAL_" & SELEKTIRANI_BR_KANALA_PUBLIC.ToString)
        End If
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub

    <Teigha.Runtime.CommandMethod("ESSrekonekt")> _
    Public Shared Sub ESScadrekonekt()
        ' Here the error handler is switched on before the palette test, unlike ESSuzduzni and
        ' ESSiskop, where it comes after it.
        On Error Resume Next
        If mypalleteWD.Visible = True Then
            Call PROVJERI_POSTAVKE_ESSCAD()
            ' Same periodic online gate as ESSuzduzni, with the same counter, the same shared VIP
            ' flags and the same exits.
            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Err.Number = 0
                Dim ucitano_stanje_web_verzija0 As HttpWebResponse = Nothing
                Dim odgovor_server As String
                Dim aplikativni As String
                Dim security As String
                security = USB_Serial2.USBinformacija("USB_SERIALS_PLACEHOLDER")
                odgovor_server = "n"
                If security = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0
                    If POM_SERVER = 1 Then
                        odgovor_server = prov_lic()
                        If Err.Number <> 0 Then 'nisu dostupni parametri (greska 429, sve opet otpoceti na staro)
                            Err.Number = 0
                        Else
                            If odgovor_server = "XXX" Then   'korisnik sa vazecom licencom
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo 222 'DA NE BUDE PROVJERE, SAMO DA TRAZI NADOGRADNJE I SL
                            End If
                        End If
                    End If


                    'PROVJERA INTERNETA, VAZECE VERZIJE, WEB GASENJEm
                    Dim web_verzija0 As WebRequest = WebRequest.Create("http://www.updates.example/notepadA1v18.txt")
                    Dim web_verzija1 As WebRequest = WebRequest.Create("http://www.updates.example/notepadA.txt")
                    Dim response_web1 As HttpWebResponse = Nothing


                    Err.Number = 0
                    Dim racuna As Object
                    racuna = CreateObject("ESSdllv20.klasa_racunanje1")
                    aplikativni = racuna.racunanje_proba
                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", MsgBoxStyle.OkOnly, "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If
                    Err.Number = 0
                    response_web1 = web_verzija1.GetResponse()
                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    response_web1.Close()
                    web_verzija1.Abort()
                    Err.Number = 0
                    'EDICIJA ZA VIP - GASI ESSCAD
                    ucitano_stanje_web_verzija0 = web_verzija0.GetResponse()
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    ucitano_stanje_web_verzija0.Close()
                    web_verzija0.Abort()
                    Err.Number = 0

                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim racuna1 As Object
                        Dim aplikativni1 As String
                        racuna1 = CreateObject("ESSdllv20.klasa_racunanje1")
                        aplikativni1 = racuna1.racunanje_bc1
                        security = aplikativni1

                        If Err.Number <> 0 Then
                            Exit Sub 'Poprimanje vrijednosti file-a na serveru
                        Else				'USB

                            Dim web_vip_or_not As WebRequest = WebRequest.Create("http://www.updates.example/korisnik_ESScad/" & security & ".txt")
                            Dim ucitano_stanje_vip_or_not As HttpWebResponse = Nothing
                            ucitano_stanje_vip_or_not = web_vip_or_not.GetResponse()
                            If Err.Number = 0 Then  'postoji file, VIP korisnik
                                VIPkorisnik = "DA"
                            Else  'ne postoji file ili nema pristupa, bilo koji problem odmah blokira VIP kao moguce svojstvo
                                VIPkorisnik = "NE"
                            End If
                            ucitano_stanje_vip_or_not.Close()
                            web_vip_or_not.Abort()

                        End If
                    End If

                End If
222:
                brojac_puta = 1
            End If
            If VIPkorisnik = "NE" Then
            End If
            Err.Number = 0


            Call Pocetne_postavke()

            ' The main action depends on the VIP flag. Only "DA" runs rekonekt_okna, the regen and
            ' ESSULT13. "NE", or a flag still empty, shows the message instead.
            ' provjera_kanala_ESS and the counter increment run in both cases.
            If VIPkorisnik = "DA" Then

                Call rekonekt_okna()
                ' Regen redraws the active document, so what rekonekt_okna changed is displayed
                ' before ESSULT13 runs.
                Application.DocumentManager.MdiActiveDocument.Editor.Regen()

                ' This is called fully qualified through the ess_v20_1 namespace imported above,
                ' not through this partial class.
                ess_v20_1.Class1.ESSULT13()
            Else

                MsgBox("Naredba dostupna samo u Online Premium ili Professional verziji", 0, "ESScad")

            End If


            Call Module2.provjera_kanala_ESS()

            brojac_puta = brojac_puta + 1

        End If
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub
    <Teigha.Runtime.CommandMethod("ESSprovjera")> _
    Public Shared Sub ESScadprovjera()
        ' ESSprovjera has no palette test, no online gate and no On Error, so an exception from
        ' provjera is not swallowed here.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)

        Call provjera()

        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub
    <Teigha.Runtime.CommandMethod("ESSprovjera1")> _
    Public Shared Sub ESScadprovjera1()
        ' ESSprovjera1 is the same wrapper for provjera1, with focus handed to the main window
        ' before and after the call.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)

        Call provjera1()

        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub
    <Teigha.Runtime.CommandMethod("ESSiskop")> _
    Public Shared Sub ESScadiskop()
        If mypalleteWD.Visible = True Then
            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()
            ' Same periodic online gate as ESSuzduzni. An exit inside it leaves brojac_puta
            ' unchanged, so the gate is attempted again on the next call.
            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Err.Number = 0
                Dim ucitano_stanje_web_verzija0 As HttpWebResponse = Nothing
                Dim odgovor_server As String
                Dim aplikativni As String
                Dim security As String
                security = USB_Serial2.USBinformacija("USB_SERIALS_PLACEHOLDER")
                odgovor_server = "n"
                If security = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0
                    If POM_SERVER = 1 Then
                        odgovor_server = prov_lic()
                        If Err.Number <> 0 Then 'nisu dostupni parametri (greska 429, sve opet otpoceti na staro)
                            Err.Number = 0
                        Else
                            If odgovor_server = "XXX" Then   'korisnik sa vazecom licencom
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo 222 'DA NE BUDE PROVJERE, SAMO DA TRAZI NADOGRADNJE I SL
                            End If
                        End If
                    End If

                    'PROVJERA INTERNETA, VAZECE VERZIJE, WEB GASENJEm
                    Dim web_verzija0 As WebRequest = WebRequest.Create("http://www.updates.example/notepadA1v18.txt")
                    Dim web_verzija1 As WebRequest = WebRequest.Create("http://www.updates.example/notepadA.txt")
                    Dim response_web1 As HttpWebResponse = Nothing


                    Err.Number = 0
                    Dim racuna As Object
                    racuna = CreateObject("ESSdllv20.klasa_racunanje1")
                    aplikativni = racuna.racunanje_proba
                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", MsgBoxStyle.OkOnly, "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If
                    Err.Number = 0
                    response_web1 = web_verzija1.GetResponse()
                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    response_web1.Close()
                    web_verzija1.Abort()
                    Err.Number = 0
                    'EDICIJA ZA VIP - GASI ESSCAD
                    ucitano_stanje_web_verzija0 = web_verzija0.GetResponse()
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    ucitano_stanje_web_verzija0.Close()
                    web_verzija0.Abort()
                    Err.Number = 0

                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim racuna1 As Object
                        Dim aplikativni1 As String
                        racuna1 = CreateObject("ESSdllv20.klasa_racunanje1")

                        aplikativni1 = racuna1.racunanje_bc1
                        security = aplikativni1

                        If Err.Number <> 0 Then
                            Exit Sub 'Poprimanje vrijednosti file-a na serveru
                        Else				'USB

                            Dim web_vip_or_not As WebRequest = WebRequest.Create("http://www.updates.example/korisnik_ESScad/" & security & ".txt")
                            Dim ucitano_stanje_vip_or_not As HttpWebResponse = Nothing
                            ucitano_stanje_vip_or_not = web_vip_or_not.GetResponse()
                            If Err.Number = 0 Then  'postoji file, VIP korisnik
                                VIPkorisnik = "DA"
                            Else  'ne postoji file ili nema pristupa, bilo koji problem odmah blokira VIP kao moguce svojstvo
                                VIPkorisnik = "NE"
                            End If
                            ucitano_stanje_vip_or_not.Close()
                            web_vip_or_not.Abort()

                        End If
                    End If

                End If
222:
                brojac_puta = 1
            End If
            If VIPkorisnik = "NE" Then
            End If
            Err.Number = 0

            Call Pocetne_postavke()

            Dim kanali As Integer
            ' The channel limit applies whatever the VIP flag says. With 4 channels, kanali > 3
            ' holds, so the message is shown and the command exits before the dialog, the counter
            ' increment and the final SetFocus. With 3 channels it proceeds.
            kanali = provjera_kanala()
            If kanali > 3 Then
                MsgBox("U Online verziji nije moguće koristiti naredbu ukoliko postoji više od 3 kanala na crtežu, potrebno je kupiti Online Premium ili Professional verziju!", 0, "ESScad - Upozorenje")
                Exit Sub
            End If


            Err.Number = 0

            Dim forma_ESScad As Form_iskop1
            forma_ESScad = New Form_iskop1
            ' The dialog is modal, so the code below runs only after it closes.
            Application.ShowModalDialog(forma_ESScad)

            ' iskop runs only if preskoci_naredbu is 0 once the dialog has closed. Any other value
            ' skips it, but the channel check and the counter increment still run.
            If preskoci_naredbu = 0 Then
                Call iskop()
            End If

            ' This call is explicitly qualified with Module2, just as in ESSrekonekt.
            Call Module2.provjera_kanala_ESS()

            brojac_puta = brojac_puta + 1

        End If
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub

End Class
