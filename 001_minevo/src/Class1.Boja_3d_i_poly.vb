Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports Bricscad.Runtime
Imports Bricscad.Windows
Imports System.Windows.Forms
Imports Teigha.Geometry
Imports psoft.Utility

Imports System.Data.Sql
Imports System.Data.SqlClient



Imports System

Imports Newtonsoft.Json


Partial Public Class Class1


    ''' <summary>
    ''' Calls Pocetne_postavke and then mjenjaj_boju_kanala, but first runs the periodic check below
    ''' when the counter calls for it. While mypalleteWD is hidden, the only thing that runs is the
    ''' SetFocus at the end.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSboja")> _
    Public Shared Sub ESScadboja()

        If mypalleteWD.Visible = True Then

            ' With On Error Resume Next, a failing statement sets Err and execution simply
            ' continues. Failures are therefore seen only by testing Err.Number after a call, and
            ' any error from PROVJERI_POSTAVKE_ESSCAD is ignored.
            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' ESSboja, ESSPOLY, ESSBRISIPOLY and ESSopkan all share brojac_puta. The check runs
            ' when it is 0 or has reached 35; the label resets it to 1 and the end of the command
            ' adds 1. Trace: run 1 sees 0, checks and leaves 2; run k sees k and skips; run 35
            ' sees 35 and checks again, so checks repeat every 34 counted runs. An Exit Sub inside
            ' the check leaves the counter as it was, so the next command checks again.
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                Err.Number = 0

                Dim usbinfo As String
                ' When USBinformacija returns exactly the fixed string compared here, both VIP
                ' flags become "DA". Every server and network step below is then skipped by
                ' jumping to the label.
                usbinfo = USB_Serial2.USBinformacija("USB_KEY_SERIALS")
                If usbinfo = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo nastavi_dalje
                Else

                End If


                ' Err is cleared before each stage so that an earlier error is not mistaken for a
                ' failure of the next call. When POM_SERVER is 1, an error from prov_lic or a
                ' result equal to "XXX" falls through to the online steps. Any other result sets
                ' VIPkorisnik to "DA" and skips them.
                Err.Number = 0
                If POM_SERVER = 1 Then
                    Dim sAddReturn As String
                    sAddReturn = prov_lic()
                    If Err.Number <> 0 Then
                        Err.Number = 0
                    Else
                        If sAddReturn = "XXX" Then
                        Else

                            VIPkorisnik = "DA"
                            Err.Number = 0
                            GoTo nastavi_dalje
                        End If
                    End If
                End If

                ' Both requests are only created here. No traffic happens until GetResponse is
                ' called further down, after the COM component has been verified.
                Dim wrGETURL As System.Net.HttpWebRequest
                Dim responseb As System.Net.HttpWebResponse = Nothing
                wrGETURL = DirectCast(System.Net.WebRequest.Create("http://www.vendor.example/notepadA1v18.txt"), System.Net.HttpWebRequest)


                Dim wrGETURL1 As System.Net.HttpWebRequest
                Dim response As System.Net.HttpWebResponse = Nothing
                wrGETURL1 = DirectCast(System.Net.WebRequest.Create("http://www.vendor.example/notepadA.txt"), System.Net.HttpWebRequest)


                Err.Number = 0
                ' The COM class is created by ProgID and its property is read through late
                ' binding. If the class is not registered or racunanje_proba cannot be read, Err
                ' is set and the command stops with a message before any network request is made.
                Dim AcadApplicationnn As Object = CreateObject("ESSdllv20.klasa_racunanje1", "")

                Dim rac_proba As String
                rac_proba = AcadApplicationnn.racunanje_proba
                If Err.Number <> 0 Then

                    MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                    Err.Number = 0
                    Exit Sub
                Else
                    Err.Number = 0
                End If


                ' GetResponse throws on connection failures and on HTTP error statuses. Here
                ' either case shows a warning and ends the command. On success the response is
                ' closed and the request aborted so the connection is released.
                response = DirectCast(wrGETURL1.GetResponse(), System.Net.HttpWebResponse)
                If Err.Number <> 0 Then
                    MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                    Err.Number = 0

                    Exit Sub

                End If
                response.Close()
                wrGETURL1.Abort()

                Err.Number = 0
                ' The test is the reverse of the one above: a successful response on this address
                ' is what stops the command with a warning. The check continues only when this
                ' request fails, for example when the server has no such file.
                responseb = DirectCast(wrGETURL.GetResponse(), System.Net.HttpWebResponse)
                If Err.Number = 0 Then
                    MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
                    Err.Number = 0

                    Exit Sub

                End If
                responseb.Close()
                wrGETURL.Abort()


                Err.Number = 0
                ' The per-user lookup runs only while VIPkorisnik is still empty. Once any path
                ' has set it to "DA" or "NE", it keeps that value through later periodic checks
                ' and is not queried again.
                If VIPkorisnik = "" Then
                    Err.Number = 0
                    Dim sAddReturn As String
                    Dim AcadApplications As Object = CreateObject("ESSdllv20.klasa_racunanje1", "")
                    ' racunanje_bc1 supplies the string that becomes the file name in the per-user
                    ' address. If reading it fails, the command exits without setting VIPkorisnik,
                    ' so the lookup is retried on the next check.
                    sAddReturn = AcadApplications.racunanje_bc1

                    Dim bbhdd3u3 As String = sAddReturn

                    If Err.Number <> 0 Then
                        Exit Sub
                    Else
                        Dim wrGETURL3 As System.Net.HttpWebRequest
                        Dim response1 As System.Net.HttpWebResponse = Nothing
                        wrGETURL3 = DirectCast(System.Net.WebRequest.Create("http://www.vendor.example/korisnik_ESScad/" & bbhdd3u3 & ".txt"), System.Net.HttpWebRequest)

                        ' This single GET decides the flag: any error, including a missing file,
                        ' gives "NE", and a successful response gives "DA".
                        response1 = DirectCast(wrGETURL3.GetResponse(), System.Net.HttpWebResponse)
                        If Err.Number <> 0 Then
                            VIPkorisnik = "NE"
                        Else
                            VIPkorisnik = "DA"
                        End If
                        response1.Close()

                        wrGETURL3.Abort()
                    End If

                End If

