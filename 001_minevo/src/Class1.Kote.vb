Imports System.Runtime.InteropServices
Imports Teigha.Runtime
Imports System.Math
Imports System.IO
Imports System
Imports System.Data.SqlClient
Imports ESS
Imports Microsoft.VisualBasic
Imports Bricscad.ApplicationServices
Imports Bricscad.DatabaseServices
Imports Bricscad.EditorInput
Imports Bricscad.BackgroundMenu
Imports Teigha.Geometry
Imports System.Runtime.CompilerServices
Imports Bricscad.Windows

Partial Public Class Class1
    ''' <summary>
    ''' Registers the ESSspeckota command. It runs only while the mypalleteWD palette is visible. It
    ''' re-reads the settings with PROVJERI_POSTAVKE_ELNEVO, then runs the licence gate when
    ''' brojac_puta asks for it. It then calls Pocetne_postavke, specifikacija_kota and
    ''' provjera_kanala_ESS in that order, and finally gives focus back to the main window.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSspeckota")> _
Public Shared Sub ESScadspeckota() ''upravljanje kotama vdovima niveletama i profilima
        ' When the palette is hidden, nothing runs except the SetFocus call at the end of the
        ' method.
        If mypalleteWD.Visible = True Then
            ' From here on, a failing statement is skipped and only sets Err.Number. The code
            ' reads Err.Number right after the calls whose failure matters, and sets it to 0
            ' before each of them so an older error is not taken for a new one.
            On Error Resume Next
            PROVJERI_POSTAVKE_ELNEVO()
            On Error Resume Next

            ' brojac_puta sets how often the licence gate runs. L1 sets it to 1 and a finished run
            ' adds 1, so a first call (0) checks and leaves 2. Calls that start at 2 through 34
            ' skip the gate, and the call that starts at 35 checks again, so the check runs once
            ' every 34 finished runs. An Exit Sub inside the gate leaves the counter unchanged, so
            ' the next call checks again.
            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Err.Number = 0
                Dim USBstickID As String
                ' The semicolon-separated list goes unchanged to USB_Serial2.USBinformacija. Only
                ' the exact result "KoRiSnIk" is treated as a match.
                USBstickID = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")
                ' A match sets both the main flag and the GEOMODUL flag to "DA" and skips every
                ' server check and web check below.
                If USBstickID = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0
                    ' With POM_SERVER = 1, prov_lic alone decides, and the jump to L1 skips all
                    ' web checks. An error or the result "XXX" leaves VIPkorisnik as it was, so an
                    ' earlier "DA" or "NE" still applies. Any other result sets "DA".
                    If POM_SERVER = 1 Then
                        Dim licenca As String = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                            GoTo L1
                        Else
                            If licenca = "XXX" Then
                                GoTo L1
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo L1
                            End If
                        End If
                    End If
                    ' Both requests are only built here; nothing is sent until GetResponse is
                    ' called. myWebRequest is used as a reachability test, and myWebRequestA as a
                    ' version switch.
                    Dim myWebRequestA As System.Net.HttpWebRequest
                    Dim myWebResponseA As System.Net.HttpWebResponse
                    myWebRequestA = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                    myWebResponseA = Nothing
                    Dim myWebRequest As System.Net.HttpWebRequest
                    Dim myWebResponse As System.Net.HttpWebResponse
                    myWebRequest = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA.txt")
                    myWebResponse = Nothing
                    Err.Number = 0
                    Dim OBJEKAT_ulaz2 As Object
                    ' Creating ESSdllv20.klasa_racunanje1 and calling racunanje_proba checks that
                    ' the COM component can be created and called. A late-bound failure lands in
                    ' Err.Number and ends the command with the installation message.
                    OBJEKAT_ulaz2 = CreateObject("ESSdllv20.klasa_racunanje1")
                    Dim stringa As String
                    stringa = OBJEKAT_ulaz2.racunanje_proba
                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "ElneVo")
                        Err.Number = 0
                        Exit Sub
                    End If
                    Err.Number = 0
                    ' GetResponse throws both for network failures and for non-success HTTP status
                    ' codes. Any error here is therefore reported as having no internet
                    ' connection, and the command stops.
                    myWebResponse = myWebRequest.GetResponse
                    If Err.Number <> 0 Then
                        MsgBox("ElneVo Online nije u mogućnosti pronaći internet vezu", vbOKOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    myWebResponse.Close()
                    myWebRequest.Abort()

                    Err.Number = 0
                    ' The meaning is reversed here. A successful response means the file exists,
                    ' which is read as the current version being withdrawn, and the command stops.
                    ' Only an error, such as a not-found status, lets the gate go on.
                    myWebResponseA = myWebRequestA.GetResponse()
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ElneVo-a je ukinuta, potrebno je preuzeti novu verziju!", vbOKOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    myWebResponseA.Close()
                    myWebRequestA.Abort()
                    Err.Number = 0

                    ' The per-user check runs only while VIPkorisnik is still empty. Once a run
                    ' has set "DA" or "NE", later runs of the gate skip it.
                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim OBJEKAT_ulaz As Object
                        OBJEKAT_ulaz = CreateObject("ESSdllv20.klasa_racunanje1")
                        Dim stringa2 As String
                        ' racunanje_bc1 supplies the identifier that becomes the file name. If
                        ' reading it fails, the jump to L1 leaves VIPkorisnik empty, and that does
                        ' not block the command because only "NE" does.
                        stringa2 = OBJEKAT_ulaz.racunanje_bc1
                        Dim licenca As String = stringa2
                        If Err.Number <> 0 Then
                            GoTo L1
                        End If
                        Dim myWebRequest1 As System.Net.HttpWebRequest
                        Dim myWebResponse1 As System.Net.HttpWebResponse
                        ' For example, an identifier ABC gives a request for
                        ' korisnik_ElneVo/ABC.txt. If that file is found (no error), the user is
                        ' marked "DA". Any error, including a lost connection, marks the user
                        ' "NE".
                        myWebRequest1 = System.Net.WebRequest.Create("http://www.licence-server.example/korisnik_ElneVo/" & licenca & ".txt")
                        myWebResponse1 = Nothing
                        myWebResponse1 = myWebRequest1.GetResponse
                        If Err.Number = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If
                        myWebResponse1.Close()
                        myWebRequest1.Abort()
                    End If
                End If
' Every path that finishes the gate without Exit Sub arrives here. Setting the counter to 1 starts
' a new 34-run interval.
L1:
                brojac_puta = 1
            End If

            ' Only "NE" stops the command; "DA" and an empty value both go on. Leaving here skips
            ' the increment, so brojac_puta stays at 1. Later calls then skip the gate and stop
            ' here again for as long as the flag keeps that value.
            If VIPkorisnik = "NE" Then
                Exit Sub
            End If
            ' Clears any error left over from the gate before the working routines run.
            Err.Number = 0
            ' Pocetne_postavke is called before the working routine in each of the four commands.
            Pocetne_postavke()

            specifikacija_kota()

            ' provjera_kanala_ESS runs after the work is done. The counter then moves one step
            ' toward the next licence check.
            provjera_kanala_ESS()
            brojac_puta = brojac_puta + 1
        End If
        ' This runs whether or not the palette is visible, but not after an Exit Sub.
        SetFocus(Application.MainWindow.Handle)
    End Sub
    ''' <summary>
    ''' Registers ESSrackota. It uses the same palette condition and licence gate as ESSspeckota,
    ''' then runs racunanje_kota. When rac_kota is 1, it passes the matching palette rows to
    ''' ESSULT16 while the document is locked.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSrackota")> _
    Public Shared Sub ElneVoRACKOTA() ''upravljanje kotama vdovima niveletama i profilima
        If mypalleteWD.Visible = True Then
            ' On Error Resume Next is set only once in this method, but it stays in force to the
            ' end, so errors are handled as in the other commands.
            On Error Resume Next
            PROVJERI_POSTAVKE_ELNEVO()


            ' brojac_puta is the same variable that the other three commands read and write, so
            ' runs of any of them count toward the next check.
            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Err.Number = 0
                Dim USBstickID As String
                USBstickID = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")
                If USBstickID = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0
                    ' With the server option, neither the USB flags nor the web requests below are
                    ' consulted. The result is settled by prov_lic before L1.
                    If POM_SERVER = 1 Then
                        Dim licenca As String = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                            GoTo L1
                        Else
                            If licenca = "XXX" Then
                                GoTo L1
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo L1
                            End If
                        End If
                    End If
                    Dim myWebRequestA As System.Net.HttpWebRequest
                    Dim myWebResponseA As System.Net.HttpWebResponse
                    myWebRequestA = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                    myWebResponseA = Nothing
                    Dim myWebRequest As System.Net.HttpWebRequest
                    Dim myWebResponse As System.Net.HttpWebResponse
                    myWebRequest = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA.txt")
                    myWebResponse = Nothing
                    Err.Number = 0
                    Dim OBJEKAT_ulaz2 As Object
                    ' This is the same installation probe as in ESSspeckota. The COM object is
                    ' created fresh on each run of the gate.
                    OBJEKAT_ulaz2 = CreateObject("ESSdllv20.klasa_racunanje1")
                    Dim stringa As String
                    stringa = OBJEKAT_ulaz2.racunanje_proba
                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "ElneVo")
                        Err.Number = 0
                        Exit Sub
                    End If
                    Err.Number = 0
                    ' If the reachability request fails, the command stops before the version
                    ' switch and the user check are tried.
                    myWebResponse = myWebRequest.GetResponse
                    If Err.Number <> 0 Then
                        MsgBox("ElneVo Online nije u mogućnosti pronaći internet vezu", vbOKOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    myWebResponse.Close()
                    myWebRequest.Abort()

                    Err.Number = 0
                    ' The command stops here on success, so the Close and Abort calls below run
                    ' only after the version file was not found.
                    myWebResponseA = myWebRequestA.GetResponse()
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ElneVo-a je ukinuta, potrebno je preuzeti novu verziju!", vbOKOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    myWebResponseA.Close()
                    myWebRequestA.Abort()
                    Err.Number = 0

                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim OBJEKAT_ulaz As Object
                        OBJEKAT_ulaz = CreateObject("ESSdllv20.klasa_racunanje1")
                        Dim stringa2 As String
                        ' If racunanje_bc1 fails, no request is sent and VIPkorisnik stays empty.
                        stringa2 = OBJEKAT_ulaz.racunanje_bc1
                        Dim licenca As String = stringa2
                        If Err.Number <> 0 Then
                            GoTo L1
                        End If
                        Dim myWebRequest1 As System.Net.HttpWebRequest
                        Dim myWebResponse1 As System.Net.HttpWebResponse
                        myWebRequest1 = System.Net.WebRequest.Create("http://www.licence-server.example/korisnik_ElneVo/" & licenca & ".txt")
                        myWebResponse1 = Nothing
                        ' The outcome of this request is the only thing that writes "NE" in this
                        ' method.
                        myWebResponse1 = myWebRequest1.GetResponse
                        If Err.Number = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If
                        myWebResponse1.Close()
                        myWebRequest1.Abort()
                    End If
                End If
' Jumps from the USB, server and identifier paths all meet here.
L1:
                brojac_puta = 1
            End If

            If VIPkorisnik = "NE" Then
                Exit Sub
            End If

            Err.Number = 0

            Pocetne_postavke()

            ' racunanje_kota is expected to set rac_kota and lejer_v20, which the block below
            ' reads.
            racunanje_kota()


            ' The lock on the active document is taken before ESSULT16 is called and is released
            ' at End Using.
            Dim Docx As Document = Application.DocumentManager.MdiActiveDocument
            Dim LckDocx As DocumentLock = Docx.LockDocument()
            Using (LckDocx)
                ' With any other rac_kota value, the palette is not touched and only the lock is
                ' taken and released.
                If rac_kota = 1 Then 'ovo znači da je unešena točka ili je odabrana linija u DCL_specifikacija

                    ' Right keeps everything except the first 10 characters. For example, a
                    ' 14-character lejer_v20 gives its last 4 characters, and that text is matched
                    ' against the first column of the palette list.
                    Dim lejer_pom101 As String = Right(lejer_v20, lejer_v20.Length - 10)
                    Dim i As Integer
                    ' Every row whose first column equals the trimmed name calls ESSULT16 with
                    ' that row's second column. Duplicate rows therefore cause repeated calls, and
                    ' no match causes no call.
                    For i = 0 To mypalleteWD.ListView1.Items.Count - 1
                        If mypalleteWD.ListView1.Items(i).SubItems(0).Text = lejer_pom101 Then
                            ess_v20_1.Class1.ESSULT16(lejer_pom101, mypalleteWD.ListView1.Items(i).SubItems(1).Text)

                        End If
                    Next
                End If
            End Using

            ' The channel check and the counter step come after the lock is released.
            provjera_kanala_ESS()
            brojac_puta = brojac_puta + 1
        End If
        SetFocus(Application.MainWindow.Handle)

    End Sub
    ''' <summary>
    ''' Registers ESSrackota1. It is the same as ESSrackota except that the working routine is
    ''' racunanje_kota1.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSrackota1")> _
