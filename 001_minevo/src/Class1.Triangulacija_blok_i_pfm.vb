Imports Bricscad.ApplicationServices
Imports Bricscad.Runtime
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.GraphicsInterface
Imports Teigha.Colors
Imports Teigha.Geometry

Imports System.Runtime.InteropServices
Imports System.IO

Imports System.Net
Imports System.Net.Mail

Imports Microsoft.Win32

Partial Public Class Class1


    ''' <summary>
    ''' Registers the ESSTriangPblok command. The whole body is guarded by the palette's visibility,
    ''' so when mypalleteWD is hidden the command returns without any message or work.
    ''' </summary>
    <CommandMethod("ESSTriangPblok")> _
    Public Shared Sub ESScadTriangPblok()
        If mypalleteWD.Visible = True Then

            ' From here on, a failing statement is skipped and only recorded in Err. That is why
            ' each later step resets Err.Number to 0 and checks it afterwards; a leftover nonzero
            ' value would otherwise send the next check down its failure branch.
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next

            ' The licence block runs on the first call (counter 0) or once the shared counter
            ' reaches 15. For example, after a check sets it to 1, fourteen runs that end in the
            ' counter increment below raise it to 15, and the next run checks again. The counter
            ' is shared by all four commands in this class.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then
                Err.Number = 0
                Dim LICkorisnikaGeomodul As String
                ' When USB_Serial2.USBinformacija returns the matching value, both flags become DA
                ' and every server and web request below is skipped.
                LICkorisnikaGeomodul = USB_Serial2.USBinformacija("USB_SERIAL_PLACEHOLDER")
                If LICkorisnikaGeomodul = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else

                    Err.Number = 0
                    Dim licenca_potvrdena As Boolean = False

                    ' When POM_SERVER is 1, the server answer is tried first. Any reply other than
                    ' "XXX" confirms the licence. An error or "XXX" leaves licenca_potvrdena
                    ' False, so the web checks below still run.
                    If POM_SERVER = 1 Then
                        Dim odgovor_servera As String
                        odgovor_servera = prov_lic_geomodul()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        Else
                            If odgovor_servera = "XXX" Then
                            Else
                                VIPkorisnik_GEOMODUL = "DA"
                                Err.Number = 0
                                licenca_potvrdena = True
                            End If
                        End If
                    End If

                    If Not licenca_potvrdena Then

                        ' Both requests are only built here; nothing goes over the network until
                        ' GetResponse is called further down.
                        Dim request1 As System.Net.HttpWebRequest
                        request1 = WebRequest.Create("http://www.vendor-site.example/notepadA1v18.txt")
                        Dim response1 As System.Net.HttpWebResponse
                        response1 = Nothing

                        Dim request As System.Net.HttpWebRequest
                        request = WebRequest.Create("http://www.vendor-site.example/notepadA.txt")
                        Dim response As System.Net.HttpWebResponse
                        response = Nothing

                        Err.Number = 0

                        Dim poziv_dll As System.Object
                        Dim myString2 As String

                        ' The late-bound COM object is created and one member is read only to
                        ' prove the component is installed; myString2 is not used afterwards. If
                        ' either step raises, the user is told the installation is incomplete and
                        ' the command ends before any network access.
                        poziv_dll = CreateObject("ESSdllv20.klasa_racunanje1")
                        myString2 = poziv_dll.racunanje_proba

                        If Err.Number <> 0 Then
                            MsgBox("Nepotpuna instalacija aplikacije", MsgBoxStyle.OkOnly, "ESScad")
                            Err.Number = 0
                            Exit Sub
                        End If

                        Err.Number = 0

                        ' A successful response is taken as proof of an internet connection. On
                        ' failure the command stops with a message and skips the counter reset, so
                        ' the next call repeats the whole check.
                        response = request.GetResponse()
                        If Err.Number <> 0 Then
                            MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                            Err.Number = 0
                            Exit Sub
                        End If

                        response.Close()
                        request.Abort()

                        Err.Number = 0

                        ' This test is inverted: reaching the file means the running version is
                        ' withdrawn and the command stops. A failing request is the normal path
                        ' that continues, since GetResponse raises on an HTTP error such as 404.
                        response1 = request1.GetResponse()
                        If Err.Number = 0 Then
                            MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                            Err.Number = 0
                            Exit Sub

                        End If

                        ' On the normal path response1 is still Nothing, so Close raises. On Error
                        ' Resume Next swallows that error, and the next reset clears it.
                        response1.Close()
                        request1.Abort()

                        Err.Number = 0


                        ' The per-user check runs only while the flag is still empty. A DA or NE
                        ' stored by an earlier check is kept, so later checks every 15 runs do not
                        ' query that file again.
                        If VIPkorisnik_GEOMODUL = "" Then
                            Err.Number = 0
                            Dim request1_geom As System.Net.HttpWebRequest
                            Dim response1_geom As System.Net.HttpWebResponse
                            Dim myString3 As String

                            Dim poziv_dll2 As System.Object
                            poziv_dll2 = CreateObject("ESSdllv20.klasa_racunanje1")
                            ' racunanje_bc1 supplies the value used as the file name in the
                            ' request below. If the COM call fails, the command exits silently,
                            ' leaving the flag empty and the counter untouched.
                            myString3 = poziv_dll2.racunanje_bc1

                            Dim vr As String = myString3

                            If Err.Number <> 0 Then
                                Exit Sub
                            End If

                            request1_geom = WebRequest.Create("http://www.vendor-site.example/korisnik_GEOMODUL/" & vr & ".txt")

                            response1_geom = Nothing
                            ' Whether the file exists on the server decides the module flag. A
                            ' successful response sets DA; any failure, whether a missing file or
                            ' a lost connection, sets NE.
                            response1_geom = request1_geom.GetResponse()
                            If Err.Number = 0 Then
                                VIPkorisnik_GEOMODUL = "DA"
                            Else
                                VIPkorisnik_GEOMODUL = "NE"
                            End If

                            ' When the request failed, response1_geom is Nothing and Close raises;
                            ' that error is ignored like the one above.
                            response1_geom.Close()
                            request1_geom.Abort()
                        End If

                    End If

                End If

                ' This line is reached only when no early Exit Sub fired, so a completed check
                ' restarts the count at 1. An aborted check leaves the counter at 0 or 15 and
                ' above, which forces another check on the next call.
                brojac_puta_GEOMODUL = 1
            End If


            ' Only the exact value NE blocks the command; any other flag value lets it continue.
            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", vbOKOnly, "ESScad - Upozorenje")
                Exit Sub
            End If

            ' Pocetne_postavke is called only after licensing passes and before ESS_3D_TEREN is
            ' read below.
            Pocetne_postavke()

            Err.Number = 0

            ' A value of 0 asks whether to continue without the terrain model, and choosing No
            ' ends the command. Any other value skips the question.
            If ESS_3D_TEREN = 0 Then
                Dim odgovor7 As Object
                odgovor7 = MsgBox("Digitalni model terena nije uključen!" & vbCrLf _
                                  & "Želite li nastaviti s naredbom?", vbYesNo, "ESScad - Upozorenje")
                If odgovor7 = vbNo Then
                    Exit Sub
                End If
            End If

            Err.Number = 0
            ' Because of On Error Resume Next, an error raised inside the triangulation routine
            ' lands here. Its description is shown, and the progress form and counter update are
            ' skipped.
            Class_tri.ESSTriangulate_postojeci_teren_blok()
            If Err.Number <> 0 Then
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                Err.Number = 0
                Exit Sub
            End If

            ' With ESS_3D_TEREN at 1, a modeless progress form opens and the counter is not
            ' advanced, so runs in this mode never move toward the next licence check. Every other
            ' value counts one run toward the limit of 15.
            If ESS_3D_TEREN = 1 Then
                Dim frmModeless As New Form_Progress()
                Application.ShowModelessDialog(frmModeless)
            Else
                brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Registers ESSTriangUblok. It repeats the palette guard, licence check and terrain prompt of
    ''' ESSTriangPblok step for step and differs only in the triangulation routine it calls at the
    ''' end.
    ''' </summary>
    <CommandMethod("ESSTriangUblok")> _
    Public Shared Sub ESScadTriangUblok()
        If mypalleteWD.Visible = True Then

            ' From here on, errors are recorded in Err rather than thrown, which is why each check
            ' below first resets Err.Number to 0.
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next

            ' This is the same shared counter as in the other commands, so a check completed by
            ' any of them restarts the count of 15 for all four.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then
                Err.Number = 0
                Dim LICkorisnikaGeomodul As String
                LICkorisnikaGeomodul = USB_Serial2.USBinformacija("USB_SERIAL_PLACEHOLDER")
                If LICkorisnikaGeomodul = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else

                    Err.Number = 0
                    Dim licenca_potvrdena As Boolean = False

                    ' A server reply other than "XXX" sets DA and skips the web checks; a failed
                    ' call falls through to them.
                    If POM_SERVER = 1 Then
                        Dim odgovor_servera As String
                        odgovor_servera = prov_lic_geomodul()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        Else
                            If odgovor_servera = "XXX" Then
                            Else
                                VIPkorisnik_GEOMODUL = "DA"
                                Err.Number = 0
                                licenca_potvrdena = True
                            End If
                        End If
                    End If

                    If Not licenca_potvrdena Then

                        Dim request1 As System.Net.HttpWebRequest
                        request1 = WebRequest.Create("http://www.vendor-site.example/notepadA1v18.txt")
                        Dim response1 As System.Net.HttpWebResponse
                        response1 = Nothing

                        Dim request As System.Net.HttpWebRequest
                        request = WebRequest.Create("http://www.vendor-site.example/notepadA.txt")
                        Dim response As System.Net.HttpWebResponse
                        response = Nothing

                        Err.Number = 0

                        Dim poziv_dll As System.Object
                        Dim myString2 As String

                        ' Creating the COM object and reading racunanje_proba only verifies the
                        ' installation. Any error ends the command with the
                        ' incomplete-installation message.
                        poziv_dll = CreateObject("ESSdllv20.klasa_racunanje1")
                        myString2 = poziv_dll.racunanje_proba

                        If Err.Number <> 0 Then
                            MsgBox("Nepotpuna instalacija aplikacije", MsgBoxStyle.OkOnly, "ESScad")
                            Err.Number = 0
                            Exit Sub
                        End If

                        Err.Number = 0

                        ' A failure here is reported as a missing internet connection and ends the
                        ' command before the counter is reset.
                        response = request.GetResponse()
                        If Err.Number <> 0 Then
                            MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                            Err.Number = 0
                            Exit Sub
                        End If

                        response.Close()
                        request.Abort()

                        Err.Number = 0

                        ' The meaning is reversed: a successful fetch means this version has been
                        ' discontinued, so only a failing request lets the command go on.
                        response1 = request1.GetResponse()
                        If Err.Number = 0 Then
                            MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                            Err.Number = 0
                            Exit Sub

                        End If

                        response1.Close()
                        request1.Abort()

                        Err.Number = 0


                        ' This is skipped when the flag already holds a value, so a stored NE is
                        ' not re-queried here and keeps blocking the command.
                        If VIPkorisnik_GEOMODUL = "" Then
                            Err.Number = 0
                            Dim request1_geom As System.Net.HttpWebRequest
                            Dim response1_geom As System.Net.HttpWebResponse
                            Dim myString3 As String

                            Dim poziv_dll2 As System.Object
                            poziv_dll2 = CreateObject("ESSdllv20.klasa_racunanje1")
                            myString3 = poziv_dll2.racunanje_bc1

                            Dim vr As String = myString3

                            If Err.Number <> 0 Then
                                Exit Sub
                            End If

                            request1_geom = WebRequest.Create("http://www.vendor-site.example/korisnik_GEOMODUL/" & vr & ".txt")

                            response1_geom = Nothing
                            ' A reachable per-user file sets DA. Any failure, including a lost
                            ' connection at this point, sets NE.
                            response1_geom = request1_geom.GetResponse()
                            If Err.Number = 0 Then
                                VIPkorisnik_GEOMODUL = "DA"
                            Else
                                VIPkorisnik_GEOMODUL = "NE"
                            End If

                            response1_geom.Close()
                            request1_geom.Abort()
                        End If

                    End If

                End If

                ' Only a check that ran to completion sets the counter back to 1.
                brojac_puta_GEOMODUL = 1
            End If

            ' The command is refused only when the flag is exactly NE.
            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", vbOKOnly, "ESScad - Upozorenje")
                Exit Sub
            End If

            Pocetne_postavke()

            Err.Number = 0

            ' With the terrain model off (0), the user may still continue by answering Yes.
            If ESS_3D_TEREN = 0 Then
                Dim odgovor7 As Object
                odgovor7 = MsgBox("Digitalni model terena nije uključen!" & vbCrLf _
                                  & "Želite li nastaviti s naredbom?", vbYesNo, "ESScad - Upozorenje")
                If odgovor7 = vbNo Then
                    Exit Sub
                End If
            End If

            Err.Number = 0
            ' Triangulation goes through Class_tri.ESSTriangulate_uredeni_teren_BLOK. A raised
            ' error is shown by its description, and the command ends without updating the
            ' counter.
            Class_tri.ESSTriangulate_uredeni_teren_BLOK()
            If Err.Number <> 0 Then
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                Err.Number = 0
                Exit Sub
            End If

            ' Mode 1 opens the progress form; any other mode counts one more run toward the next
            ' licence check.
            If ESS_3D_TEREN = 1 Then
                Dim frmModeless As New Form_Progress()
                Application.ShowModelessDialog(frmModeless)
            Else
                brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Registers ESSTriangUpfm. Its gating and prompts match ESSTriangPblok, and it ends by calling
    ''' Class_tri.ESStriangulate_uredeni_teren_pomocu_polyfacemesh.
    ''' </summary>
    <CommandMethod("ESSTriangUpfm")> _
    Public Shared Sub ESScadTriangUpfm()
        If mypalleteWD.Visible = True Then

            ' Errors are trapped into Err from here on, so the checks below depend on Err.Number
            ' being reset before each risky call.
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next

            ' The licence is checked on first use or once the shared counter reaches 15, and is
            ' otherwise skipped.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then
                Err.Number = 0
                Dim LICkorisnikaGeomodul As String
                LICkorisnikaGeomodul = USB_Serial2.USBinformacija("USB_SERIAL_PLACEHOLDER")
                ' A matching USB value grants both flags without any network access.
                If LICkorisnikaGeomodul = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else

                    Err.Number = 0
                    Dim licenca_potvrdena As Boolean = False

                    If POM_SERVER = 1 Then
                        Dim odgovor_servera As String
                        odgovor_servera = prov_lic_geomodul()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        Else
                            ' "XXX" from the server counts as unconfirmed, so the web checks below
                            ' decide instead.
                            If odgovor_servera = "XXX" Then
                            Else
                                VIPkorisnik_GEOMODUL = "DA"
                                Err.Number = 0
                                licenca_potvrdena = True
                            End If
                        End If
                    End If

                    If Not licenca_potvrdena Then

                        Dim request1 As System.Net.HttpWebRequest
                        request1 = WebRequest.Create("http://www.vendor-site.example/notepadA1v18.txt")
                        Dim response1 As System.Net.HttpWebResponse
                        response1 = Nothing

                        Dim request As System.Net.HttpWebRequest
                        request = WebRequest.Create("http://www.vendor-site.example/notepadA.txt")
                        Dim response As System.Net.HttpWebResponse
                        response = Nothing

                        Err.Number = 0

                        Dim poziv_dll As System.Object
                        Dim myString2 As String

                        poziv_dll = CreateObject("ESSdllv20.klasa_racunanje1")
                        ' Only the success of this member access matters here; any failure stops
                        ' the command before the connection test.
                        myString2 = poziv_dll.racunanje_proba

                        If Err.Number <> 0 Then
                            MsgBox("Nepotpuna instalacija aplikacije", MsgBoxStyle.OkOnly, "ESScad")
                            Err.Number = 0
                            Exit Sub
                        End If

                        Err.Number = 0

                        ' Without a response the command stops, and the counter keeps its old
                        ' value so the check repeats next time.
                        response = request.GetResponse()
                        If Err.Number <> 0 Then
                            MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                            Err.Number = 0
                            Exit Sub
                        End If

                        response.Close()
                        request.Abort()

                        Err.Number = 0

                        ' A reachable file here means the version is discontinued, and the command
                        ' stops.
                        response1 = request1.GetResponse()
                        If Err.Number = 0 Then
                            MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                            Err.Number = 0
                            Exit Sub

                        End If

                        response1.Close()
                        request1.Abort()

                        Err.Number = 0


                        ' The per-user file is requested only while the flag is empty.
                        If VIPkorisnik_GEOMODUL = "" Then
                            Err.Number = 0
                            Dim request1_geom As System.Net.HttpWebRequest
                            Dim response1_geom As System.Net.HttpWebResponse
                            Dim myString3 As String

                            Dim poziv_dll2 As System.Object
                            poziv_dll2 = CreateObject("ESSdllv20.klasa_racunanje1")
                            myString3 = poziv_dll2.racunanje_bc1

                            Dim vr As String = myString3

                            If Err.Number <> 0 Then
                                Exit Sub
                            End If

                            request1_geom = WebRequest.Create("http://www.vendor-site.example/korisnik_GEOMODUL/" & vr & ".txt")

                            response1_geom = Nothing
                            ' The outcome of this request alone sets the flag: DA on success, NE
                            ' on any error.
                            response1_geom = request1_geom.GetResponse()
                            If Err.Number = 0 Then
                                VIPkorisnik_GEOMODUL = "DA"
                            Else
                                VIPkorisnik_GEOMODUL = "NE"
                            End If

                            response1_geom.Close()
                            request1_geom.Abort()
                        End If

                    End If

                End If

                ' The counter restarts only after a finished check; every early exit above
                ' bypasses this line.
                brojac_puta_GEOMODUL = 1
            End If

            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", vbOKOnly, "ESScad - Upozorenje")
                Exit Sub
            End If

            Pocetne_postavke()

            Err.Number = 0

            ' Terrain mode 0 needs the user's Yes to proceed, and No ends the command.
            If ESS_3D_TEREN = 0 Then
                Dim odgovor7 As Object
                odgovor7 = MsgBox("Digitalni model terena nije uključen!" & vbCrLf _
                                  & "Želite li nastaviti s naredbom?", vbYesNo, "ESScad - Upozorenje")
                If odgovor7 = vbNo Then
                    Exit Sub
                End If
            End If

            Err.Number = 0
            ' Any error from the polyface-mesh triangulation is reported by its description, and
            ' the command stops.
            Class_tri.ESStriangulate_uredeni_teren_pomocu_polyfacemesh()
            If Err.Number <> 0 Then
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                Err.Number = 0
                Exit Sub
            End If

            ' The counter advances only outside mode 1, where the progress form is shown instead.
            If ESS_3D_TEREN = 1 Then
                Dim frmModeless As New Form_Progress()
                Application.ShowModelessDialog(frmModeless)
            Else
                brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Registers ESSTriangPpfm. It follows the same sequence as the other three commands and
    ''' finishes with Class_tri.ESStriangulate_postojeci_teren_pomocu_polyfacemesh.
    ''' </summary>
    <CommandMethod("ESSTriangPpfm")> _
    Public Shared Sub ESScadTriangPpfm()
        If mypalleteWD.Visible = True Then

            ' Error trapping starts here, and each Err.Number check below relies on a reset just
            ' before the guarded call.
            On Error Resume Next
            PROVJERI_POSTAVKE_ESSCAD()
            On Error Resume Next

            ' This is the same counter window as the other commands: a check happens at 0 or at 15
            ' and above.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then
                Err.Number = 0
                Dim LICkorisnikaGeomodul As String
                LICkorisnikaGeomodul = USB_Serial2.USBinformacija("USB_SERIAL_PLACEHOLDER")
                If LICkorisnikaGeomodul = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else

                    Err.Number = 0
                    Dim licenca_potvrdena As Boolean = False

                    ' The server path is used only when POM_SERVER is 1. Its success sets
                    ' licenca_potvrdena and bypasses every web request.
                    If POM_SERVER = 1 Then
                        Dim odgovor_servera As String
                        odgovor_servera = prov_lic_geomodul()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        Else
                            If odgovor_servera = "XXX" Then
                            Else
                                VIPkorisnik_GEOMODUL = "DA"
                                Err.Number = 0
                                licenca_potvrdena = True
                            End If
                        End If
                    End If

                    If Not licenca_potvrdena Then

                        Dim request1 As System.Net.HttpWebRequest
                        request1 = WebRequest.Create("http://www.vendor-site.example/notepadA1v18.txt")
                        Dim response1 As System.Net.HttpWebResponse
                        response1 = Nothing

                        Dim request As System.Net.HttpWebRequest
                        request = WebRequest.Create("http://www.vendor-site.example/notepadA.txt")
                        Dim response As System.Net.HttpWebResponse
                        response = Nothing

                        Err.Number = 0

                        Dim poziv_dll As System.Object
                        Dim myString2 As String

                        ' If the COM component cannot be created or queried, the
                        ' incomplete-installation message is shown and nothing else runs.
                        poziv_dll = CreateObject("ESSdllv20.klasa_racunanje1")
                        myString2 = poziv_dll.racunanje_proba

                        If Err.Number <> 0 Then
                            MsgBox("Nepotpuna instalacija aplikacije", MsgBoxStyle.OkOnly, "ESScad")
                            Err.Number = 0
                            Exit Sub
                        End If

                        Err.Number = 0

                        ' A failed request is read as a missing internet connection.
                        response = request.GetResponse()
                        If Err.Number <> 0 Then
                            MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                            Err.Number = 0
                            Exit Sub
                        End If

                        response.Close()
                        request.Abort()

                        Err.Number = 0

                        ' Success here stops the command as a withdrawn version; the expected
                        ' outcome is a failing request.
                        response1 = request1.GetResponse()
                        If Err.Number = 0 Then
                            MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                            Err.Number = 0
                            Exit Sub

                        End If

                        response1.Close()
                        request1.Abort()

                        Err.Number = 0


                        ' A flag already set by an earlier check is left as is.
                        If VIPkorisnik_GEOMODUL = "" Then
                            Err.Number = 0
                            Dim request1_geom As System.Net.HttpWebRequest
                            Dim response1_geom As System.Net.HttpWebResponse
                            Dim myString3 As String

                            Dim poziv_dll2 As System.Object
                            poziv_dll2 = CreateObject("ESSdllv20.klasa_racunanje1")
                            myString3 = poziv_dll2.racunanje_bc1

                            Dim vr As String = myString3

                            If Err.Number <> 0 Then
                                Exit Sub
                            End If

                            request1_geom = WebRequest.Create("http://www.vendor-site.example/korisnik_GEOMODUL/" & vr & ".txt")

                            response1_geom = Nothing
                            ' A response sets DA; any error, including a missing file, sets NE.
                            response1_geom = request1_geom.GetResponse()
                            If Err.Number = 0 Then
                                VIPkorisnik_GEOMODUL = "DA"
                            Else
                                VIPkorisnik_GEOMODUL = "NE"
                            End If

                            response1_geom.Close()
                            request1_geom.Abort()
                        End If

                    End If

                End If

                ' A completed check sets the counter to 1; aborted checks leave it unchanged.
                brojac_puta_GEOMODUL = 1
            End If

            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", vbOKOnly, "ESScad - Upozorenje")
                Exit Sub
            End If

            Pocetne_postavke()

            Err.Number = 0

            ' Terrain mode 0 prompts the user, and No cancels the command.
            If ESS_3D_TEREN = 0 Then
                Dim odgovor7 As Object
                odgovor7 = MsgBox("Digitalni model terena nije uključen!" & vbCrLf _
                                  & "Želite li nastaviti s naredbom?", vbYesNo, "ESScad - Upozorenje")
                If odgovor7 = vbNo Then
                    Exit Sub
                End If
            End If

            Err.Number = 0
            ' On error the description is shown, and the command ends before the mode-dependent
            ' step below.
            Class_tri.ESStriangulate_postojeci_teren_pomocu_polyfacemesh()
            If Err.Number <> 0 Then
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                Err.Number = 0
                Exit Sub
            End If

            ' Mode 1 shows the modeless progress form; any other mode advances the shared counter
            ' by one.
            If ESS_3D_TEREN = 1 Then
                Dim frmModeless As New Form_Progress()
                Application.ShowModelessDialog(frmModeless)
            Else
                brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1
            End If
        End If

    End Sub


End Class
