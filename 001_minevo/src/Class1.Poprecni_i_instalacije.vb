Imports Teigha.Runtime
Imports BrxApp = Bricscad.ApplicationServices.Application
Imports System.Runtime.InteropServices

Partial Public Class Class1


    ''' <summary>
    ''' Registers ESSpop5 as a command in the host CAD application; the body gates the command on
    ''' the GEOMODUL entitlement and then calls pop5_sub.
    ''' </summary>
    <CommandMethod("ESSpop5")> _
    Public Shared Sub ESScadpop5()

        ' Commands in this file act only while the mypalleteWD palette is shown; when it is hidden
        ' the command returns without any message.
        If mypalleteWD.Visible = True Then
            ' Every error from here on is passed over, so each later check reads Err.Number right
            ' after the call it is testing.
            On Error Resume Next

            PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' The full entitlement check runs only when the shared counter is 0 or at least 15.
            ' Tracing it: the first call starts at 0, runs the check, is set to 1 at preskok_5 and
            ' leaves at 2. Calls entering at 2 through 14 skip the check, and the call that ends
            ' at 15 forces the next one to check again. So the check repeats about every 14
            ' successful runs, counted across all four commands.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then

                ' Clears any error left by PROVJERI_POSTAVKE_ESSCAD so it cannot be mistaken for a
                ' failure of the checks below.
                Err.Number = 0

                Dim dataf As System.Net.HttpWebRequest
                Dim dataf2 As System.Net.HttpWebRequest
                Dim responsef As System.Net.HttpWebResponse = Nothing
                Dim responseff As System.Net.HttpWebResponse = Nothing

                Dim proba_pogon As String

                Dim pomocna_notepad1 As String
                Dim pomocna_notepad2 As String
                ' The semicolon-separated string is passed unchanged to
                ' USB_Serial2.USBinformacija, and only its return value is used below.
                pomocna_notepad1 = "69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB" 'OVAJ KEY BI TREBALO KOPIRATI U PRODUCTION 

                pomocna_notepad2 = USB_Serial2.USBinformacija(pomocna_notepad1)


                ' Only the exact return "KoRiSnIk" counts as a match. It sets both VIPkorisnik and
                ' VIPkorisnik_GEOMODUL to "DA" and skips every network step.
                If pomocna_notepad2 = "KoRiSnIk" Then

                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0

                    GoTo preskok_5

                Else

                    Err.Number = 0
                    ' The server route is tried only when POM_SERVER is 1. If prov_lic_geomodul
                    ' raises an error or returns "XXX", control falls through to the online
                    ' checks. Any other return grants GEOMODUL and jumps to preskok_5.
                    If POM_SERVER = 1 Then
                        Dim pom_SERVER As String
                        pom_SERVER = prov_lic_geomodul()
                        If Err.Number <> 0 Then
                            Err.Number = 0

                        Else
                            If pom_SERVER = "XXX" Then
                            Else
                                VIPkorisnik_GEOMODUL = "DA"
                                Err.Number = 0
                                GoTo preskok_5
                            End If

                        End If
                    End If


                    ' WebRequest.Create only builds the request objects, and nothing is sent until
                    ' GetResponse. The component probe below therefore still runs before any
                    ' network traffic.
                    dataf2 = System.Net.WebRequest.Create("http://www.vendor-site.example/notepadA1v18.txt")
                    responsef = Nothing

                    dataf = System.Net.WebRequest.Create("http://www.vendor-site.example/notepadA.txt")
                    responseff = Nothing


                    Err.Number = 0


                    Dim sdProba As Object

                    ' The component is late-bound by ProgID and probed through racunanje_proba.
                    ' Failing either to create it or to call the member is reported as an
                    ' incomplete installation, and the command exits.
                    sdProba = CreateObject("ESSdllv20.klasa_racunanje1")
                    proba_pogon = sdProba.racunanje_proba

                    ' Leaving here skips preskok_5, so the counter keeps its value of 0 or 15 or
                    ' more and the next call repeats the whole check.
                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "ESScad")
                        Err.Number = 0

                        Exit Sub
                    End If


                    Err.Number = 0
                    ' notepadA.txt serves only as a connectivity probe. Any failure to get a
                    ' response is reported as no internet connection, and the command stops.
                    responseff = dataf.GetResponse

                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", vbOKOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    ' Closing the response frees its connection before the second request goes
                    ' out.
                    responseff.Close()
                    dataf.Abort()

                    Err.Number = 0

                    ' The result of this request works in reverse of the probe above. A successful
                    ' response means the file exists.
                    responsef = dataf2.GetResponse

                    ' When notepadA1v18.txt can be fetched, this build is treated as withdrawn and
                    ' the command refuses to run. Only a failed request lets execution continue.
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", vbOKOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    ' This line is reached only after that request failed, so responsef is still
                    ' Nothing. The error from Close is resumed past and then cleared below.
                    responsef.Close()
                    dataf2.Abort()

                    Err.Number = 0


                    ' The per-serial lookup runs only while VIPkorisnik_GEOMODUL is still empty.
                    ' Once it holds "DA" or "NE" from an earlier call, that value is reused for
                    ' the rest of the session.
                    If VIPkorisnik_GEOMODUL = "" Then

                        Err.Number = 0

                        Dim dataf3 As System.Net.HttpWebRequest
                        Dim responsef3 As System.Net.HttpWebResponse = Nothing
                        Dim proba_SERNUM As String

                        Dim sdProba3 As Object
                        sdProba3 = CreateObject("ESSdllv20.klasa_racunanje1")
                        ' The serial used in the lookup URL comes from the component's
                        ' racunanje_bc1 member.
                        proba_SERNUM = sdProba3.racunanje_bc1
                        Dim proba_SERNUM2 As String
                        proba_SERNUM2 = proba_SERNUM

                        ' If the serial cannot be read, the command exits without a message, and
                        ' the counter stays unchanged.
                        If Err.Number <> 0 Then
                            Exit Sub
                        End If

                        ' Entitlement depends on a file named after the serial under
                        ' korisnik_GEOMODUL. For example, a serial ABC123 is looked up as
                        ' korisnik_GEOMODUL/ABC123.txt.
                        dataf3 = System.Net.WebRequest.Create("http://www.vendor-site.example/korisnik_GEOMODUL/" & proba_SERNUM2 & ".txt")
                        responsef3 = Nothing
                        responsef3 = dataf3.GetResponse

                        ' Any failure of the lookup, whether a missing file or a network error, is
                        ' recorded as "NE". Only a successful response gives "DA".
                        If Err.Number <> 0 Then
                            VIPkorisnik_GEOMODUL = "NE"
                        Else
                            VIPkorisnik_GEOMODUL = "DA"
                        End If
                        responsef3.Close()
                        dataf3.Abort()

                    End If

                End If