' Every path that completes the check lands here and restarts the counter at 1, including the
' early jumps from the USB and server steps.
nastavi_dalje:
                brojac_puta = 1
            End If

            If VIPkorisnik = "NE" Then

            End If

            Err.Number = 0
            ' Pocetne_postavke always runs before mjenjaj_boju_kanala. An error raised inside
            ' either one comes back here and execution just continues with the next statement.
            Call Pocetne_postavke()

            Err.Number = 0
            Call mjenjaj_boju_kanala()
            ' The counter only moves inside the visible-palette branch. Calls made while the
            ' palette is hidden do not bring the next periodic check closer.
            brojac_puta = brojac_puta + 1
        End If
        ' Focus is handed back to the main application window on every call, whether or not the
        ' palette branch ran.
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub


    ''' <summary>
    ''' Skips the periodic check and never touches brojac_puta. It only refreshes settings and calls
    ''' konvertiraj_u_3d, and both calls run under Resume Next.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESS3d")> _
    Public Shared Sub ESScad3d()

        If mypalleteWD.Visible = True Then


            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()
            Call konvertiraj_u_3d()
        End If
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub


    ''' <summary>
    ''' Uses the same gate, periodic check and counter handling as ESSboja, but its action is
    ''' CRTAJ_POLY alone, without Pocetne_postavke beforehand.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSPOLY")> _
    Public Shared Sub ESScadPOLY()
        If mypalleteWD.Visible = True Then

            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' The counter is shared with the other commands, so a check triggered here restarts
            ' the 34-run cycle for all of them.
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                Err.Number = 0

                Dim usbinfo As String
                usbinfo = USB_Serial2.USBinformacija("USB_KEY_SERIALS")
                If usbinfo = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo nastavi_dalje
                Else

                End If


                Err.Number = 0
                If POM_SERVER = 1 Then
                    Dim sAddReturn As String
                    sAddReturn = prov_lic()
                    If Err.Number <> 0 Then
                        Err.Number = 0
                    Else
                        If sAddReturn = "XXX" Then
                        Else

                            VIPkorisnik = "DA"
                            Err.Number = 0
                            GoTo nastavi_dalje
                        End If
                    End If
                End If

                Dim wrGETURL As System.Net.HttpWebRequest
                Dim responseb As System.Net.HttpWebResponse = Nothing
                ' The check uses the same two addresses and the same reversed test as ESSboja, so
                ' a given server state yields the same outcome from any of these commands.
                wrGETURL = DirectCast(System.Net.WebRequest.Create("http://www.vendor.example/notepadA1v18.txt"), System.Net.HttpWebRequest)


                Dim wrGETURL1 As System.Net.HttpWebRequest
                Dim response As System.Net.HttpWebResponse = Nothing
                wrGETURL1 = DirectCast(System.Net.WebRequest.Create("http://www.vendor.example/notepadA.txt"), System.Net.HttpWebRequest)


                Err.Number = 0
                Dim AcadApplicationnn As Object = CreateObject("ESSdllv20.klasa_racunanje1", "")

                Dim rac_proba As String
                rac_proba = AcadApplicationnn.racunanje_proba
                If Err.Number <> 0 Then

                    MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                    Err.Number = 0
                    Exit Sub
                Else
                    Err.Number = 0
                End If


                response = DirectCast(wrGETURL1.GetResponse(), System.Net.HttpWebResponse)
                If Err.Number <> 0 Then
                    MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                    Err.Number = 0

                    Exit Sub

                End If
                response.Close()
                wrGETURL1.Abort()

                Err.Number = 0
                ' As in ESSboja, reaching this address successfully ends the command before
                ' CRTAJ_POLY runs, and the counter stays unchanged.
                responseb = DirectCast(wrGETURL.GetResponse(), System.Net.HttpWebResponse)
                If Err.Number = 0 Then
                    MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
                    Err.Number = 0

                    Exit Sub

                End If
                responseb.Close()
                wrGETURL.Abort()


                Err.Number = 0
                If VIPkorisnik = "" Then
                    Err.Number = 0
                    Dim sAddReturn As String
                    Dim AcadApplications As Object = CreateObject("ESSdllv20.klasa_racunanje1", "")
                    sAddReturn = AcadApplications.racunanje_bc1

                    Dim bbhdd3u3 As String = sAddReturn

                    If Err.Number <> 0 Then
                        Exit Sub
                    Else
                        Dim wrGETURL3 As System.Net.HttpWebRequest
                        Dim response1 As System.Net.HttpWebResponse = Nothing
                        wrGETURL3 = DirectCast(System.Net.WebRequest.Create("http://www.vendor.example/korisnik_ESScad/" & bbhdd3u3 & ".txt"), System.Net.HttpWebRequest)

                        response1 = DirectCast(wrGETURL3.GetResponse(), System.Net.HttpWebResponse)
                        If Err.Number <> 0 Then
                            VIPkorisnik = "NE"
                        Else
                            VIPkorisnik = "DA"
                        End If
                        response1.Close()

                        wrGETURL3.Abort()
                    End If

                End If

