Imports System
Imports System.Math
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports ESS
Imports Teigha.Geometry
Imports Teigha.GraphicsInterface
Imports Teigha.Colors
Imports Teigha.BoundaryRepresentation
Imports Bricscad.Windows
Imports Bricscad.EditorInput
Imports Teigha.Interop
Imports System.Net
Imports Newtonsoft.Json
Imports System.IO
Imports System.IO.MemoryMappedFiles

Partial Public Class Class1

    ' GEOMODUL
    <CommandMethod("ESSgeowms")> Public Shared Sub ESScadgeowms()
        ' Every command in this file runs the same gate and then does its own drawing action: show
        ' the WMS form, hide the 3D terrain, show it again, or delete it. Each runs only while the
        ' palette mypalleteWD is visible. The gate is re-evaluated only when the shared counter
        ' brojac_puta_GEOMODUL is 0 or at least 15. Otherwise the cached value of
        ' VIPkorisnik_GEOMODUL from an earlier call decides whether the action runs. A full check
        ' tries, in order, a local device match, the optional prov_lic_geomodul lookup, then a
        ' chain of HTTP checks. The counter, VIPkorisnik_GEOMODUL and VIPkorisnik are shared by
        ' all four commands, so using one command counts toward the recheck for the others.
        If mypalleteWD.Visible = True Then

            ' From here on, runtime errors never throw. Each failure test reads Err.Number, so it
            ' is reset to 0 before every call whose outcome matters; otherwise a stale error from
            ' an earlier step would be misread as a failure of the current one.
            On Error Resume Next


            ' Runs on every invocation, even when the gate below is skipped. Any error it raises
            ' is swallowed and cleared at the next reset.
            PROVJERI_POSTAVKE_ELNEVO()

            On Error Resume Next

            ' Worked trace: the first call enters with 0, runs the check, sets the counter to 1,
            ' and the action raises it to 2. Calls entering with 2 through 14 skip the check. The
            ' call that enters with 15 checks again and resets to 1. So a full check happens about
            ' once every 14 successful actions.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then


                Err.Number = 0


                ' The returned value is compared with a fixed literal. A match grants the module
                ' and the general VIPkorisnik flag together, and skips every network step.
                Dim sGetHost__GEOMODUL As String = USB_Serial2.USBinformacija("USB_SERIALS_PLACEHOLDER")

                If sGetHost__GEOMODUL = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"

                    Err.Number = 0

                Else

                    Err.Number = 0

                    ' Only when POM_SERVER is 1 is the separate prov_lic_geomodul lookup tried
                    ' first. Any other value goes straight to the online checks at the label
                    ' below.
                    If POM_SERVER = 1 Then
                        Dim VIPkorisnik_GEOMODULS As String = prov_lic_geomodul()


                        ' An error from prov_lic_geomodul is not fatal. It is cleared and control
                        ' falls back to the online path instead of denying access.
                        If Err.Number <> 0 Then
                            Err.Number = 0
                            GoTo preskoci_vipkor_GEOMODUL
                        End If

                        ' The literal "XXX" is the one return value treated as "not granted here".
                        ' Any other string, including an empty one, grants the module and jumps
                        ' past the online checks.
                        If VIPkorisnik_GEOMODULS = "XXX" Then
                            GoTo preskoci_vipkor_GEOMODUL
                        Else

                            VIPkorisnik_GEOMODUL = "DA"
                            Err.Number = 0
                            GoTo Dalje_nastavi_GEOMODUL
                        End If
                    End If

