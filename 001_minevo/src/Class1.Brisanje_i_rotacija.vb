Imports Bricscad
Imports Teigha.Runtime
Imports Bricscad.Runtime
Imports Bricscad.ApplicationServices

Imports System
Imports System.IO
Imports System.Net.Mail
Imports System.Security.Cryptography

Imports Bricscad.EditorInput


Imports Bricscad.Windows
Imports System.Windows.Forms


Imports System.Math
Imports BrxMgd = Bricscad.ApplicationServices
Imports BrxApp = Bricscad.ApplicationServices.Application

Imports Teigha.Geometry
Imports Teigha.Colors
Imports Teigha.DatabaseServices

Partial Public Class Class1

    ''' <summary>
    ''' Each of the four commands here repeats one gate: it runs only while the palette is visible,
    ''' runs the access checks on the first call and again whenever the counter reaches 35, calls
    ''' Pocetne_postavke, does its own step and ends with provjera_kanala_ESS. brojac_puta and
    ''' VIPkorisnik are shared by all four commands, so a check done by one of them also counts for
    ''' the others.
    ''' </summary>
    <CommandMethod("ESStekstoic")> _
    Public Shared Sub ESScadtekstoic()
        ' When the palette is hidden, nothing inside this If runs and only the SetFocus call after
        ' it is reached.
        If mypalleteWD.Visible = True Then
            ' Under Resume Next a failing statement is skipped and only Err is set. For that
            ' reason the code clears Err.Number before each call whose outcome it tests, then
            ' reads it straight afterwards.
            On Error Resume Next


            ' Resume Next is already in effect here, so any error raised inside
            ' PROVJERI_POSTAVKE_ESSCAD is ignored.
            PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' Example: the first call sees 0, runs the checks, sets the counter to 1 and raises it
            ' to 2 at the end. Later calls arrive with 2 up to 34 and skip the checks, so the call
            ' that arrives with 35 runs them again. An Exit Sub inside the checks leaves the
            ' counter at 0 or at 35 or more, so the check is repeated on the next call.
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                Err.Number = 0
                ' Only testni_korisnik is typed String here. webPage and prov_BC are declared
                ' without a type, so they are Object.
                Dim webPage, prov_BC, testni_korisnik As String


                ' The argument is a fixed semicolon-separated list. Only a result equal to
                ' "KoRiSnIk" sets both flags and skips every network request below.
                Dim BC6_sve As String = USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")

                If BC6_sve = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo vrati_se
                Else

                    Err.Number = 0
                    ' prov_lic is consulted only when POM_SERVER is 1. An error from it is cleared
                    ' and a result of "XXX" is ignored; both fall through to the online checks.
                    ' Any other result sets VIPkorisnik and skips them. VIPkorisnik_GEOMODUL is
                    ' set only by the branch above.
                    If POM_SERVER = 1 Then
                        prov_BC = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        Else
                            If prov_BC = "XXX" Then
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo vrati_se
                            End If
                        End If

                    End If


                    Dim MyRequest1 As System.Net.HttpWebRequest
                    Dim MyResponse1 As System.Net.HttpWebResponse
                    ' Creating a request sends nothing. Each file is fetched only when GetResponse
                    ' is called below, and the test file is fetched before this one.
                    MyRequest1 = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                    MyResponse1 = Nothing

                    Dim MyRequesttest As System.Net.HttpWebRequest
                    Dim MyResponsetest As System.Net.HttpWebResponse
                    MyRequesttest = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA.txt")
                    MyResponsetest = Nothing

                    Dim bzr As String
                    Err.Number = 0

                    Dim O_klasa
                    ' If the COM class cannot be created, the late-bound call on the next line
                    ' fails as well. One Err test after that call therefore covers both a class
                    ' that cannot be created and a failing racunanje_proba.
                    O_klasa = CreateObject("ESSdllv20.klasa_racunanje1")

                    bzr = O_klasa.racunanje_proba()
                    If (Err.Number <> 0) Then
                        MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If

                    Err.Number = 0
                    '######TESTNI###################
                    MyResponsetest = MyRequesttest.GetResponse()
                    ' GetResponse raises any failure as an error, whether there is no connection
                    ' or the server returns an error status. Either case ends the command with the
                    ' no-connection message.
                    If (Err.Number <> 0) Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    'preko interneta
                    MyResponsetest.Close()
                    MyRequesttest.Abort()

                    'provjera da realna verzija nije istekla
                    Err.Number = 0
                    ' When this request fails, MyResponse1 stays Nothing. The Close call below
                    ' then only sets Err under Resume Next, and Err is cleared right after.
                    MyResponse1 = MyRequest1.GetResponse()
                    ' The sense is reversed for this file: a successful fetch stops the command
                    ' with the withdrawn-version message, and only a failed fetch lets it
                    ' continue.
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    MyResponse1.Close()
                    MyRequest1.Abort()
                    Err.Number = 0
                    ' The per-user lookup runs only while VIPkorisnik is still empty. Nothing in
                    ' this file clears it, so once "DA" or "NE" is set, later checks end before
                    ' this point.
                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim O_klasa1
                        O_klasa1 = CreateObject("ESSdllv20.klasa_racunanje1")
                        ' The value returned by racunanje_bc1 becomes a file name on the server.
                        ' For example, a result of ABC gives an address ending in
                        ' korisnik_ESScad/ABC.txt. If the call fails, the command exits with
                        ' VIPkorisnik still empty.
                        testni_korisnik = O_klasa1.racunanje_bc1()
                        webPage = testni_korisnik
                        If Err.Number <> 0 Then
                            Exit Sub
                        Else

                            Dim MyRequest_1 As System.Net.HttpWebRequest
                            Dim MyResponse_1 As System.Net.HttpWebResponse


                            MyRequest_1 = System.Net.WebRequest.Create("http://www.licence-server.example/" & "korisnik_ESScad/" & webPage & ".txt")
                            MyResponse_1 = Nothing
                            MyResponse_1 = MyRequest_1.GetResponse()
                            ' Err was cleared before racunanje_bc1 and tested after it, so here it
                            ' reflects only the fetch. A file that is found gives "DA", and any
                            ' failure, a missing file included, gives "NE".
                            If Err.Number = 0 Then
                                VIPkorisnik = "DA"
                            Else
                                VIPkorisnik = "NE"
                            End If


                            ' After a failed fetch MyResponse_1 is Nothing. These calls then only
                            ' set Err, which is cleared before the error mode changes.
                            MyResponse_1.Close()
                            MyRequest_1.Abort()

                        End If

                    End If

                End If
vrati_se:
                ' Both the finished checks and the two bypass jumps land here. Setting 1, followed
                ' by the increment at the end, starts the next count towards 35.
                brojac_puta = 1
            End If
            If VIPkorisnik = "NE" Then

            End If
            ' Err is cleared before error handling switches from Resume Next to the jump below, so
            ' no earlier failure is carried into the drawing steps.
            Err.Number = 0

            ' From here on, any error skips all remaining steps, including the counter increment
            ' and SetFocus, and shows Err.Description in a message box.
            On Error GoTo greska_crtanja
            ' In every command here Pocetne_postavke runs before the command's own step and
            ' provjera_kanala_ESS runs after it.
            Pocetne_postavke()

            tekstokna_i_cijevi()

            provjera_kanala_ESS()


            ' The counter is raised only when every step above has completed without an error.
            brojac_puta = brojac_puta + 1
        End If
        ' Reached both when the palette was hidden and after a completed run.
        SetFocus(BrxApp.MainWindow.Handle)
        Exit Sub
greska_crtanja:
        MsgBox(Err.Description, , "ESScad")
    End Sub

    ''' <summary>
    ''' The gate and checks are the same as in ESStekstoic. Only the steps after the error mode
    ''' changes differ.
    ''' </summary>
    <CommandMethod("ESSkanalbris")> _
    Public Shared Sub ESScadkanalbris()
        If mypalleteWD.Visible = True Then
            On Error Resume Next


            PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' The same counter rule applies. Because the counter is shared, a check just done by
            ' another command is not repeated here.
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                Err.Number = 0
                Dim webPage, prov_BC, testni_korisnik As String

                ' The same bypass test as in ESStekstoic. A match skips all network requests.
                Dim BC6_sve As String = USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")

                If BC6_sve = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo vrati_se
                Else

                    Err.Number = 0
                    ' prov_lic is consulted only when POM_SERVER is 1. An error or a result of
                    ' "XXX" falls through to the online checks.
                    If POM_SERVER = 1 Then
                        prov_BC = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        Else
                            If prov_BC = "XXX" Then
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo vrati_se
                            End If
                        End If

                    End If


                    Dim MyRequest1 As System.Net.HttpWebRequest
                    Dim MyResponse1 As System.Net.HttpWebResponse
                    MyRequest1 = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                    MyResponse1 = Nothing

                    Dim MyRequesttest As System.Net.HttpWebRequest
                    Dim MyResponsetest As System.Net.HttpWebResponse
                    MyRequesttest = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA.txt")
                    MyResponsetest = Nothing

                    Dim bzr As String
                    Err.Number = 0

                    Dim O_klasa
                    O_klasa = CreateObject("ESSdllv20.klasa_racunanje1")

                    bzr = O_klasa.racunanje_proba()

                    ' A missing COM class and a failing racunanje_proba both end the command here.
                    If (Err.Number <> 0) Then
                        MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If
                    Err.Number = 0


                    MyResponsetest = MyRequesttest.GetResponse()
                    ' Any failure fetching the test file stops the command before the second file
                    ' is requested.
                    If (Err.Number <> 0) Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    'preko interneta
                    MyResponsetest.Close()
                    MyRequesttest.Abort()

                    'provjera da realna verzija nije istekla
                    Err.Number = 0
                    MyResponse1 = MyRequest1.GetResponse()
                    ' Success on this fetch stops the command; only a failure lets it continue.
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    MyResponse1.Close()
                    MyRequest1.Abort()
                    Err.Number = 0
                    ' As in ESStekstoic, the per-user file is looked up only while VIPkorisnik is
                    ' empty.
                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim O_klasa1
                        O_klasa1 = CreateObject("ESSdllv20.klasa_racunanje1")
                        testni_korisnik = O_klasa1.racunanje_bc1()
                        webPage = testni_korisnik
                        If Err.Number <> 0 Then
                            Exit Sub
                        Else

                            Dim MyRequest_1 As System.Net.HttpWebRequest
                            Dim MyResponse_1 As System.Net.HttpWebResponse


                            ' The server file name comes from racunanje_bc1. A found file sets
                            ' "DA" and any failed fetch sets "NE".
                            MyRequest_1 = System.Net.WebRequest.Create("http://www.licence-server.example/" & "korisnik_ESScad/" & webPage & ".txt")
                            MyResponse_1 = Nothing
                            MyResponse_1 = MyRequest_1.GetResponse()
                            If Err.Number = 0 Then
                                VIPkorisnik = "DA"
                            Else
                                VIPkorisnik = "NE"
                            End If


                            MyResponse_1.Close()
                            MyRequest_1.Abort()

                        End If

                    End If

                End If
vrati_se:
                ' The bypass jumps and the completed checks both restart the count from 1 here.
                brojac_puta = 1
            End If
            If VIPkorisnik = "NE" Then

            End If
            Err.Number = 0

            ' Any error from this point shows Err.Description and skips the later steps and the
            ' counter increment.
            On Error GoTo greska_crtanja
            Pocetne_postavke()

            ' The flag is set to 1 before bris_kanal runs and is not reset in this method, so it
            ' still holds 1 during the calls that follow.
            ess_brisanje_kanala = 1
            bris_kanal()

            ' This runs after bris_kanal and before provjera_kanala_ESS. An error in bris_kanal
            ' jumps to the message box, so this step is then skipped.
            brisanje_nevidljivih_objekata()

            provjera_kanala_ESS()


            ' Reached only when all three steps above succeed.
            brojac_puta = brojac_puta + 1
        End If
        SetFocus(BrxApp.MainWindow.Handle)
        Exit Sub
greska_crtanja:
        MsgBox(Err.Description, , "ESScad")
    End Sub

    ''' <summary>
    ''' A third copy of the gate. Its own step is rotacija_objekta, placed between Pocetne_postavke
    ''' and provjera_kanala_ESS.
    ''' </summary>
    <CommandMethod("ESSrot")> _
    Public Shared Sub ESScadrot()
        If mypalleteWD.Visible = True Then
            On Error Resume Next


            PROVJERI_POSTAVKE_ESSCAD()

            On Error Resume Next
            ' The checks run on the first call or once the shared counter has reached 35.
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                Err.Number = 0
                Dim webPage, prov_BC, testni_korisnik As String

                Dim BC6_sve As String = USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")

                If BC6_sve = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo vrati_se
                Else

                    Err.Number = 0
                    ' When prov_lic returns anything other than "XXX" without an error, the online
                    ' checks are skipped.
                    If POM_SERVER = 1 Then
                        prov_BC = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        Else
                            If prov_BC = "XXX" Then
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo vrati_se
                            End If
                        End If

                    End If


                    Dim MyRequest1 As System.Net.HttpWebRequest
                    Dim MyResponse1 As System.Net.HttpWebResponse
                    MyRequest1 = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                    MyResponse1 = Nothing

                    Dim MyRequesttest As System.Net.HttpWebRequest
                    Dim MyResponsetest As System.Net.HttpWebResponse
                    MyRequesttest = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA.txt")
                    MyResponsetest = Nothing

                    Dim bzr As String
                    Err.Number = 0

                    Dim O_klasa
                    O_klasa = CreateObject("ESSdllv20.klasa_racunanje1")

                    bzr = O_klasa.racunanje_proba()
                    ' If the COM class cannot be created or racunanje_proba fails, the command
                    ' shows the incomplete-installation message and exits.
                    If (Err.Number <> 0) Then
                        MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If
                    Err.Number = 0

                    '######TESTNI###################
                    MyResponsetest = MyRequesttest.GetResponse()
                    ' No response for the test file ends the command with the connection warning.
                    If (Err.Number <> 0) Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    'preko interneta
                    MyResponsetest.Close()
                    MyRequesttest.Abort()

                    'provjera da realna verzija nije istekla
                    Err.Number = 0
                    MyResponse1 = MyRequest1.GetResponse()
                    ' A successful fetch here means the command must not continue. Only a failure
                    ' lets it go on.
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    MyResponse1.Close()
                    MyRequest1.Abort()
                    Err.Number = 0
                    ' The server lookup runs only while VIPkorisnik is empty; once it holds any
                    ' value, it is kept for later checks.
                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim O_klasa1
                        O_klasa1 = CreateObject("ESSdllv20.klasa_racunanje1")
                        testni_korisnik = O_klasa1.racunanje_bc1()
                        webPage = testni_korisnik
                        If Err.Number <> 0 Then
                            Exit Sub
                        Else

                            Dim MyRequest_1 As System.Net.HttpWebRequest
                            Dim MyResponse_1 As System.Net.HttpWebResponse


                            MyRequest_1 = System.Net.WebRequest.Create("http://www.licence-server.example/" & "korisnik_ESScad/" & webPage & ".txt")
                            MyResponse_1 = Nothing
                            MyResponse_1 = MyRequest_1.GetResponse()
                            ' Err is 0 before this fetch, so it reflects only whether the file was
                            ' found.
                            If Err.Number = 0 Then
                                VIPkorisnik = "DA"
                            Else
                                VIPkorisnik = "NE"
                            End If


                            MyResponse_1.Close()
                            MyRequest_1.Abort()

                        End If

                    End If

                End If
vrati_se:
                ' Setting 1 here, followed by the increment at the end, makes the checks run again
                ' only when the count reaches 35.
                brojac_puta = 1
            End If
            If VIPkorisnik = "NE" Then

            End If
            Err.Number = 0


            ' From here, an error shows a message box and skips both the counter increment and
            ' SetFocus.
            On Error GoTo greska_crtanja
            Pocetne_postavke()
            rotacija_objekta()

            provjera_kanala_ESS()

            ' Raised only after rotacija_objekta and provjera_kanala_ESS have both completed.
            brojac_puta = brojac_puta + 1

        End If
        SetFocus(BrxApp.MainWindow.Handle)
        Exit Sub
greska_crtanja:
        MsgBox(Err.Description, , "ESScad")
    End Sub

    ''' <summary>
    ''' A fourth copy of the gate. Its own step is zakreni_kanal, followed by a regeneration.
    ''' </summary>
    <CommandMethod("ESSrotKANAL")> _
    Public Shared Sub ESScadrotKANAL()
        If mypalleteWD.Visible = True Then
            ' This command sets Resume Next only once, not again after PROVJERI_POSTAVKE_ESSCAD,
            ' but that setting stays in effect through the whole check block.
            On Error Resume Next


            PROVJERI_POSTAVKE_ESSCAD()


            ' The same counter rule as in the other three commands, sharing the same counter.
            If brojac_puta = 0 Or brojac_puta >= 35 Then
                Err.Number = 0
                Dim webPage, prov_BC, testni_korisnik As String


                Dim BC6_sve As String = USBinformacija("69H2FABEUMC8VF30;1049S74BVMWH577C;26HP11X6L2U7ZKD7;52E5XV9P5ARBLQYM;632UD3S7JD0X0SQL;74QLP3UAKB6RBA0L;13C2OADWBIUXROH8;05A1M8ULX5JBK87V;74OBUYULZ2Q0JMLB;73Y17WKD4Q9LY0YD;644RENR6F7UBNH8V;130HPFW8HMA75XR2;74YHZGIF581L15BI;54LTTRTHHGJL3MV5;178CNTP9RZ0TLCLN;69CUW1L45IU7P4AI;3BGSBE3F;GAGSQRTP;UOFF47FS;08606E6D3FDEBF11370730B4;M7RV2NCC;IZA4UUP;3I33TGHH;3GEKZ4CB")

                If BC6_sve = "KoRiSnIk" Then
                    VIPkorisnik = "DA"
                    VIPkorisnik_GEOMODUL = "DA"
                    Err.Number = 0
                    GoTo vrati_se
                Else

                    Err.Number = 0
                    ' The same prov_lic rule: an error or "XXX" falls through to the online
                    ' checks, and any other result skips them.
                    If POM_SERVER = 1 Then
                        prov_BC = prov_lic()
                        If Err.Number <> 0 Then
                            Err.Number = 0
                        Else
                            If prov_BC = "XXX" Then
                            Else
                                VIPkorisnik = "DA"
                                Err.Number = 0
                                GoTo vrati_se
                            End If
                        End If

                    End If


                    Dim MyRequest1 As System.Net.HttpWebRequest
                    Dim MyResponse1 As System.Net.HttpWebResponse
                    MyRequest1 = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA1v18.txt")
                    MyResponse1 = Nothing

                    Dim MyRequesttest As System.Net.HttpWebRequest
                    Dim MyResponsetest As System.Net.HttpWebResponse
                    MyRequesttest = System.Net.WebRequest.Create("http://www.licence-server.example/notepadA.txt")
                    MyResponsetest = Nothing

                    Dim bzr As String
                    Err.Number = 0

                    Dim O_klasa
                    O_klasa = CreateObject("ESSdllv20.klasa_racunanje1")

                    bzr = O_klasa.racunanje_proba()

                    ' A failed COM creation or call ends the command here, leaving the counter
                    ' unchanged so the check repeats on the next call.
                    If (Err.Number <> 0) Then
                        MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
                        Err.Number = 0
                        Exit Sub
                    End If
                    Err.Number = 0


                    MyResponsetest = MyRequesttest.GetResponse()
                    ' A failed fetch of the test file ends the command with the connection
                    ' warning.
                    If (Err.Number <> 0) Then
                        MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    'preko interneta
                    MyResponsetest.Close()
                    MyRequesttest.Abort()

                    'provjera da realna verzija nije istekla
                    Err.Number = 0
                    MyResponse1 = MyRequest1.GetResponse()
                    ' The reversed test: a found file stops the command and a failed fetch lets it
                    ' continue.
                    If Err.Number = 0 Then
                        MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
                        Err.Number = 0
                        Exit Sub
                    End If

                    MyResponse1.Close()
                    MyRequest1.Abort()
                    Err.Number = 0
                    ' The lookup is skipped once VIPkorisnik holds "DA" or "NE" from an earlier
                    ' check.
                    If VIPkorisnik = "" Then
                        Err.Number = 0
                        Dim O_klasa1
                        O_klasa1 = CreateObject("ESSdllv20.klasa_racunanje1")
                        testni_korisnik = O_klasa1.racunanje_bc1()
                        webPage = testni_korisnik
                        If Err.Number <> 0 Then
                            Exit Sub
                        Else

                            Dim MyRequest_1 As System.Net.HttpWebRequest
                            Dim MyResponse_1 As System.Net.HttpWebResponse


                            MyRequest_1 = System.Net.WebRequest.Create("http://www.licence-server.example/" & "korisnik_ESScad/" & webPage & ".txt")
                            MyResponse_1 = Nothing
                            MyResponse_1 = MyRequest_1.GetResponse()
                            ' A found per-user file sets "DA"; any failure sets "NE".
                            If Err.Number = 0 Then
                                VIPkorisnik = "DA"
                            Else
                                VIPkorisnik = "NE"
                            End If


                            MyResponse_1.Close()
                            MyRequest_1.Abort()

                        End If

                    End If

                End If

vrati_se:
                ' The count restarts from 1, and the increment at the end raises it to 2.
                brojac_puta = 1
            End If
            If VIPkorisnik = "NE" Then

            End If
            Err.Number = 0

            On Error GoTo greska_crtanja
            Pocetne_postavke()

            ' Only this command regenerates the display, between zakreni_kanal and
            ' provjera_kanala_ESS. An error in zakreni_kanal skips the regeneration as well.
            zakreni_kanal()
            BrxApp.DocumentManager.MdiActiveDocument.Editor.Regen()
            provjera_kanala_ESS()

            ' Reached only when zakreni_kanal, the regeneration and provjera_kanala_ESS all
            ' complete without an error.
            brojac_puta = brojac_puta + 1
        End If
        SetFocus(BrxApp.MainWindow.Handle)
        Exit Sub
greska_crtanja:
        ' Only the error text is shown. Focus is not handed back to the main window on this path.
        MsgBox(Err.Description, , "ESScad")
    End Sub


End Class