nastavi_dalje:
                brojac_puta = 1


            End If

            If VIPkorisnik = "NE" Then

            End If


            Err.Number = 0

            Err.Number = 0
            ' CRTAJ_POLY is reached only after the check either completed or was skipped by the
            ' counter. The increment follows it, so an early exit never counts as a run.
            Call CRTAJ_POLY()
            brojac_puta = brojac_puta + 1

        End If
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub

    ''' <summary>
    ''' Follows the same flow as ESSPOLY, with brisi_POLY as the final action.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSBRISIPOLY")> _
    Public Shared Sub ESScadBRISIPOLY()
        If mypalleteWD.Visible = True Then

            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' Any of the shared commands may reach the 35 threshold, so this branch can fire on a
            ' deletion even if the previous check came from another command.
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                Err.Number = 0

                Dim usbinfo As String
                usbinfo = USB_Serial2.USBinformacija("USB_KEY_SERIALS")
                If usbinfo = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo nastavi_dalje
                Else

                End If


                Err.Number = 0
                If POM_SERVER = 1 Then
                    Dim sAddReturn As String
                    sAddReturn = prov_lic()
                    If Err.Number <> 0 Then
                        Err.Number = 0
                    Else
                        If sAddReturn = "XXX" Then
                        Else

                            VIPkorisnik = "DA"
                            Err.Number = 0
                            GoTo nastavi_dalje
                        End If
                    End If
                End If

                Dim wrGETURL As System.Net.HttpWebRequest
                Dim responseb As System.Net.HttpWebResponse = Nothing
                wrGETURL = DirectCast(System.Net.WebRequest.Create("http://www.vendor.example/notepadA1v18.txt"), System.Net.HttpWebRequest)


                Dim wrGETURL1 As System.Net.HttpWebRequest
                Dim response As System.Net.HttpWebResponse = Nothing
                wrGETURL1 = DirectCast(System.Net.WebRequest.Create("http://www.vendor.example/notepadA.txt"), System.Net.HttpWebRequest)


                Err.Number = 0
                Dim AcadApplicationnn As Object = CreateObject("ESSdllv20.klasa_racunanje1", "")

                Dim rac_proba As String
                rac_proba = AcadApplicationnn.racunanje_proba
                If Err.Number <> 0 Then

                    MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                    Err.Number = 0
                    Exit Sub
                Else
                    Err.Number = 0
                End If


                response = DirectCast(wrGETURL1.GetResponse(), System.Net.HttpWebResponse)
                If Err.Number <> 0 Then
                    MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                    Err.Number = 0

                    Exit Sub

                End If
                response.Close()
                wrGETURL1.Abort()

                Err.Number = 0
                responseb = DirectCast(wrGETURL.GetResponse(), System.Net.HttpWebResponse)
                If Err.Number = 0 Then
                    MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
                    Err.Number = 0

                    Exit Sub

                End If
                responseb.Close()
                wrGETURL.Abort()


                Err.Number = 0
                ' The per-user flag is shared state, so a value set here is also what ESSboja and
                ' ESSPOLY see afterwards.
                If VIPkorisnik = "" Then
                    Err.Number = 0
                    Dim sAddReturn As String
                    Dim AcadApplications As Object = CreateObject("ESSdllv20.klasa_racunanje1", "")
                    sAddReturn = AcadApplications.racunanje_bc1

                    Dim bbhdd3u3 As String = sAddReturn

                    If Err.Number <> 0 Then
                        Exit Sub
                    Else
                        Dim wrGETURL3 As System.Net.HttpWebRequest
                        Dim response1 As System.Net.HttpWebResponse = Nothing
                        wrGETURL3 = DirectCast(System.Net.WebRequest.Create("http://www.vendor.example/korisnik_ESScad/" & bbhdd3u3 & ".txt"), System.Net.HttpWebRequest)

                        response1 = DirectCast(wrGETURL3.GetResponse(), System.Net.HttpWebResponse)
                        If Err.Number <> 0 Then
                            VIPkorisnik = "NE"
                        Else
                            VIPkorisnik = "DA"
                        End If
                        response1.Close()

                        wrGETURL3.Abort()
                    End If

                End If

