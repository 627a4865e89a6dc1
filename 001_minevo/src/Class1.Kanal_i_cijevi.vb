Imports Teigha
Imports Teigha.Runtime
Imports Bricscad
Imports Bricscad.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.DatabaseServices
Imports Teigha.DatabaseServices
Imports Teigha.BoundaryRepresentation
Imports Bricscad.Windows
Imports Teigha.Colors
Imports BrxApp = Bricscad.ApplicationServices.Application
Imports System.Windows.Forms
Imports BrxApplication = Bricscad.ApplicationServices.Application
Imports BrxDocAdapter = Bricscad.ApplicationServices.DocAdapter
Imports System.Runtime.CompilerServices
Imports Bricscad.EditorInput
Imports ess_v20_1
Partial Public Class Class1

  <CommandMethod("ESSkanal")> _
  Public Shared Sub ESScadkanal()
    ' Odabir komande ESSkanal
    If mypalleteWD.Visible = True Then
      'Provjera postavki ESScada 
      On Error Resume Next
      PROVJERI_POSTAVKE_ESSCAD()

      'PROVJERA DALI IMA INTERNETA I NA KOJEM JE SERVERU
      'Prvo se provjerava da li je u pitanju Developer ili ESScad VIP verzija
      On Error Resume Next
      If brojac_puta = 0 Or brojac_puta >= 35 Then
        Err.Number = 0
        Dim usbex As String = USB_Serial2.USBinformacija("USB_SERIAL_LIST_PLACEHOLDER")
        If usbex = "KoRiSnIk" Then
          VIPkorisnik = "DA"
          VIPkorisnik_GEOMODUL = "DA"
          Err.Number = 0
        Else
          Err.Number = 0
          'Oznacava da se nalazi u Lokalnoj mrezi i da ima Server 
          '   U slucaju da ga ima dobivamo trazenu informaciju i u ovisnosti od te informacije onda 
          If POM_SERVER = 1 Then
            Dim prov_licence As String = prov_lic()
            If Err.Number <> 0 Then
              Err.Number = 0
            Else
              If prov_licence = "XXX" Then
              Else
                VIPkorisnik = "DA"
                Err.Number = 0
                GoTo Line1
              End If
            End If
          End If
          'Provjera da li ima Interneta preko Servera 1
          Dim myWebRequestQQ As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("http://www.licence-server.example/notepadA1v18.txt"), System.Net.HttpWebRequest)
          Dim myWebResponseQQ As System.Net.HttpWebResponse = Nothing
          'Provjera da li ima Interneta preko Servera 2
          Dim myWebRequestQW As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("http://www.licence-server.example/notepadA.txt"), System.Net.HttpWebRequest)
          Dim myWebResponseQW As System.Net.HttpWebResponse = Nothing
          'Provjera da li ima fajlova ESSdll v20.1 u sistemu
          Err.Number = 0
          Dim objd_pom As Object = CreateObject("ESSdllv20.klasa_racunanje1")
          Dim id_pomocni As String = objd_pom.racunanje_proba
          If Err.Number <> 0 Then
            MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
            Err.Number = 0
            Exit Sub
          Else
            'Provjera da li ima Interneta preko Servera 2
            Err.Number = 0
            myWebResponseQW = myWebRequestQW.GetResponse()
            If Err.Number <> 0 Then
              MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
              Err.Number = 0
              Exit Sub
            End If
            myWebResponseQW.Close()
            myWebRequestQW.Abort()
            'Provjera da li je ESScad Online ukinut
            Err.Number = 0
            myWebResponseQQ = myWebRequestQQ.GetResponse()
            If Err.Number = 0 Then
              MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
              Err.Number = 0
              Exit Sub
            End If
            myWebResponseQQ.Close()
            myWebRequestQQ.Abort()
            'Provjera da li korisnik u modulu Modeliranje terena nije PRO verzija zatim da li ima Interneta na Serveru 1
            Err.Number = 0
            If VIPkorisnik = "" Then
              Err.Number = 0
              'Dodjeljivanje broja koji predtavlja kod
              Dim objd_pomF As Object = CreateObject("ESSdllv20.klasa_racunanje1")
              Dim idF As String = objd_pomF.racunanje_bc1
              Dim id_2zF As String = idF
              If Err.Number <> 0 Then
                Exit Sub
              End If
              Dim myWebRequestVIP00F As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("http://www.licence-server.example/korisnik_ESScad/" & id_2zF & ".txt"), System.Net.HttpWebRequest)
              Dim myWebResponseVIP00F As System.Net.HttpWebResponse = Nothing
              myWebResponseVIP00F = myWebRequestVIP00F.GetResponse()
              If Err.Number = 0 Then
                VIPkorisnik = "DA"
              Else
                VIPkorisnik = "NE"
              End If
              myWebResponseVIP00F.Close()
              myWebRequestVIP00F.Abort()
            End If
          End If
        End If