' Reached by falling through when POM_SERVER is not 1, or by the two GoTo jumps above when the
' lookup fails or returns "XXX".
preskoci_vipkor_GEOMODUL:

                    Dim req7 As HttpWebRequest, req_test7 As HttpWebRequest
                    Dim resp7 As HttpWebResponse = Nothing, resp_test7 As HttpWebResponse = Nothing
                    ' Both requests are only built here. Nothing is sent until GetResponse is
                    ' called below, so the order of the checks follows the GetResponse calls, not
                    ' these lines.
                    req_test7 = DirectCast(WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt"), HttpWebRequest)
                    req7 = DirectCast(WebRequest.Create("http://www.licence-server.example/notepadA.txt"), HttpWebRequest)
                    Dim text_GEOMODUL As String
                    Err.Number = 0
                    ' Late-bound COM creation. If the class is not registered, or racunanje_proba
                    ' fails, Err is set and the user gets the incomplete-installation message and
                    ' the command ends.
                    Dim myclassnew_GEOMODUL2 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                    text_GEOMODUL = myclassnew_GEOMODUL2.racunanje_proba()

                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", MsgBoxStyle.OkOnly, "ElneVo")
                        Err.Number = 0
                        GoTo Izadji_ELNEVO_GEOMODUL
                    End If

                    Err.Number = 0
                    ' GetResponse raises a WebException for unreachable hosts and for HTTP error
                    ' statuses alike. A missing file on the server is therefore reported the same
                    ' way as having no internet connection, and the command ends.
                    resp7 = DirectCast(req7.GetResponse(), HttpWebResponse)
                    If Err.Number <> 0 Then
                        MsgBox("ElneVo Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        GoTo Izadji_ELNEVO_GEOMODUL
                    End If
                    resp7.Close()
                    req7.Abort()

                    Err.Number = 0
                    ' The logic is inverted here: a successful response for this file means the
                    ' running version has been withdrawn. The user is told to download a new one
                    ' and the command ends. A failure is the normal outcome and lets execution
                    ' continue.
                    resp_test7 = DirectCast(req_test7.GetResponse(), HttpWebResponse)
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ElneVo-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        GoTo Izadji_ELNEVO_GEOMODUL
                    End If
                    resp_test7.Close()
                    req_test7.Abort()

                    Err.Number = 0

                    ' The per-user lookup runs only when no earlier check has settled the flag. A
                    ' "DA" or "NE" left from a previous check in the same session is kept as it
                    ' is.
                    If VIPkorisnik_GEOMODUL = "" Then
                        Err.Number = 0
                        Dim req As HttpWebRequest, req_test As HttpWebRequest
                        Dim resp As HttpWebResponse = Nothing, resp_test As HttpWebResponse = Nothing
                        Dim text_GEOMODUL2 As String

                        Dim myclassnew__GEOMODUL As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                        ' racunanje_bc1 supplies the name of the per-user file requested below, so
                        ' the server decides access by whether that file exists.
                        text_GEOMODUL2 = myclassnew__GEOMODUL.racunanje_bc1()

                        Dim imeizlaznog_GEOMODUL As String = text_GEOMODUL2

                        ' Leaving here skips the counter reset at Dalje_nastavi_GEOMODUL. The
                        ' counter keeps its old value, so the next invocation repeats the whole
                        ' check.
                        If Err.Number <> 0 Then
                            Exit Sub
                        End If
                        req_test = DirectCast(WebRequest.Create("http://www.licence-server.example/korisnik_GEOMODUL/" + imeizlaznog_GEOMODUL + ".txt"), HttpWebRequest)

                        resp = Nothing
                        ' Any error grants "NE": a missing file, a server error or a lost
                        ' connection. Only a successful response grants "DA".
                        resp_test = DirectCast(req_test.GetResponse(), HttpWebResponse)
                        If Err.Number = 0 Then
                            VIPkorisnik_GEOMODUL = "DA"
                        Else
                            VIPkorisnik_GEOMODUL = "NE"
                        End If
                        resp_test.Close()
                        req_test.Abort()

                    End If
                End If

Dalje_nastavi_GEOMODUL:
                ' Every path that reaches this label has finished a check. Resetting to 1 starts a
                ' new window of calls that skip it.
                brojac_puta_GEOMODUL = 1

            End If


            ' Right after a denial the counter is 1 and this exit skips the increment, so later
            ' calls neither recheck nor run. The cached "NE" stays in place for the rest of the
            ' session.
            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
                Exit Sub
            End If

            ' The setup step runs after the gate passes and before the form is built, so a denied
            ' user never reaches it.
            Pocetne_postavke()

            Err.Number = 0
            Dim DTM_obj__ As New Form_wms
            ' ShowModalDialog blocks until the form closes. The counter is raised only after that,
            ' and only for calls that got this far.
            Application.ShowModalDialog(DTM_obj__)
            brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
        End If

' Exit target for the installation, connection and withdrawn-version failures. The counter is left
' untouched, so the next call checks again.
Izadji_ELNEVO_GEOMODUL:

    End Sub

    'GEOMODUL
    <CommandMethod("ESSsakrijdtm")> Public Shared Sub ESSsakrijdtm()
        ' Same gate as ESScadgeowms, line for line. Changes to the licensing order or messages
        ' must be repeated in all four commands to keep them consistent.
        If mypalleteWD.Visible = True Then

            On Error Resume Next


            PROVJERI_POSTAVKE_ELNEVO()

            On Error Resume Next

            ' The counter tested here is shared, so uses of ESScadgeowms, ESSprikazidtm and
            ' ESSobrisidtm also move this command toward its recheck.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then

                Err.Number = 0


                Dim sGetHost__GEOMODUL As String = USB_Serial2.USBinformacija("USB_SERIALS_PLACEHOLDER")

                If sGetHost__GEOMODUL = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"

                    Err.Number = 0

                Else

                    Err.Number = 0

                    ' The same POM_SERVER branch as in ESScadgeowms. A non-"XXX" result grants
                    ' access without any HTTP request.
                    If POM_SERVER = 1 Then
                        Dim VIPkorisnik_GEOMODULS As String = prov_lic_geomodul()

                        If Err.Number <> 0 Then
                            Err.Number = 0
                            GoTo preskoci_vipkor_GEOMODUL
                        End If

                        If VIPkorisnik_GEOMODULS = "XXX" Then
                            GoTo preskoci_vipkor_GEOMODUL
                        Else

                            VIPkorisnik_GEOMODUL = "DA"
                            Err.Number = 0
                            GoTo Dalje_nastavi_GEOMODUL
                        End If
                    End If

preskoci_vipkor_GEOMODUL:

                    Dim req7 As HttpWebRequest, req_test7 As HttpWebRequest
                    Dim resp7 As HttpWebResponse = Nothing, resp_test7 As HttpWebResponse = Nothing
                    req_test7 = DirectCast(WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt"), HttpWebRequest)
                    req7 = DirectCast(WebRequest.Create("http://www.licence-server.example/notepadA.txt"), HttpWebRequest)
                    Dim text_GEOMODUL As String
                    Err.Number = 0
                    Dim myclassnew_GEOMODUL2 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                    text_GEOMODUL = myclassnew_GEOMODUL2.racunanje_proba()

                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", MsgBoxStyle.OkOnly, "ElneVo")
                        Err.Number = 0
                        GoTo Izadji_ELNEVO_GEOMODUL
                    End If

                    Err.Number = 0
                    ' Same connectivity test as in ESScadgeowms. Any failure shows the connection
                    ' message and ends the command without changing the counter.
                    resp7 = DirectCast(req7.GetResponse(), HttpWebResponse)
                    If Err.Number <> 0 Then
                        MsgBox("ElneVo Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        GoTo Izadji_ELNEVO_GEOMODUL
                    End If
                    resp7.Close()
                    req7.Abort()

                    Err.Number = 0
                    ' A successful fetch means the version is withdrawn, and the command ends
                    ' here.
                    resp_test7 = DirectCast(req_test7.GetResponse(), HttpWebResponse)
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ElneVo-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        GoTo Izadji_ELNEVO_GEOMODUL
                    End If
                    resp_test7.Close()
                    req_test7.Abort()

                    Err.Number = 0

                    ' Skipped whenever an earlier check has already stored "DA" or "NE".
                    If VIPkorisnik_GEOMODUL = "" Then
                        Err.Number = 0
                        Dim req As HttpWebRequest, req_test As HttpWebRequest
                        Dim resp As HttpWebResponse = Nothing, resp_test As HttpWebResponse = Nothing
                        Dim text_GEOMODUL2 As String

                        Dim myclassnew__GEOMODUL As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                        text_GEOMODUL2 = myclassnew__GEOMODUL.racunanje_bc1()

                        Dim imeizlaznog_GEOMODUL As String = text_GEOMODUL2

                        If Err.Number <> 0 Then
                            Exit Sub
                        End If
                        req_test = DirectCast(WebRequest.Create("http://www.licence-server.example/korisnik_GEOMODUL/" + imeizlaznog_GEOMODUL + ".txt"), HttpWebRequest)

                        resp = Nothing
                        resp_test = DirectCast(req_test.GetResponse(), HttpWebResponse)
                        If Err.Number = 0 Then
                            VIPkorisnik_GEOMODUL = "DA"
                        Else
                            VIPkorisnik_GEOMODUL = "NE"
                        End If
                        resp_test.Close()
                        req_test.Abort()

                    End If
                End If

' All checks that completed converge here before the access test.
Dalje_nastavi_GEOMODUL:
                brojac_puta_GEOMODUL = 1


            End If

            ' A cached denial blocks hiding as well as the other actions, because all commands
            ' read the same flag.
            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
                Exit Sub
            End If

            Err.Number = 0
            ' Unlike the WMS and delete commands, Pocetne_postavke is not called before this
            ' action. The hide step runs directly after the gate.
            Class_tri.sakrij_3d_teren()
            ' Counts toward the shared recheck threshold only when the action was reached.
            brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
        End If

' Exit target shared by the installation, connection and version failures of this command.
Izadji_ELNEVO_GEOMODUL:

    End Sub

    ' GEOMODUL
    <CommandMethod("ESSprikazidtm")> Public Shared Sub ESSprikazidtm()



        ' The same gate again, guarding the command that shows the 3D terrain.
        If mypalleteWD.Visible = True Then

            On Error Resume Next


            ' Runs on each call before the counter test, as in the other commands.
            PROVJERI_POSTAVKE_ELNEVO()

            On Error Resume Next

            ' A counter value left by any of the four commands decides whether this call rechecks.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then


                Err.Number = 0


                Dim sGetHost__GEOMODUL As String = USB_Serial2.USBinformacija("USB_SERIALS_PLACEHOLDER")

                If sGetHost__GEOMODUL = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"

                    Err.Number = 0

                Else

                    Err.Number = 0

                    ' The lookup fallback behaves as above: an error or "XXX" leads to the online
                    ' checks, and any other value grants the module.
                    If POM_SERVER = 1 Then
                        Dim VIPkorisnik_GEOMODULS As String = prov_lic_geomodul()


                        If Err.Number <> 0 Then
                            Err.Number = 0
                            GoTo preskoci_vipkor_GEOMODUL
                        End If

                        If VIPkorisnik_GEOMODULS = "XXX" Then
                            GoTo preskoci_vipkor_GEOMODUL
                        Else

                            VIPkorisnik_GEOMODUL = "DA"
                            Err.Number = 0
                            GoTo Dalje_nastavi_GEOMODUL
                        End If
                    End If

preskoci_vipkor_GEOMODUL:

                    Dim req7 As HttpWebRequest, req_test7 As HttpWebRequest
                    Dim resp7 As HttpWebResponse = Nothing, resp_test7 As HttpWebResponse = Nothing
                    req_test7 = DirectCast(WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt"), HttpWebRequest)
                    req7 = DirectCast(WebRequest.Create("http://www.licence-server.example/notepadA.txt"), HttpWebRequest)
                    Dim text_GEOMODUL As String
                    Err.Number = 0
                    Dim myclassnew_GEOMODUL2 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                    text_GEOMODUL = myclassnew_GEOMODUL2.racunanje_proba()

                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", MsgBoxStyle.OkOnly, "ElneVo")
                        Err.Number = 0
                        GoTo Izadji_ELNEVO_GEOMODUL
                    End If

                    Err.Number = 0
                    ' Under On Error Resume Next a failed GetResponse leaves resp7 unset and only
                    ' sets Err, which the next line checks.
                    resp7 = DirectCast(req7.GetResponse(), HttpWebResponse)
                    If Err.Number <> 0 Then
                        MsgBox("ElneVo Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        GoTo Izadji_ELNEVO_GEOMODUL
                    End If
                    resp7.Close()
                    req7.Abort()

                    Err.Number = 0
                    ' The reversed test again: only when this file cannot be fetched is the
                    ' version still accepted.
                    resp_test7 = DirectCast(req_test7.GetResponse(), HttpWebResponse)
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ElneVo-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        GoTo Izadji_ELNEVO_GEOMODUL
                    End If
                    resp_test7.Close()
                    req_test7.Abort()

                    Err.Number = 0

                    ' The online per-user lookup runs only while the flag is still empty.
                    If VIPkorisnik_GEOMODUL = "" Then
                        Err.Number = 0
                        Dim req As HttpWebRequest, req_test As HttpWebRequest
                        Dim resp As HttpWebResponse = Nothing, resp_test As HttpWebResponse = Nothing
                        Dim text_GEOMODUL2 As String

                        Dim myclassnew__GEOMODUL As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                        text_GEOMODUL2 = myclassnew__GEOMODUL.racunanje_bc1()

                        Dim imeizlaznog_GEOMODUL As String = text_GEOMODUL2

                        If Err.Number <> 0 Then
                            Exit Sub
                        End If
                        req_test = DirectCast(WebRequest.Create("http://www.licence-server.example/korisnik_GEOMODUL/" + imeizlaznog_GEOMODUL + ".txt"), HttpWebRequest)

                        resp = Nothing
                        ' The outcome is written straight into the shared flag, so every later
                        ' command call in the session sees this result.
                        resp_test = DirectCast(req_test.GetResponse(), HttpWebResponse)
                        If Err.Number = 0 Then
                            VIPkorisnik_GEOMODUL = "DA"
                        Else
                            VIPkorisnik_GEOMODUL = "NE"
                        End If
                        resp_test.Close()
                        req_test.Abort()

                    End If
                End If

' The counter is set to 1 whether the outcome was "DA" or "NE".
Dalje_nastavi_GEOMODUL:
                brojac_puta_GEOMODUL = 1

            End If

            ' After a "NE" the counter is not increased, so the denial stays cached.
            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
                Exit Sub
            End If

            Err.Number = 0
            ' Called without Pocetne_postavke, the same as the hide command.
            Class_tri.PRIKAZI_3d_teren()
            ' Marks one more successful use toward the threshold of 15.
            brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
        End If

' Reached only on the install, connectivity or version-withdrawn failures.
Izadji_ELNEVO_GEOMODUL:

    End Sub

    ' GEOMODUL
    <CommandMethod("ESSobrisidtm")> Public Shared Sub ESSobrisidtm()

        ' The same gate guards the delete command. Its exit label is spelled
        ' Izadji_ESSSCAD_GEOMODULL instead of Izadji_ELNEVO_GEOMODUL, so each GoTo in this method
        ' must use that spelling.
        If mypalleteWD.Visible = True Then

            On Error Resume Next


            PROVJERI_POSTAVKE_ELNEVO()

            On Error Resume Next

            ' The threshold test is identical to the other commands and uses the same shared
            ' counter.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then


                Err.Number = 0


                Dim sGetHost__GEOMODUL As String = USB_Serial2.USBinformacija("USB_SERIALS_PLACEHOLDER")

                If sGetHost__GEOMODUL = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"

                    Err.Number = 0

                Else

                    Err.Number = 0

                    ' POM_SERVER selects the lookup path exactly as in the other three commands.
                    If POM_SERVER = 1 Then
                        Dim VIPkorisnik_GEOMODULS As String = prov_lic_geomodul()

                        If Err.Number <> 0 Then
                            Err.Number = 0
                            GoTo preskoci_vipkor_GEOMODUL
                        End If

                        If VIPkorisnik_GEOMODULS = "XXX" Then
                            GoTo preskoci_vipkor_GEOMODUL
                        Else

                            VIPkorisnik_GEOMODUL = "DA"
                            Err.Number = 0
                            GoTo Dalje_nastavi_GEOMODUL
                        End If
                    End If

preskoci_vipkor_GEOMODUL:

                    Dim req7 As HttpWebRequest, req_test7 As HttpWebRequest
                    Dim resp7 As HttpWebResponse = Nothing, resp_test7 As HttpWebResponse = Nothing
                    req_test7 = DirectCast(WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt"), HttpWebRequest)
                    req7 = DirectCast(WebRequest.Create("http://www.licence-server.example/notepadA.txt"), HttpWebRequest)
                    Dim text_GEOMODUL As String
                    Err.Number = 0
                    Dim myclassnew_GEOMODUL2 As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                    text_GEOMODUL = myclassnew_GEOMODUL2.racunanje_proba()

                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", MsgBoxStyle.OkOnly, "ElneVo")
                        Err.Number = 0
                        ' Jumps to this method's own exit label, which ends the command without
                        ' touching the counter.
                        GoTo Izadji_ESSSCAD_GEOMODULL
                    End If

                    Err.Number = 0
                    resp7 = DirectCast(req7.GetResponse(), HttpWebResponse)
                    If Err.Number <> 0 Then
                        MsgBox("ElneVo Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        GoTo Izadji_ESSSCAD_GEOMODULL
                    End If
                    resp7.Close()
                    req7.Abort()

                    Err.Number = 0
                    resp_test7 = DirectCast(req_test7.GetResponse(), HttpWebResponse)
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ElneVo-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        GoTo Izadji_ESSSCAD_GEOMODULL
                    End If
                    resp_test7.Close()
                    req_test7.Abort()

                    Err.Number = 0

                    ' The per-user file lookup only runs when the flag is still empty after the
                    ' earlier steps.
                    If VIPkorisnik_GEOMODUL = "" Then
                        Err.Number = 0
                        Dim req As HttpWebRequest, req_test As HttpWebRequest
                        Dim resp As HttpWebResponse = Nothing, resp_test As HttpWebResponse = Nothing
                        Dim text_GEOMODUL2 As String

                        Dim myclassnew__GEOMODUL As Object = CreateObject("ESSdllv20.klasa_racunanje1")
                        text_GEOMODUL2 = myclassnew__GEOMODUL.racunanje_bc1()

                        Dim imeizlaznog_GEOMODUL As String = text_GEOMODUL2

                        If Err.Number <> 0 Then
                            Exit Sub
                        End If
                        req_test = DirectCast(WebRequest.Create("http://www.licence-server.example/korisnik_GEOMODUL/" + imeizlaznog_GEOMODUL + ".txt"), HttpWebRequest)

                        resp = Nothing
                        ' Success sets "DA" and any raised error sets "NE", as in the other
                        ' commands.
                        resp_test = DirectCast(req_test.GetResponse(), HttpWebResponse)
                        If Err.Number = 0 Then
                            VIPkorisnik_GEOMODUL = "DA"
                        Else
                            VIPkorisnik_GEOMODUL = "NE"
                        End If
                        resp_test.Close()
                        req_test.Abort()

                    End If
                End If

' Each completed check resets the counter to 1 here.
Dalje_nastavi_GEOMODUL:
                brojac_puta_GEOMODUL = 1


            End If


            ' A denial exits before Pocetne_postavke and before anything is deleted.
            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
                Exit Sub
            End If

            ' Setup runs before the delete, as it does before the WMS form.
            Pocetne_postavke()

            Err.Number = 0
            ' Errors from the delete are swallowed, and execution continues to the ESS_3D_TEREN
            ' test either way.
            Class_tri.obrisi_3d_teren()

            ' The shared ESS_3D_TEREN value is read after the delete call. Only a value of 1 opens
            ' the progress form. Any other value counts the use instead, so the counter does not
            ' grow on the branch that shows the form.
            If ESS_3D_TEREN = 1 Then
                Dim DTM_obj__ As New Form_Progress
                ' ShowModelessDialog returns at once, so the command finishes while Form_Progress
                ' stays open.
                Application.ShowModelessDialog(DTM_obj__)
            Else
                brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
            End If

        End If

' This method's exit label. The installation, connection and version failures land here with the
' counter unchanged.
Izadji_ESSSCAD_GEOMODULL:


    End Sub


End Class