nastavi_dalje:
                brojac_puta = 1


            End If

            If VIPkorisnik = "NE" Then

            End If


            Err.Number = 0

            Err.Number = 0
            ' brisi_POLY runs with Err cleared. Its errors are swallowed by Resume Next, and the
            ' counter is still incremented.
            Call brisi_POLY()
            brojac_puta = brojac_puta + 1

        End If
        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub


    ''' <summary>
    ''' Follows the same check and counter flow as ESSboja, then calls Pocetne_postavke and
    ''' mjenjaj_opis_kanala. It ends with a Regen of the active drawing instead of a SetFocus, and
    ''' it does nothing at all while the palette is hidden.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSopkan")> _
    Public Shared Sub ESScadopkan()

        If mypalleteWD.Visible = True Then

            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                Err.Number = 0

                Dim usbinfo As String
                usbinfo = USB_Serial2.USBinformacija("USB_KEY_SERIALS")
                If usbinfo = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo nastavi_dalje
                Else

                End If


                Err.Number = 0
                If POM_SERVER = 1 Then
                    Dim sAddReturn As String
                    sAddReturn = prov_lic()
                    If Err.Number <> 0 Then
                        Err.Number = 0
                    Else
                        If sAddReturn = "XXX" Then
                        Else

                            VIPkorisnik = "DA"
                            Err.Number = 0
                            GoTo nastavi_dalje
                        End If
                    End If
                End If

                Dim wrGETURL As System.Net.HttpWebRequest
                Dim responseb As System.Net.HttpWebResponse = Nothing
                wrGETURL = DirectCast(System.Net.WebRequest.Create("http://www.vendor.example/notepadA1v18.txt"), System.Net.HttpWebRequest)


                Dim wrGETURL1 As System.Net.HttpWebRequest
                Dim response As System.Net.HttpWebResponse = Nothing
                wrGETURL1 = DirectCast(System.Net.WebRequest.Create("http://www.vendor.example/notepadA.txt"), System.Net.HttpWebRequest)


                Err.Number = 0
                Dim AcadApplicationnn As Object = CreateObject("ESSdllv20.klasa_racunanje1", "")

                Dim rac_proba As String
                rac_proba = AcadApplicationnn.racunanje_proba
                If Err.Number <> 0 Then

                    MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                    Err.Number = 0
                    Exit Sub
                Else
                    Err.Number = 0
                End If


                response = DirectCast(wrGETURL1.GetResponse(), System.Net.HttpWebResponse)
                If Err.Number <> 0 Then
                    MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                    Err.Number = 0

                    Exit Sub

                End If
                response.Close()
                wrGETURL1.Abort()

                Err.Number = 0
                responseb = DirectCast(wrGETURL.GetResponse(), System.Net.HttpWebResponse)
                If Err.Number = 0 Then
                    MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
                    Err.Number = 0

                    Exit Sub

                End If
                responseb.Close()
                wrGETURL.Abort()


                Err.Number = 0
                If VIPkorisnik = "" Then
                    Err.Number = 0
                    Dim sAddReturn As String
                    Dim AcadApplications As Object = CreateObject("ESSdllv20.klasa_racunanje1", "")
                    sAddReturn = AcadApplications.racunanje_bc1

                    Dim bbhdd3u3 As String = sAddReturn

                    If Err.Number <> 0 Then
                        Exit Sub
                    Else
                        Dim wrGETURL3 As System.Net.HttpWebRequest
                        Dim response1 As System.Net.HttpWebResponse = Nothing
                        wrGETURL3 = DirectCast(System.Net.WebRequest.Create("http://www.vendor.example/korisnik_ESScad/" & bbhdd3u3 & ".txt"), System.Net.HttpWebRequest)

                        response1 = DirectCast(wrGETURL3.GetResponse(), System.Net.HttpWebResponse)
                        If Err.Number <> 0 Then
                            VIPkorisnik = "NE"
                        Else
                            VIPkorisnik = "DA"
                        End If
                        response1.Close()

                        wrGETURL3.Abort()
                    End If

                End If

