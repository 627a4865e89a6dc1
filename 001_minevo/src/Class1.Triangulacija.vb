Imports Teigha.Runtime
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json
Imports System.Management
Imports System.Security.Cryptography


Partial Public Class Class1

    ''' <summary>
    ''' Three BricsCAD triangulation commands, plus a wrapper, check the GEOMODUL license and then
    ''' call the matching Class_tri routine. The gate runs when brojac_puta_GEOMODUL is 0 or at
    ''' least 15, and it sets VIPkorisnik_GEOMODUL from a USB check, an optional local lookup or web
    ''' requests; only the value NE refuses a command. After the routine runs, any error it leaves
    ''' in Err is shown. Otherwise a modeless Form_Progress opens (3D terrain on) or the counter
    ''' advances. ESSTRIANGU sets teren_iz_tocaka around ESScadTriangUtekst, which makes it choose
    ''' ESSTriangulate_uredeni_teren.
    ''' </summary>
    <CommandMethod("ESSTriangP")> _
    Public Shared Sub ESScadTriangP()
        ' The body runs only while the palette is visible; there is no focus call at the end.
        If mypalleteWD.Visible = True Then

            ' All errors from here on are suppressed, and each step is judged by Err.Number.
            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' The counter is shared by the three triangulation commands. Example: the check sets
            ' it to 1, each completed run with 3D terrain off adds 1, and the run that starts at
            ' 15 checks again. Runs that exit early, or that open the progress form, do not
            ' advance it.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then
                Err.Number = 0

                Dim usb_dongle_geomodul As String
                ' Only the exact value "KoRiSnIk" grants both license flags and skips the rest of
                ' the gate.
                usb_dongle_geomodul = USB_Serial2.USBinformacija("<USB_DONGLE_SERIALS>")
                If usb_dongle_geomodul = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else

                    Err.Number = 0

                    ' With POM_SERVER equal to 1, a lookup error or the result "XXX" falls through
                    ' to the online checks. Any other result sets VIPkorisnik_GEOMODUL and jumps
                    ' to the label.
                    If POM_SERVER = 1 Then
                        Dim lic_geomodul As String
                        lic_geomodul = prov_lic_geomodul()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        ElseIf lic_geomodul <> "XXX" Then
                            VIPkorisnik_GEOMODUL = "DA"
                            Err.Number = 0
                            GoTo licenca_provjerena
                        End If
                    End If

                    Dim WReq_GEOmodul_a1v18 As System.Net.HttpWebRequest
                    Dim WResp_GEOmodul_a1v18 As System.Net.HttpWebResponse
                    ' Creating the requests sends nothing; network traffic happens only at
                    ' GetResponse.
                    WReq_GEOmodul_a1v18 = System.Net.WebRequest.Create("http://www.cad-vendor.example/notepadA1v18.txt")
                    WResp_GEOmodul_a1v18 = Nothing

                    Dim WReq_GEOmodul_a As System.Net.HttpWebRequest
                    Dim WResp_GEOmodul_a As System.Net.HttpWebResponse
                    WReq_GEOmodul_a = System.Net.WebRequest.Create("http://www.cad-vendor.example/notepadA.txt")
                    WResp_GEOmodul_a = Nothing

                    Err.Number = 0

                    Dim oru_GEOmodul1 As Object
                    oru_GEOmodul1 = CreateObject("ESSdllv20.klasa_racunanje1")
                    Dim rez_GEOmodul1 As String
                    ' This call tests the installation; an error from CreateObject or from the
                    ' late-bound call means the COM component is missing.
                    rez_GEOmodul1 = oru_GEOmodul1.racunanje_proba()

                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If

                    Err.Number = 0

                    ' Any failure, including an HTTP error status raised as a WebException, is
                    ' reported as a missing internet connection.
                    WResp_GEOmodul_a = WReq_GEOmodul_a.GetResponse
                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                        Err.Number = 0

                        Exit Sub
                    End If

                    WResp_GEOmodul_a.Close()
                    WReq_GEOmodul_a.Abort()

                    Err.Number = 0

                    ' The test is inverted: if this file can be fetched, the version counts as
                    ' withdrawn and the command ends.
                    WResp_GEOmodul_a1v18 = WReq_GEOmodul_a1v18.GetResponse
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")

                        Err.Number = 0

                        Exit Sub
                    End If
                    WResp_GEOmodul_a1v18.Close()
                    WReq_GEOmodul_a1v18.Abort()

                    Err.Number = 0

                    ' This per-user lookup runs only while VIPkorisnik_GEOMODUL is empty, so a
                    ' verdict from an earlier gate is kept.
                    If VIPkorisnik_GEOMODUL = "" Then

                        Err.Number = 0
                        Dim WReq_GEOmodul As System.Net.HttpWebRequest
                        Dim WResp_GEOmodul As System.Net.HttpWebResponse
                        Dim oru_GEOmodul As Object
                        oru_GEOmodul = CreateObject("ESSdllv20.klasa_racunanje1")
                        Dim rez_GEOmodul As String
                        ' racunanje_bc1 supplies the file name, and a failure in getting it ends
                        ' the command without a message.
                        rez_GEOmodul = oru_GEOmodul.racunanje_bc1()

                        Dim datoteka_String As String

                        datoteka_String = rez_GEOmodul

                        If Err.Number <> 0 Then
                            Exit Sub
                        End If


                        ' The returned string plus .txt is requested from the korisnik_GEOMODUL
                        ' folder.
                        WReq_GEOmodul = System.Net.WebRequest.Create("http://www.cad-vendor.example/korisnik_GEOMODUL/" + datoteka_String + ".txt")

                        WResp_GEOmodul = Nothing


                        WResp_GEOmodul = WReq_GEOmodul.GetResponse

                        ' Only the file's existence counts, because the response is closed unread.
                        If Err.Number = 0 Then
                            VIPkorisnik_GEOMODUL = "DA"
                        Else
                            VIPkorisnik_GEOMODUL = "NE"
                        End If

                        WResp_GEOmodul.Close()
                        WReq_GEOmodul.Abort()
                    End If
                End If

' This point is reached from the USB branch by falling through, from an accepted local license by
' GoTo, or after the online checks.
licenca_provjerena:
                brojac_puta_GEOMODUL = 1
            End If

            ' Only the exact value NE refuses the command; DA or any other value lets it continue.
            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", , "ESScad - Upozorenje")
                Exit Sub
            End If

            Call Pocetne_postavke()

            Err.Number = 0

            ' With the terrain model off, the user may still continue; answering No ends the
            ' command before anything is triangulated.
            If ESS_3D_TEREN = 0 Then
                Dim ans_teren3D As Object
                ans_teren3D = MsgBox("Digitalni model terena nije uključen!" & vbCrLf & "Želite li nastaviti s naredbom?", vbYesNo, "ESScad - Upozorenje")
                If ans_teren3D = vbNo Then
                    Exit Sub
                End If

            End If

            ' Err is cleared just before the call, so any error seen afterwards comes from the
            ' triangulation routine.
            Err.Number = 0
            Call Class_tri.ESSTriangulate_postojeci_teren()
            If Err.Number <> 0 Then
                ' The routine's own error text is shown, and neither the progress form nor the
                ' counter step follows.
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                Err.Number = 0
                Exit Sub
            End If

            Dim mDoc3 As Bricscad.ApplicationServices.Document
            mDoc3 = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument

            ' With 3D terrain on, a new modeless Form_Progress opens and the command returns while
            ' the form stays open; the counter is not advanced on this path.
            If ESS_3D_TEREN = 1 Then
                Dim frm_progress As New Form_Progress()
                Bricscad.ApplicationServices.Application.ShowModelessDialog(frm_progress)
            Else
                brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
            End If

        End If

    End Sub

    ' ESSTRIANGU: ESSTriangUtekst, with its check, for the finished terrain made of points.
    Private Shared teren_iz_tocaka As Boolean = False

    ''' <summary>
    ''' Setting the flag and clearing it in Finally keeps it True only for this one call, even if
    ''' ESScadTriangUtekst leaves through Exit Sub or an exception. A plain ESSTriangUtekst command
    ''' therefore sees False.
    ''' </summary>
    <CommandMethod("ESSTRIANGU")> _
    Public Shared Sub ESScadTriangU()
        ' The flag is set before the call, so ESScadTriangUtekst's palette check, license gate and
        ' prompts all run unchanged for this wrapper.
        teren_iz_tocaka = True
        Try
            ESScadTriangUtekst()
        Finally
            teren_iz_tocaka = False
        End Try
    End Sub

    <CommandMethod("ESSTriangPtekst")> _
    Public Shared Sub ESScadTriangPtekst()
        ' The body runs only while the palette is visible.
        If mypalleteWD.Visible = True Then

            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' This gate matches the one in ESScadTriangP and uses the same brojac_puta_GEOMODUL,
            ' so completed runs of all three commands count toward the recheck at 15.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then
                Err.Number = 0

                Dim usb_dongle_geomodul As String
                ' A matching USB result also sets VIPkorisnik, which the commands in
                ' Class1.Specifikacija_i_postavke read.
                usb_dongle_geomodul = USB_Serial2.USBinformacija("<USB_DONGLE_SERIALS>")
                If usb_dongle_geomodul = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else

                    Err.Number = 0

                    If POM_SERVER = 1 Then
                        Dim lic_geomodul As String
                        ' A lookup error is cleared and treated like "XXX", so either case leads
                        ' on to the online checks.
                        lic_geomodul = prov_lic_geomodul()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        ElseIf lic_geomodul <> "XXX" Then
                            VIPkorisnik_GEOMODUL = "DA"
                            Err.Number = 0
                            GoTo licenca_provjerena
                        End If
                    End If

                    Dim WReq_GEOmodul_a1v18 As System.Net.HttpWebRequest
                    Dim WResp_GEOmodul_a1v18 As System.Net.HttpWebResponse
                    WReq_GEOmodul_a1v18 = System.Net.WebRequest.Create("http://www.cad-vendor.example/notepadA1v18.txt")
                    WResp_GEOmodul_a1v18 = Nothing

                    Dim WReq_GEOmodul_a As System.Net.HttpWebRequest
                    Dim WResp_GEOmodul_a As System.Net.HttpWebResponse
                    WReq_GEOmodul_a = System.Net.WebRequest.Create("http://www.cad-vendor.example/notepadA.txt")
                    WResp_GEOmodul_a = Nothing

                    Err.Number = 0

                    Dim oru_GEOmodul1 As Object
                    oru_GEOmodul1 = CreateObject("ESSdllv20.klasa_racunanje1")
                    Dim rez_GEOmodul1 As String
                    ' A missing component ends the command with the incomplete-installation
                    ' message, and the counter is left unchanged.
                    rez_GEOmodul1 = oru_GEOmodul1.racunanje_proba()

                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If

                    Err.Number = 0

                    ' A failed connectivity request ends the command before the version test.
                    WResp_GEOmodul_a = WReq_GEOmodul_a.GetResponse
                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                        Err.Number = 0

                        Exit Sub
                    End If

                    WResp_GEOmodul_a.Close()
                    WReq_GEOmodul_a.Abort()

                    Err.Number = 0

                    ' A reachable version file means this version has been withdrawn.
                    WResp_GEOmodul_a1v18 = WReq_GEOmodul_a1v18.GetResponse
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")

                        Err.Number = 0

                        Exit Sub
                    End If
                    WResp_GEOmodul_a1v18.Close()
                    WReq_GEOmodul_a1v18.Abort()

                    Err.Number = 0

                    ' The per-user request is sent only while the flag is still empty.
                    If VIPkorisnik_GEOMODUL = "" Then

                        Err.Number = 0
                        Dim WReq_GEOmodul As System.Net.HttpWebRequest
                        Dim WResp_GEOmodul As System.Net.HttpWebResponse
                        Dim oru_GEOmodul As Object
                        oru_GEOmodul = CreateObject("ESSdllv20.klasa_racunanje1")
                        Dim rez_GEOmodul As String
                        rez_GEOmodul = oru_GEOmodul.racunanje_bc1()

                        Dim datoteka_String As String

                        datoteka_String = rez_GEOmodul

                        ' A failure to obtain the file name ends the command without a message.
                        If Err.Number <> 0 Then
                            Exit Sub
                        End If


                        WReq_GEOmodul = System.Net.WebRequest.Create("http://www.cad-vendor.example/korisnik_GEOMODUL/" + datoteka_String + ".txt")

                        WResp_GEOmodul = Nothing


                        WResp_GEOmodul = WReq_GEOmodul.GetResponse

                        ' A successful fetch gives DA, and any error gives NE.
                        If Err.Number = 0 Then
                            VIPkorisnik_GEOMODUL = "DA"
                        Else
                            VIPkorisnik_GEOMODUL = "NE"
                        End If

                        WResp_GEOmodul.Close()
                        WReq_GEOmodul.Abort()
                    End If
                End If

