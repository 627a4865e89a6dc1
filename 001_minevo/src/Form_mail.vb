Imports System.Net.Mail

''' <summary>
''' ESSregO: the registration request. The user's name, company, e-mail, phone and note go by
''' mail, with the program's version and this computer's code (the one the licence server knows
''' users by, when the installation gives it), to the registration address. The mail server and
''' the address are settings ("ESScad", "Registracija": SMTP, SMTPport, Adresa); without them the
''' mail goes to this machine's own server. Sending registers nothing by itself.
''' </summary>
Public Class Form_mail

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If TextBox1.Text = "" Or TextBox3.Text = "" Then
            MsgBox("Upisite ime i e-mail adresu!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
            Exit Sub
        End If

        Dim kod As String = ""
        Try
            kod = CreateObject("ESSdllv20.klasa_racunanje1").racunanje_bc1
        Catch ex As Exception
        End Try

        Dim tekst As String = "Ime i prezime: " & TextBox1.Text & vbCrLf &
            "Tvrtka: " & TextBox2.Text & vbCrLf &
            "E-mail: " & TextBox3.Text & vbCrLf &
            "Telefon: " & TextBox4.Text & vbCrLf &
            "Kod racunala: " & kod & vbCrLf &
            "Napomena: " & TextBox5.Text & vbCrLf
        Try
            Using poruka As New MailMessage(TextBox3.Text, GetSetting("ESScad", "Registracija", "Adresa", "registracija@localhost"), "Registracija ESScad v" & ESSCAD_VERZIJA, tekst)
                Using posluzitelj As New SmtpClient(GetSetting("ESScad", "Registracija", "SMTP", "localhost"), CInt(GetSetting("ESScad", "Registracija", "SMTPport", "25")))
                    posluzitelj.Send(poruka)
                End Using
            End Using
        Catch ex As Exception
            MsgBox("Zahtjev nije poslan: " & ex.Message, MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
            Exit Sub
        End Try
        MsgBox("Zahtjev za registraciju je poslan!", MsgBoxStyle.OkOnly, "ESScad")
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

End Class