nastavi_dalje:
                brojac_puta = 1
            End If

            If VIPkorisnik = "NE" Then

            End If

            Err.Number = 0
            Call Pocetne_postavke()

            Err.Number = 0


            ' mjenjaj_opis_kanala runs after Pocetne_postavke, in the same order that ESSboja uses
            ' for its own action.
            Call mjenjaj_opis_kanala()

            brojac_puta = brojac_puta + 1
            ' Regen regenerates the active document's display after mjenjaj_opis_kanala. It sits
            ' inside the visible-palette branch, so a hidden palette means no regeneration.
            Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.Regen()
        End If
    End Sub


    ''' <summary>
    ''' Writes "DA" to the Provjerakanalada value in the Provjera section of the per-user VB
    ''' settings store. It needs no visible palette and no check. Its partner command below writes
    ''' "NE" to the same value, so whichever of the two ran last decides what is stored.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSprovjerakanalada")> _
    Public Shared Sub ESScadprovjerakanalada()


        ' Resume Next makes a failed settings write silent, so the command gives no feedback
        ' either way.
        On Error Resume Next

        SaveSetting("ESScad", "Provjera", "Provjerakanalada", "DA")

    End Sub

    ''' <summary>
    ''' Writes "NE" to the same application, section and key as ESSprovjerakanalada, overwriting any
    ''' earlier "DA".
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSprovjerakanalane")> _
    Public Shared Sub ESScadprovjerakanalane()


        On Error Resume Next

        SaveSetting("ESScad", "Provjera", "Provjerakanalada", "NE")


    End Sub


    ''' <summary>
    ''' Has no periodic check and leaves brojac_puta unchanged. After refreshing settings, it opens
    ''' the FIX form as a modal dialog while the palette is visible and does not restore focus
    ''' afterwards.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSfixkanal")> _
    Public Shared Sub ESScadfixkanal()

        If mypalleteWD.Visible = True Then

            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()


            On Error Resume Next

            ' A fresh FIX instance is created on every run. ShowModalDialog blocks the command
            ' until the dialog is closed.
            Dim o As FIX = New FIX
            Bricscad.ApplicationServices.Application.ShowModalDialog(o)

        End If

    End Sub


End Class