licenca_provjerena:
                ' The counter restarts at 1 after the gate, so the next 14 completed runs skip it.
                brojac_puta_GEOMODUL = 1
            End If

            ' Only NE blocks the command here.
            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", , "ESScad - Upozorenje")
                Exit Sub
            End If

            Call Pocetne_postavke()

            Err.Number = 0

            ' The user may continue without the terrain model.
            If ESS_3D_TEREN = 0 Then
                Dim ans_teren3D As Object
                ans_teren3D = MsgBox("Digitalni model terena nije uključen!" & vbCrLf & "Želite li nastaviti s naredbom?", vbYesNo, "ESScad - Upozorenje")
                If ans_teren3D = vbNo Then
                    Exit Sub
                End If

            End If
            Err.Number = 0
            ' This command differs from ESScadTriangP only in this call and in not fetching the
            ' active document.
            Call Class_tri.ESSTriangulate_postojeci_teren_TEKST()
            If Err.Number <> 0 Then
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                Err.Number = 0
                Exit Sub
            End If


            ' Opening the progress form leaves the counter unchanged; only runs with the terrain
            ' off advance it.
            If ESS_3D_TEREN = 1 Then
                Dim frm_progress As New Form_Progress()
                Bricscad.ApplicationServices.Application.ShowModelessDialog(frm_progress)
            Else
                brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
            End If
        End If

    End Sub

    <CommandMethod("ESSTriangUtekst")> _
    Public Shared Sub ESScadTriangUtekst()
        ' The body runs only while the palette is visible; the same holds when it is reached
        ' through ESScadTriangU.
        If mypalleteWD.Visible = True Then

            On Error Resume Next
            Call PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' This gate and counter are shared with ESScadTriangP and ESScadTriangPtekst.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then
                Err.Number = 0

                Dim usb_dongle_geomodul As String
                ' Only the exact value "KoRiSnIk" sets both flags.
                usb_dongle_geomodul = USB_Serial2.USBinformacija("<USB_DONGLE_SERIALS>")
                If usb_dongle_geomodul = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else

                    Err.Number = 0

                    ' A local owner other than "XXX" grants GEOMODUL and skips the web requests.
                    If POM_SERVER = 1 Then
                        Dim lic_geomodul As String
                        lic_geomodul = prov_lic_geomodul()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        ElseIf lic_geomodul <> "XXX" Then
                            VIPkorisnik_GEOMODUL = "DA"
                            Err.Number = 0
                            GoTo licenca_provjerena
                        End If
                    End If

                    Dim WReq_GEOmodul_a1v18 As System.Net.HttpWebRequest
                    Dim WResp_GEOmodul_a1v18 As System.Net.HttpWebResponse
                    WReq_GEOmodul_a1v18 = System.Net.WebRequest.Create("http://www.cad-vendor.example/notepadA1v18.txt")
                    WResp_GEOmodul_a1v18 = Nothing

                    Dim WReq_GEOmodul_a As System.Net.HttpWebRequest
                    Dim WResp_GEOmodul_a As System.Net.HttpWebResponse
                    WReq_GEOmodul_a = System.Net.WebRequest.Create("http://www.cad-vendor.example/notepadA.txt")
                    WResp_GEOmodul_a = Nothing

                    Err.Number = 0

                    Dim oru_GEOmodul1 As Object
                    oru_GEOmodul1 = CreateObject("ESSdllv20.klasa_racunanje1")
                    Dim rez_GEOmodul1 As String
                    rez_GEOmodul1 = oru_GEOmodul1.racunanje_proba()

                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If

                    Err.Number = 0

                    ' If no response comes back, the command ends with the no-connection message.
                    WResp_GEOmodul_a = WReq_GEOmodul_a.GetResponse
                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                        Err.Number = 0

                        Exit Sub
                    End If

                    WResp_GEOmodul_a.Close()
                    WReq_GEOmodul_a.Abort()

                    Err.Number = 0

                    ' The command ends if the version file exists.
                    WResp_GEOmodul_a1v18 = WReq_GEOmodul_a1v18.GetResponse
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")

                        Err.Number = 0

                        Exit Sub
                    End If
                    WResp_GEOmodul_a1v18.Close()
                    WReq_GEOmodul_a1v18.Abort()

                    Err.Number = 0

                    ' The lookup for this user runs only while the flag is empty.
                    If VIPkorisnik_GEOMODUL = "" Then

                        Err.Number = 0
                        Dim WReq_GEOmodul As System.Net.HttpWebRequest
                        Dim WResp_GEOmodul As System.Net.HttpWebResponse
                        Dim oru_GEOmodul As Object
                        oru_GEOmodul = CreateObject("ESSdllv20.klasa_racunanje1")
                        Dim rez_GEOmodul As String
                        rez_GEOmodul = oru_GEOmodul.racunanje_bc1()

                        Dim datoteka_String As String

                        datoteka_String = rez_GEOmodul

                        If Err.Number <> 0 Then
                            Exit Sub
                        End If


                        WReq_GEOmodul = System.Net.WebRequest.Create("http://www.cad-vendor.example/korisnik_GEOMODUL/" + datoteka_String + ".txt")

                        WResp_GEOmodul = Nothing


                        ' The result depends only on whether the file exists.
                        WResp_GEOmodul = WReq_GEOmodul.GetResponse

                        If Err.Number = 0 Then
                            VIPkorisnik_GEOMODUL = "DA"
                        Else
                            VIPkorisnik_GEOMODUL = "NE"
                        End If

                        WResp_GEOmodul.Close()
                        WReq_GEOmodul.Abort()
                    End If
                End If