Line1:
        brojac_puta = 1
      End If
      If VIPkorisnik = "NE" Then
      End If

      Err.Number = 0
      'INICIJALIZACIJA POCETNIH POSTAVKI ESSCADA U PRILAGODBI KORISNICIMA
      Pocetne_postavke()
      Dim brojac_postojecih As Integer
      xxx_kanal = 0

      'U ONLINE VERZIJI NIJE MOGUĆE DODATI VIŠE OD 2 KANALA 
      brojac_postojecih = provjera_kanala()
      If brojac_postojecih > 2 Then
        MsgBox("U Online verziji nije moguće kreirati više od 2 kanala, potrebno je kupiti Online Premium ili Professional verziju!", , "ESScad - Upozorenje")
        Exit Sub
      End If
    

      'ZA KORIŠTENJE ESSkanala OBVEZNO JE DODAVANJE 3D TERENA U MEMORIJU
      Dim doc As Bricscad.ApplicationServices.Document
      'Pokazivanje dokumenta koji je trenutno aktivan
      doc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
      If ESS_3D_TEREN = 1 Then
        If doc.Name <> ime_dwga_3d_PT And doc.Name <> ime_dwga_3d_UT Then
          MsgBox("Potrebno je dodati 3d teren u memoriju, pritisnite na naredbu osviježi sve ili isključite 3d teren!", , "ESScad - Upozorenje")
          Exit Sub
        End If
      End If


      mypalleteWD.GroupBox1.Visible = True
      mypalleteWD.GroupBox4.Visible = True

      'Prikazivanje forme
      BrxApp.ShowModalDialog(frm_kanal)

      mypalleteWD.GroupBox1.Visible = False
      mypalleteWD.GroupBox4.Visible = False

      'PROVJERA POSTOJANJA KANALA U TERENU , POTREBNO ZBOG REZULTATA O PROSJEKU I DULJINI KANALA
      provjera_kanala_ESS()

      brojac_puta = brojac_puta + 1

    End If

    Call SetFocus(BrxApp.MainWindow.Handle)
  End Sub

  <CommandMethod("ESScijev")> _
  Public Shared Sub ESScadCIJEV()
    If mypalleteWD.Visible = True Then
      'Provjera postavki ESScada 
      On Error Resume Next
      PROVJERI_POSTAVKE_ESSCAD()

      'PROVJERA DALI IMA INTERNETA I NA KOJEM JE SERVERU
      'Prvo se provjerava da li je u pitanju Developer ili ESScad VIP verzija
      On Error Resume Next
      If brojac_puta = 0 Or brojac_puta >= 35 Then
        Err.Number = 0
        Dim usbex As String = USB_Serial2.USBinformacija("USB_SERIAL_LIST_PLACEHOLDER")
        If usbex = "KoRiSnIk" Then
          VIPkorisnik = "DA"
          VIPkorisnik_GEOMODUL = "DA"
          Err.Number = 0
        Else
          Err.Number = 0
          'Oznacava da se nalazi u Lokalnoj mrezi i da ima Server 
          '   U slucaju da ga ima dobivamo trazenu informaciju i u ovisnosti od te informacije onda 
          If POM_SERVER = 1 Then
            Dim prov_licence As String = prov_lic()
            If Err.Number <> 0 Then
              Err.Number = 0
            Else
              If prov_licence = "XXX" Then
              Else
                VIPkorisnik = "DA"
                Err.Number = 0
                GoTo Line1
              End If
            End If
          End If
          'Provjera da li ima Interneta preko Servera 1
          Dim myWebRequestQQ As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("http://www.licence-server.example/notepadA1v18.txt"), System.Net.HttpWebRequest)
          Dim myWebResponseQQ As System.Net.HttpWebResponse = Nothing
          'Provjera da li ima Interneta preko Servera 2
          Dim myWebRequestQW As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("http://www.licence-server.example/notepadA.txt"), System.Net.HttpWebRequest)
          Dim myWebResponseQW As System.Net.HttpWebResponse = Nothing
          'Provjera da li ima fajlova ESSdll v20.1 u sistemu
          Err.Number = 0
          Dim objd_pom As Object = CreateObject("ESSdllv20.klasa_racunanje1")
          Dim id_pomocni As String = objd_pom.racunanje_proba
          If Err.Number <> 0 Then
            MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
            Err.Number = 0
            Exit Sub
          Else
            'Provjera da li ima Interneta preko Servera 2
            Err.Number = 0
            myWebResponseQW = myWebRequestQW.GetResponse()
            If Err.Number <> 0 Then
              MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
              Err.Number = 0
              Exit Sub
            End If
            myWebResponseQW.Close()
            myWebRequestQW.Abort()
            'Provjera da li je ESScad Online ukinut
            Err.Number = 0
            myWebResponseQQ = myWebRequestQQ.GetResponse()
            If Err.Number = 0 Then
              MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
              Err.Number = 0
              Exit Sub
            End If
            myWebResponseQQ.Close()
            myWebRequestQQ.Abort()
            'Provjera da li korisnik u modulu Modeliranje terena nije PRO verzija zatim da li ima Interneta na Serveru 1
            Err.Number = 0
            If VIPkorisnik = "" Then
              Err.Number = 0
              'Dodjeljivanje broja koji predtavlja kod
              Dim objd_pomF As Object = CreateObject("ESSdllv20.klasa_racunanje1")
              Dim idF As String = objd_pomF.racunanje_bc1
              Dim id_2zF As String = idF
              If Err.Number <> 0 Then
                Exit Sub
              End If
              Dim myWebRequestVIP00F As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("http://www.licence-server.example/korisnik_ESScad/" & id_2zF & ".txt"), System.Net.HttpWebRequest)
              Dim myWebResponseVIP00F As System.Net.HttpWebResponse = Nothing
              myWebResponseVIP00F = myWebRequestVIP00F.GetResponse()
              If Err.Number = 0 Then
                VIPkorisnik = "DA"
              Else
                VIPkorisnik = "NE"
              End If
              myWebResponseVIP00F.Close()
              myWebRequestVIP00F.Abort()
            End If
          End If
        End If