' This label is reached by the jumps from the USB and server grants and also by falling through
' after the online checks. It restarts the counter at 1 so that the next checks are skipped.
preskok_5:
                brojac_puta_GEOMODUL = 1

            End If

            ' Only "NE" blocks the command. The value survives between calls, so a refused user
            ' stays refused on calls that skip the check until the flag is set again.
            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", vbOKOnly, "ESScad - Upozorenje")
                Exit Sub
            End If

            ' Clears any error left from the checks so that it does not carry into pop5_sub.
            Err.Number = 0


            ' The command's real work happens in pop5_sub. The gate above only decides whether it
            ' runs.
            pop5_sub()

            ' The counter is advanced only after a run that gets this far. A refused call or an
            ' early exit leaves it unchanged.
            brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1

        End If
    End Sub

    ''' <summary>
    ''' Registers ESSpop6. It runs the same gate as ESScadpop5, sharing the counter and the
    ''' VIPkorisnik_GEOMODUL flag, and then calls pop6_sub.
    ''' </summary>
    <CommandMethod("ESSpop6")> _
    Public Shared Sub ESScadpop6()
        ' As in ESScadpop5, the palette must be visible, and otherwise nothing happens.
        If mypalleteWD.Visible = True Then
            On Error Resume Next

            PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' The counter is shared, so a check made by any of the four commands spares the others
            ' until it reaches 15.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then

                Err.Number = 0

                Dim dataf As System.Net.HttpWebRequest
                Dim dataf2 As System.Net.HttpWebRequest
                Dim responsef As System.Net.HttpWebResponse = Nothing
                Dim responseff As System.Net.HttpWebResponse = Nothing

                Dim proba_pogon As String

                Dim pomocna_notepad1 As String
                Dim pomocna_notepad2 As String
                pomocna_notepad1 = "69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB" 'OVAJ KEY BI TREBALO KOPIRATI U PRODUCTION 

                ' A match on the USB helper grants both flags here as well and jumps to the local
                ' preskok_5 label.
                pomocna_notepad2 = USB_Serial2.USBinformacija(pomocna_notepad1)


                If pomocna_notepad2 = "KoRiSnIk" Then

                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0

                    GoTo preskok_5

                Else

                    Err.Number = 0
                    ' The server route is used only when POM_SERVER is 1. Here too, a result of
                    ' "XXX" or an error continues to the online checks.
                    If POM_SERVER = 1 Then
                        Dim pom_SERVER As String
                        pom_SERVER = prov_lic_geomodul()
                        If Err.Number <> 0 Then
                            Err.Number = 0

                        Else
                            If pom_SERVER = "XXX" Then
                            Else
                                VIPkorisnik_GEOMODUL = "DA"
                                Err.Number = 0
                                GoTo preskok_5
                            End If

                        End If
                    End If


                    ' Both requests are built here but sent only after the component probe
                    ' succeeds.
                    dataf2 = System.Net.WebRequest.Create("http://www.vendor-site.example/notepadA1v18.txt")
                    responsef = Nothing

                    dataf = System.Net.WebRequest.Create("http://www.vendor-site.example/notepadA.txt")
                    responseff = Nothing


                    Err.Number = 0

                    Dim sdProba As Object

                    sdProba = CreateObject("ESSdllv20.klasa_racunanje1")
                    proba_pogon = sdProba.racunanje_proba

                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "ESScad")
                        Err.Number = 0

                        Exit Sub
                    End If

                    Err.Number = 0
                    responseff = dataf.GetResponse

                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", vbOKOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    responseff.Close()
                    dataf.Abort()

                    Err.Number = 0

                    responsef = dataf2.GetResponse

                    ' A response that can be read means this build is withdrawn, and the command
                    ' stops with a warning.
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", vbOKOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    responsef.Close()
                    dataf2.Abort()

                    Err.Number = 0


                    ' The cached flag skips the per-serial lookup whenever an earlier call has
                    ' already decided it.
                    If VIPkorisnik_GEOMODUL = "" Then

                        Err.Number = 0

                        Dim dataf3 As System.Net.HttpWebRequest
                        Dim responsef3 As System.Net.HttpWebResponse = Nothing
                        Dim proba_SERNUM As String

                        Dim sdProba3 As Object
                        sdProba3 = CreateObject("ESSdllv20.klasa_racunanje1")
                        proba_SERNUM = sdProba3.racunanje_bc1
                        Dim proba_SERNUM2 As String
                        proba_SERNUM2 = proba_SERNUM

                        If Err.Number <> 0 Then

                            Exit Sub
                        End If

                        dataf3 = System.Net.WebRequest.Create("http://www.vendor-site.example/korisnik_GEOMODUL/" & proba_SERNUM2 & ".txt")
                        responsef3 = Nothing
                        responsef3 = dataf3.GetResponse

                        ' A failed per-serial lookup stores "NE", which keeps blocking this
                        ' command and the other three on later calls.
                        If Err.Number <> 0 Then
                            VIPkorisnik_GEOMODUL = "NE"
                        Else
                            VIPkorisnik_GEOMODUL = "DA"
                        End If
                        responsef3.Close()
                        dataf3.Abort()

                    End If

                End If