licenca_provjerena:
                brojac_puta_GEOMODUL = 1
            End If

            ' A refused license ends the command before any settings are loaded.
            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", , "ESScad - Upozorenje")
                Exit Sub
            End If

            Call Pocetne_postavke()

            Err.Number = 0

            ' Answering No ends the command with no triangulation.
            If ESS_3D_TEREN = 0 Then
                Dim ans_teren3D As Object
                ans_teren3D = MsgBox("Digitalni model terena nije uključen!" & vbCrLf & "Želite li nastaviti s naredbom?", vbYesNo, "ESScad - Upozorenje")
                If ans_teren3D = vbNo Then
                    Exit Sub
                End If

            End If
            Err.Number = 0
            ' teren_iz_tocaka is True only during a call made through ESScadTriangU, which selects
            ' ESSTriangulate_uredeni_teren. A direct command runs the _tekst variant.
            If teren_iz_tocaka Then
                Call Class_tri.ESSTriangulate_uredeni_teren()
            Else
                Call Class_tri.ESSTriangulate_uredeni_teren_tekst()
            End If
            ' An error from either routine is shown, and the command ends without the progress
            ' form or the counter step.
            If Err.Number <> 0 Then
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                Err.Number = 0
                Exit Sub
            End If

            ' With 3D terrain on, the progress form opens and the counter stays as it is.
            If ESS_3D_TEREN = 1 Then
                Dim frm_progress As New Form_Progress()
                Bricscad.ApplicationServices.Application.ShowModelessDialog(frm_progress)
            Else
                brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
            End If
        End If

    End Sub

End Class