Line1:
        brojac_puta = 1
      End If
      If VIPkorisnik = "NE" Then
      End If


      Err.Number = 0
      'INICIJALIZACIJA POCETNIH POSTAVKI ESSCADA U PRILAGODBI KORISNICIMA
      Pocetne_postavke()


      'OVO SAMO U ODNOSU NA ZANRMENOVANO STANJE 

      b_crtanje_cijevi = True
      b_crtanje_cijevi_1 = False

      'Prikazivanje forme
      BrxApp.ShowModalDialog(frm_cijev)

      'PROVJERA POSTOJANJA KANALA U TERENU , POTREBNO ZBOG REZULTATA O PROSJEKU I DULJINI KANALA
      provjera_kanala_ESS()

      brojac_puta = brojac_puta + 1

    End If
    Call SetFocus(BrxApp.MainWindow.Handle)
  End Sub

  <CommandMethod("ESScijev1")> _
  Public Shared Sub ESScadCIJEV1()
    If mypalleteWD.Visible = True Then
      'Provjera postavki ESScada 
      On Error Resume Next
      PROVJERI_POSTAVKE_ESSCAD()

      'PROVJERA DALI IMA INTERNETA I NA KOJEM JE SERVERU
      'Prvo se provjerava da li je u pitanju Developer ili ESScad VIP verzija
      On Error Resume Next
      If brojac_puta = 0 Or brojac_puta >= 35 Then
        Err.Number = 0
        Dim usbex As String = USB_Serial2.USBinformacija("USB_SERIAL_LIST_PLACEHOLDER")
        If usbex = "KoRiSnIk" Then
          VIPkorisnik = "DA"
          VIPkorisnik_GEOMODUL = "DA"
          Err.Number = 0
        Else
          Err.Number = 0
          'Oznacava da se nalazi u Lokalnoj mrezi i da ima Server 
          '   U slucaju da ga ima dobivamo trazenu informaciju i u ovisnosti od te informacije onda 
          If POM_SERVER = 1 Then
            Dim prov_licence As String = prov_lic()
            If Err.Number <> 0 Then
              Err.Number = 0
            Else
              If prov_licence = "XXX" Then
              Else
                VIPkorisnik = "DA"
                Err.Number = 0
                GoTo Line1
              End If
            End If
          End If
          'Provjera da li ima Interneta preko Servera 1
          Dim myWebRequestQQ As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("http://www.licence-server.example/notepadA1v18.txt"), System.Net.HttpWebRequest)
          Dim myWebResponseQQ As System.Net.HttpWebResponse = Nothing
          'Provjera da li ima Interneta preko Servera 2
          Dim myWebRequestQW As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("http://www.licence-server.example/notepadA.txt"), System.Net.HttpWebRequest)
          Dim myWebResponseQW As System.Net.HttpWebResponse = Nothing
          'Provjera da li ima fajlova ESSdll v20.1 u sistemu
          Err.Number = 0
          Dim objd_pom As Object = CreateObject("ESSdllv20.klasa_racunanje1")
          Dim id_pomocni As String = objd_pom.racunanje_proba
          If Err.Number <> 0 Then
            MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
            Err.Number = 0
            Exit Sub
          Else
            'Provjera da li ima Interneta preko Servera 2
            Err.Number = 0
            myWebResponseQW = myWebRequestQW.GetResponse()
            If Err.Number <> 0 Then
              MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
              Err.Number = 0
              Exit Sub
            End If
            myWebResponseQW.Close()
            myWebRequestQW.Abort()
            'Provjera da li je ESScad Online ukinut
            Err.Number = 0
            myWebResponseQQ = myWebRequestQQ.GetResponse()
            If Err.Number = 0 Then
              MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
              Err.Number = 0
              Exit Sub
            End If
            myWebResponseQQ.Close()
            myWebRequestQQ.Abort()
            'Provjera da li korisnik u modulu Modeliranje terena nije PRO verzija zatim da li ima Interneta na Serveru 1
            Err.Number = 0
            If VIPkorisnik = "" Then
              Err.Number = 0
              'Dodjeljivanje broja koji predtavlja kod
              Dim objd_pomF As Object = CreateObject("ESSdllv20.klasa_racunanje1")
              Dim idF As String = objd_pomF.racunanje_bc1
              Dim id_2zF As String = idF
              If Err.Number <> 0 Then
                Exit Sub
              End If
              Dim myWebRequestVIP00F As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("http://www.licence-server.example/korisnik_ESScad/" & id_2zF & ".txt"), System.Net.HttpWebRequest)
              Dim myWebResponseVIP00F As System.Net.HttpWebResponse = Nothing
              myWebResponseVIP00F = myWebRequestVIP00F.GetResponse()
              If Err.Number = 0 Then
                VIPkorisnik = "DA"
              Else
                VIPkorisnik = "NE"
              End If
              myWebResponseVIP00F.Close()
              myWebRequestVIP00F.Abort()
            End If
          End If
        End If