Public Shared Sub ElneVoRACKOTA1() ''upravljanje kotama vdovima niveletama i profilima
        If mypalleteWD.Visible = True Then
            On Error Resume Next
            PROVJERI_POSTAVKE_ELNEVO()
            On Error Resume Next


            ' The check interval is shared with the other commands through brojac_puta.
            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Err.Number = 0
                Dim USBstickID As String
                USBstickID = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")
                If USBstickID = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0
                    ' The per-user file is never requested when POM_SERVER is 1.
                    If POM_SERVER = 1 Then
                        Dim licenca As String = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                            GoTo L1
                        Else
                            If licenca = "XXX" Then
                                GoTo L1
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo L1
                            End If
                        End If
                    End If
                    Dim myWebRequestA As System.Net.HttpWebRequest
                    Dim myWebResponseA As System.Net.HttpWebResponse
                    myWebRequestA = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                    myWebResponseA = Nothing
                    Dim myWebRequest As System.Net.HttpWebRequest
                    Dim myWebResponse As System.Net.HttpWebResponse
                    myWebRequest = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA.txt")
                    myWebResponse = Nothing
                    Err.Number = 0
                    Dim OBJEKAT_ulaz2 As Object
                    OBJEKAT_ulaz2 = CreateObject("ESSdllv20.klasa_racunanje1")
                    Dim stringa As String
                    stringa = OBJEKAT_ulaz2.racunanje_proba
                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "ElneVo")
                        Err.Number = 0
                        Exit Sub
                    End If
                    Err.Number = 0
                    ' A failed reachability request stops the command before VIPkorisnik can
                    ' change.
                    myWebResponse = myWebRequest.GetResponse
                    If Err.Number <> 0 Then
                        MsgBox("ElneVo Online nije u mogućnosti pronaći internet vezu", vbOKOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    myWebResponse.Close()
                    myWebRequest.Abort()

                    Err.Number = 0
                    ' As in the other commands, finding the version file ends the command.
                    myWebResponseA = myWebRequestA.GetResponse()
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ElneVo-a je ukinuta, potrebno je preuzeti novu verziju!", vbOKOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    myWebResponseA.Close()
                    myWebRequestA.Abort()
                    Err.Number = 0

                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim OBJEKAT_ulaz As Object
                        OBJEKAT_ulaz = CreateObject("ESSdllv20.klasa_racunanje1")
                        Dim stringa2 As String
                        stringa2 = OBJEKAT_ulaz.racunanje_bc1
                        Dim licenca As String = stringa2
                        If Err.Number <> 0 Then
                            GoTo L1
                        End If
                        Dim myWebRequest1 As System.Net.HttpWebRequest
                        Dim myWebResponse1 As System.Net.HttpWebResponse
                        myWebRequest1 = System.Net.WebRequest.Create("http://www.licence-server.example/korisnik_ElneVo/" & licenca & ".txt")
                        myWebResponse1 = Nothing
                        myWebResponse1 = myWebRequest1.GetResponse
                        If Err.Number = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If
                        myWebResponse1.Close()
                        myWebRequest1.Abort()
                    End If
                End If
L1:
                brojac_puta = 1
            End If

            If VIPkorisnik = "NE" Then
                Exit Sub
            End If

            Err.Number = 0

            Pocetne_postavke()

            ' racunanje_kota1 takes the place of racunanje_kota, and rac_kota and lejer_v20 are
            ' read after it returns.
            racunanje_kota1()


            Dim Docx As Document = Application.DocumentManager.MdiActiveDocument
            Dim LckDocx As DocumentLock = Docx.LockDocument()
            Using (LckDocx)
                If rac_kota = 1 Then 'ovo znači da je unešena točka ili je odabrana linija u DCL_specifikacija

                    ' The first 10 characters of lejer_v20 are removed here in the same way as in
                    ' ESSrackota.
                    Dim lejer_pom101 As String = Right(lejer_v20, lejer_v20.Length - 10)
                    Dim i As Integer
                    ' Every matching palette row is passed on, in list order from the first row.
                    For i = 0 To mypalleteWD.ListView1.Items.Count - 1
                        If mypalleteWD.ListView1.Items(i).SubItems(0).Text = lejer_pom101 Then
                            ess_v20_1.Class1.ESSULT16(lejer_pom101, mypalleteWD.ListView1.Items(i).SubItems(1).Text)

                        End If
                    Next
                End If
            End Using

            provjera_kanala_ESS()
            brojac_puta = brojac_puta + 1
        End If
        SetFocus(Application.MainWindow.Handle)

    End Sub

    ''' <summary>
    ''' Registers ESSmicanjekota. It runs the same palette check and licence gate, then calls
    ''' micanje_kota between Pocetne_postavke and provjera_kanala_ESS. It takes no document lock and
    ''' does not read the palette list.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("ESSmicanjekota")> _
Public Shared Sub ElneVoMICANJEKOTA() ''upravljanje kotama vdovima niveletama i profilima
        If mypalleteWD.Visible = True Then
            On Error Resume Next
            PROVJERI_POSTAVKE_ELNEVO()
            On Error Resume Next


            ' A first call or the 35th step starts the licence gate.
            If brojac_puta = 0 Or brojac_puta >= 35 Then

                Err.Number = 0
                Dim USBstickID As String
                USBstickID = USB_Serial2.USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")
                If USBstickID = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                Else
                    Err.Number = 0
                    If POM_SERVER = 1 Then
                        Dim licenca As String = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                            GoTo L1
                        Else
                            If licenca = "XXX" Then
                                GoTo L1
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo L1
                            End If
                        End If
                    End If
                    Dim myWebRequestA As System.Net.HttpWebRequest
                    Dim myWebResponseA As System.Net.HttpWebResponse
                    ' Both URLs are fixed, and neither request is sent before the installation
                    ' probe succeeds.
                    myWebRequestA = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                    myWebResponseA = Nothing
                    Dim myWebRequest As System.Net.HttpWebRequest
                    Dim myWebResponse As System.Net.HttpWebResponse
                    myWebRequest = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA.txt")
                    myWebResponse = Nothing
                    Err.Number = 0
                    Dim OBJEKAT_ulaz2 As Object
                    OBJEKAT_ulaz2 = CreateObject("ESSdllv20.klasa_racunanje1")
                    Dim stringa As String
                    stringa = OBJEKAT_ulaz2.racunanje_proba
                    If Err.Number <> 0 Then
                        MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "ElneVo")
                        Err.Number = 0
                        Exit Sub
                    End If
                    Err.Number = 0
                    myWebResponse = myWebRequest.GetResponse
                    If Err.Number <> 0 Then
                        MsgBox("ElneVo Online nije u mogućnosti pronaći internet vezu", vbOKOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    myWebResponse.Close()
                    myWebRequest.Abort()

                    Err.Number = 0
                    ' An error on this request is the expected case that lets the command
                    ' continue.
                    myWebResponseA = myWebRequestA.GetResponse()
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ElneVo-a je ukinuta, potrebno je preuzeti novu verziju!", vbOKOnly, "ElneVo - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If
                    myWebResponseA.Close()
                    myWebRequestA.Abort()
                    Err.Number = 0

                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim OBJEKAT_ulaz As Object
                        OBJEKAT_ulaz = CreateObject("ESSdllv20.klasa_racunanje1")
                        Dim stringa2 As String
                        stringa2 = OBJEKAT_ulaz.racunanje_bc1
                        ' The identifier from racunanje_bc1 goes into the URL unchanged, so its
                        ' value decides which file is requested.
                        Dim licenca As String = stringa2
                        If Err.Number <> 0 Then
                            GoTo L1
                        End If
                        Dim myWebRequest1 As System.Net.HttpWebRequest
                        Dim myWebResponse1 As System.Net.HttpWebResponse
                        myWebRequest1 = System.Net.WebRequest.Create("http://www.licence-server.example/korisnik_ElneVo/" & licenca & ".txt")
                        myWebResponse1 = Nothing
                        myWebResponse1 = myWebRequest1.GetResponse
                        If Err.Number = 0 Then
                            VIPkorisnik = "DA"
                        Else
                            VIPkorisnik = "NE"
                        End If
                        myWebResponse1.Close()
                        myWebRequest1.Abort()
                    End If
                End If
' Setting the counter to 1 here means a failed per-user check is not repeated on the next call.
L1:
                brojac_puta = 1
            End If

            ' Because VIPkorisnik is read by every command, a "NE" set by any of them also stops
            ' this one.
            If VIPkorisnik = "NE" Then
                Exit Sub
            End If
            Err.Number = 0
            Pocetne_postavke()

            ' micanje_kota runs only after Pocetne_postavke has run and the flag is not "NE".
            micanje_kota()

            provjera_kanala_ESS()
            brojac_puta = brojac_puta + 1
        End If
        ' SetFocus receives the main window handle, so focus goes back to the main window after
        ' the command finishes or is skipped.
        SetFocus(Application.MainWindow.Handle)

    End Sub
End Class