' The counter restarts at 1 after a completed check, whichever route led here.
preskok_5:
                brojac_puta_GEOMODUL = 1

            End If

            ' Only the value "NE" stops the command before pop6_sub runs.
            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", vbOKOnly, "ESScad - Upozorenje")
                Exit Sub
            End If

            Err.Number = 0


            ' pop6_sub runs under this method's Resume Next handler. Any error in it that it does
            ' not handle itself resumes at the next statement here.
            pop6_sub()

            brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1

        End If
    End Sub


    ''' <summary>
    ''' Registers ESSinstu1. After the same gate, it shows extra palette controls for the duration
    ''' of inst1_uzduzni and hides them again afterwards.
    ''' </summary>
    <CommandMethod("ESSinstu1")> _
    Public Shared Sub ESSinstu1()
        If mypalleteWD.Visible = True Then
            On Error Resume Next

            PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' The gate matches the one in the pop commands and uses the same counter and flags.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then

                Err.Number = 0

                Dim dataf As System.Net.HttpWebRequest
                Dim dataf2 As System.Net.HttpWebRequest
                Dim responsef As System.Net.HttpWebResponse = Nothing
                Dim responseff As System.Net.HttpWebResponse = Nothing

                Dim proba_pogon As String

                Dim pomocna_notepad1 As String
                Dim pomocna_notepad2 As String
                pomocna_notepad1 = "69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB" 'OVAJ KEY BI TREBALO KOPIRATI U PRODUCTION 

                pomocna_notepad2 = USB_Serial2.USBinformacija(pomocna_notepad1)


                ' A USB match grants GEOMODUL and skips the online checks.
                If pomocna_notepad2 = "KoRiSnIk" Then

                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0

                    GoTo preskok_5

                Else

                    Err.Number = 0
                    If POM_SERVER = 1 Then
                        Dim pom_SERVER As String
                        pom_SERVER = prov_lic_geomodul()
                        If Err.Number <> 0 Then
                            Err.Number = 0

                        Else
                            ' Any server answer other than "XXX" is taken as a grant.
                            If pom_SERVER = "XXX" Then
                            Else
                                VIPkorisnik_GEOMODUL = "DA"
                                Err.Number = 0
                                GoTo preskok_5
                            End If

                        End If
                    End If


                    dataf2 = System.Net.WebRequest.Create("http://www.vendor-site.example/notepadA1v18.txt")
                    responsef = Nothing

                    dataf = System.Net.WebRequest.Create("http://www.vendor-site.example/notepadA.txt")
                    responseff = Nothing


                    Err.Number = 0

                    Dim sdProba As Object

                    sdProba = CreateObject("ESSdllv20.klasa_racunanje1")
                    proba_pogon = sdProba.racunanje_proba

                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "ESScad")
                        Err.Number = 0

                        Exit Sub
                    End If

                    ' The connectivity probe must succeed, or the command warns and exits.
                    Err.Number = 0
                    responseff = dataf.GetResponse

                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", vbOKOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    responseff.Close()
                    dataf.Abort()

                    Err.Number = 0

                    responsef = dataf2.GetResponse

                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", vbOKOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    responsef.Close()
                    dataf2.Abort()

                    Err.Number = 0


                    If VIPkorisnik_GEOMODUL = "" Then

                        Err.Number = 0

                        Dim dataf3 As System.Net.HttpWebRequest
                        Dim responsef3 As System.Net.HttpWebResponse = Nothing
                        Dim proba_SERNUM As String

                        Dim sdProba3 As Object
                        sdProba3 = CreateObject("ESSdllv20.klasa_racunanje1")
                        proba_SERNUM = sdProba3.racunanje_bc1
                        Dim proba_SERNUM2 As String
                        proba_SERNUM2 = proba_SERNUM

                        If Err.Number <> 0 Then

                            Exit Sub
                        End If

                        ' The lookup file is named after the serial returned by racunanje_bc1.
                        dataf3 = System.Net.WebRequest.Create("http://www.vendor-site.example/korisnik_GEOMODUL/" & proba_SERNUM2 & ".txt")
                        responsef3 = Nothing
                        responsef3 = dataf3.GetResponse

                        If Err.Number <> 0 Then
                            VIPkorisnik_GEOMODUL = "NE"
                        Else
                            VIPkorisnik_GEOMODUL = "DA"
                        End If
                        responsef3.Close()
                        dataf3.Abort()

                    End If

                End If