Line1:
        brojac_puta = 1
      End If
      If VIPkorisnik = "NE" Then
      End If

      Err.Number = 0
      'INICIJALIZACIJA POCETNIH POSTAVKI ESSCADA U PRILAGODBI KORISNICIMA
      Pocetne_postavke()


      'OVO SAMO U ODNOSU NA ZANRMENOVANO STANJE 

      b_crtanje_cijevi = True
      b_crtanje_cijevi_1 = True

      'Prikazivanje forme
      BrxApp.ShowModalDialog(frm_cijev)

      'PROVJERA POSTOJANJA KANALA U TERENU , POTREBNO ZBOG REZULTATA O PROSJEKU I DULJINI KANALA
      provjera_kanala_ESS()

      brojac_puta = brojac_puta + 1

    End If
    Call SetFocus(BrxApp.MainWindow.Handle)

  End Sub

  <CommandMethod("ESSinsro")> _
  Public Shared Sub ESScadINSRO()
    If mypalleteWD.Visible = True Then

      'Provjera postavki ESScad-a 
      On Error Resume Next
      PROVJERI_POSTAVKE_ESSCAD()

      'PROVJERA DALI IMA INTERNETA I NA KOJEM JE SERVERU
      'Prvo se provjerava da li je u pitanju Developer ili ESScad VIP verzija
      On Error Resume Next
      If brojac_puta = 0 Or brojac_puta >= 35 Then
        Err.Number = 0
        Dim usbex As String = USB_Serial2.USBinformacija("USB_SERIAL_LIST_PLACEHOLDER")
        If usbex = "KoRiSnIk" Then
          VIPkorisnik = "DA"
          VIPkorisnik_GEOMODUL = "DA"
          Err.Number = 0
        Else
          Err.Number = 0
          'Oznacava da se nalazi u Lokalnoj mrezi i da ima Server 
          '   U slucaju da ga ima dobivamo trazenu informaciju i u ovisnosti od te informacije onda 
          If POM_SERVER = 1 Then
            Dim prov_licence As String = prov_lic()
            If Err.Number <> 0 Then
              Err.Number = 0
            Else
              If prov_licence = "XXX" Then
              Else
                VIPkorisnik = "DA"
                Err.Number = 0
                GoTo Line1
              End If
            End If
          End If
          'Provjera da li ima Interneta preko Servera 1
          Dim myWebRequestQQ As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("http://www.licence-server.example/notepadA1v18.txt"), System.Net.HttpWebRequest)
          Dim myWebResponseQQ As System.Net.HttpWebResponse = Nothing
          'Provjera da li ima Interneta preko Servera 2
          Dim myWebRequestQW As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("http://www.licence-server.example/notepadA.txt"), System.Net.HttpWebRequest)
          Dim myWebResponseQW As System.Net.HttpWebResponse = Nothing
          'Provjera da li ima fajlova ESSdll v20.1 u sistemu
          Err.Number = 0
          Dim objd_pom As Object = CreateObject("ESSdllv20.klasa_racunanje1")
          Dim id_pomocni As String = objd_pom.racunanje_proba
          If Err.Number <> 0 Then
            MsgBox("Nepotpuna instalacija aplikacije", , "ESScad")
            Err.Number = 0
            Exit Sub
          Else
            'Provjera da li ima Interneta preko Servera 2
            Err.Number = 0
            myWebResponseQW = myWebRequestQW.GetResponse()
            If Err.Number <> 0 Then
              MsgBox("ESScad Online nije u mogućnosti pronaći internet vezu", , "ESScad - Upozorenje")
              Err.Number = 0
              Exit Sub
            End If
            myWebResponseQW.Close()
            myWebRequestQW.Abort()
            'Provjera da li je ESScad Online ukinut
            Err.Number = 0
            myWebResponseQQ = myWebRequestQQ.GetResponse()
            If Err.Number = 0 Then
              MsgBox("Trenutna verzija ESScad-a je ukinuta, potrebno je preuzeti novu verziju!", , "ESScad - Upozorenje")
              Err.Number = 0
              Exit Sub
            End If
            myWebResponseQQ.Close()
            myWebRequestQQ.Abort()
            'Provjera da li korisnik u modulu Modeliranje terena nije PRO verzija zatim da li ima Interneta na Serveru 1
            Err.Number = 0
            If VIPkorisnik = "" Then
              Err.Number = 0
              'Dodjeljivanje broja koji predtavlja kod
              Dim objd_pomF As Object = CreateObject("ESSdllv20.klasa_racunanje1")
              Dim idF As String = objd_pomF.racunanje_bc1
              Dim id_2zF As String = idF
              If Err.Number <> 0 Then
                Exit Sub
              End If
              Dim myWebRequestVIP00F As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("http://www.licence-server.example/korisnik_ESScad/" & id_2zF & ".txt"), System.Net.HttpWebRequest)
              Dim myWebResponseVIP00F As System.Net.HttpWebResponse = Nothing
              myWebResponseVIP00F = myWebRequestVIP00F.GetResponse()
              If Err.Number = 0 Then
                VIPkorisnik = "DA"
              Else
                VIPkorisnik = "NE"
              End If
              myWebResponseVIP00F.Close()
              myWebRequestVIP00F.Abort()
            End If
          End If
        End If