' The counter is set to 1 after the check, and the increment at the end of a completed run takes
' it to 2.
preskok_5:
                brojac_puta_GEOMODUL = 1

            End If

            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", vbOKOnly, "ESScad - Upozorenje")
                Exit Sub
            End If

            Err.Number = 0

            ' public_show_alat is set to 1 and the option controls are shown before inst1_uzduzni
            ' runs, and both are reversed right after it. An error inside inst1_uzduzni resumes
            ' under this method's handler at the next statement, so the palette is still restored.
            public_show_alat = 1
            mypalleteWD.Label1.Visible = False
            mypalleteWD.GroupBox5.Visible = True
            mypalleteWD.GroupBox6.Visible = True
            mypalleteWD.GroupBox7.Visible = True
            mypalleteWD.ComboBox1.Visible = True
            mypalleteWD.NumericUpDown8.Visible = True
            mypalleteWD.Label8.Visible = True
            mypalleteWD.NumericUpDown9.Visible = True


            ' inst1_uzduzni runs while the controls shown above are visible on the palette.
            inst1_uzduzni()


            ' This restores the palette to its resting state, with Label1 shown, the option
            ' controls hidden and public_show_alat back at 0.
            public_show_alat = 0
            mypalleteWD.Label1.Visible = True
            mypalleteWD.GroupBox5.Visible = False
            mypalleteWD.GroupBox6.Visible = False
            mypalleteWD.GroupBox7.Visible = False
            mypalleteWD.ComboBox1.Visible = False
            mypalleteWD.NumericUpDown8.Visible = False
            mypalleteWD.Label8.Visible = False
            mypalleteWD.NumericUpDown9.Visible = False

            ' The counter advances only after a run that was allowed, just as in the other
            ' commands.
            brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1

        End If
    End Sub


    ''' <summary>
    ''' Registers ESSinstu2. It uses the same gate and shared counter as the other commands and then
    ''' calls inst2_uzduzni without changing the palette.
    ''' </summary>
    <CommandMethod("ESSinstu2")> _
    Public Shared Sub ESSinstu2()
        If mypalleteWD.Visible = True Then
            On Error Resume Next

            PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' When the counter is 0 or at least 15, the full check runs again before the command
            ' is allowed.
            If brojac_puta_GEOMODUL = 0 Or brojac_puta_GEOMODUL >= 15 Then

                Err.Number = 0

                Dim dataf As System.Net.HttpWebRequest
                Dim dataf2 As System.Net.HttpWebRequest
                Dim responsef As System.Net.HttpWebResponse = Nothing
                Dim responseff As System.Net.HttpWebResponse = Nothing

                Dim proba_pogon As String

                Dim pomocna_notepad1 As String
                Dim pomocna_notepad2 As String
                pomocna_notepad1 = "69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB" 'OVAJ KEY BI TREBALO KOPIRATI U PRODUCTION 

                pomocna_notepad2 = USB_Serial2.USBinformacija(pomocna_notepad1)


                If pomocna_notepad2 = "KoRiSnIk" Then

                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0

                    GoTo preskok_5

                Else

                    Err.Number = 0
                    If POM_SERVER = 1 Then
                        Dim pom_SERVER As String
                        pom_SERVER = prov_lic_geomodul()
                        If Err.Number <> 0 Then
                            Err.Number = 0

                        Else
                            If pom_SERVER = "XXX" Then
                            Else
                                VIPkorisnik_GEOMODUL = "DA"
                                Err.Number = 0
                                GoTo preskok_5
                            End If

                        End If
                    End If


                    dataf2 = System.Net.WebRequest.Create("http://www.vendor-site.example/notepadA1v18.txt")
                    responsef = Nothing

                    dataf = System.Net.WebRequest.Create("http://www.vendor-site.example/notepadA.txt")
                    responseff = Nothing


                    Err.Number = 0

                    Dim sdProba As Object

                    ' The component probe comes before any network request, so a missing component
                    ' is reported even when the machine is offline.
                    sdProba = CreateObject("ESSdllv20.klasa_racunanje1")
                    proba_pogon = sdProba.racunanje_proba

                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "ESScad")
                        Err.Number = 0

                        Exit Sub
                    End If

                    Err.Number = 0
                    responseff = dataf.GetResponse

                    If Err.Number <> 0 Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", vbOKOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    responseff.Close()
                    dataf.Abort()

                    Err.Number = 0

                    ' The fetch of notepadA1v18.txt must fail for this build to keep working.
                    responsef = dataf2.GetResponse

                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", vbOKOnly, "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    responsef.Close()
                    dataf2.Abort()

                    Err.Number = 0


                    ' The serial lookup runs only while VIPkorisnik_GEOMODUL has not yet been
                    ' decided in this session.
                    If VIPkorisnik_GEOMODUL = "" Then

                        Err.Number = 0

                        Dim dataf3 As System.Net.HttpWebRequest
                        Dim responsef3 As System.Net.HttpWebResponse = Nothing
                        Dim proba_SERNUM As String

                        Dim sdProba3 As Object
                        sdProba3 = CreateObject("ESSdllv20.klasa_racunanje1")
                        proba_SERNUM = sdProba3.racunanje_bc1
                        Dim proba_SERNUM2 As String
                        proba_SERNUM2 = proba_SERNUM

                        If Err.Number <> 0 Then

                            Exit Sub
                        End If

                        dataf3 = System.Net.WebRequest.Create("http://www.vendor-site.example/korisnik_GEOMODUL/" & proba_SERNUM2 & ".txt")
                        responsef3 = Nothing
                        responsef3 = dataf3.GetResponse

                        If Err.Number <> 0 Then
                            VIPkorisnik_GEOMODUL = "NE"
                        Else
                            VIPkorisnik_GEOMODUL = "DA"
                        End If
                        responsef3.Close()
                        dataf3.Abort()

                    End If

                End If
preskok_5:
                ' The counter restarts at 1 here, so the check is skipped on the following calls.
                brojac_puta_GEOMODUL = 1

            End If

            ' A stored "NE" from any command stops this one, with the message naming the
            ' Professional version and GEOMODUL.
            If VIPkorisnik_GEOMODUL = "NE" Then
                MsgBox("Naredba dostupna u Professional verziji ili sa kupljenim GEOMODUL-om", vbOKOnly, "ESScad - Upozorenje")
                Exit Sub
            End If

            Err.Number = 0

            ' inst2_uzduzni does the command's work and runs under the Resume Next handler set at
            ' the top of the method.
            inst2_uzduzni()

            ' This increment counts toward the next full check, which is due once the counter
            ' reaches 15.
            brojac_puta_GEOMODUL = brojac_puta_GEOMODUL + 1

        End If
    End Sub

End Class