Line1:
        brojac_puta = 1
      End If
      If VIPkorisnik = "NE" Then
      End If

      Err.Number = 0
      'INICIJALIZACIJA POCETNIH POSTAVKI ESSCADA U PRILAGODBI KORISNICIMA
      Pocetne_postavke()

      'ZA KORIŠTENJE ESSkanala OBVEZNO JE DODAVANJE 3D TERENA U MEMORIJU
      Dim doc As Bricscad.ApplicationServices.Document
      'Pokazivanje dokumenta koji je trenutno aktivan
      doc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
      If ESS_3D_TEREN = 1 Then
        If doc.Name <> ime_dwga_3d_PT And doc.Name <> ime_dwga_3d_UT Then
          MsgBox("Potrebno je dodati 3d teren u memoriju, pritisnite na naredbu osviježi sve ili isključite 3d teren!", , "ESScad - Upozorenje")
          Exit Sub
        End If
      End If

      INSERTIRANJE_ro = 1
      frm_insro.Button6.Enabled = False
      frm_insro.CheckBox3.Enabled = False
      frm_insro.CheckBox3.Checked = False

      'Prikazivanje forme
      BrxApp.ShowModalDialog(frm_insro)

      'PROVJERA POSTOJANJA KANALA U TERENU , POTREBNO ZBOG REZULTATA O PROSJEKU I DULJINI KANALA
      provjera_kanala_ESS()

      brojac_puta = brojac_puta + 1

    End If
    Call SetFocus(BrxApp.MainWindow.Handle)
  End Sub
End Class
