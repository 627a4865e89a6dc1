Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Crtaj (ESScijev, ESScijev1): the user picks the pipe's start and end, and the pipe, on the
    ''' current layer and in no channel (field 22 "#"), gets the dialog's record (kanal.upisi_cijev):
    ''' manufacturer, material, DN, SN, type, slope, unit, wall and ID/OD. ESScijev1 goes on from
    ''' each end to the next until Esc. Spremi (ESSspec on a pipe): the pipe's record takes the
    ''' same values, the rest kept, its labels are drawn again and its profiles follow. The SN and
    ''' type stay in G_PODATAK_4_CI and G_PODATAK_5_CI; when drawing, the label choices go to the
    ''' palette.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Not IsNumeric(ComboBox3.Text) Then
            MsgBox("Krivo ste upisali promjer cijevi!", , "ESScad - Upozorenje")
            Exit Sub
        End If

        Dim proizvodac As String = ComboBox1.Text
        If proizvodac = "" Then proizvodac = "#"
        Dim tip As String = "0"
        If RadioButton2.Checked = True Then tip = "1"
        If RadioButton3.Checked = True Then tip = "2"
        Dim refID As String = "ID"
        If RadioButton5.Checked = True Then refID = "OD"
        G_PODATAK_4_CI = NumericUpDown1.Value.ToString
        G_PODATAK_5_CI = tip
        If b_crtanje_cijevi = True Then
            mypalleteWD.CheckBox3.Checked = CheckBox1.Checked
            mypalleteWD.CheckBox4.Checked = CheckBox2.Checked
            mypalleteWD.CheckBox5.Checked = CheckBox3.Checked
        End If
        Me.Hide()

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim podatak(30) As String
        If b_crtanje_cijevi = True Then
            For i = 0 To 30
                podatak(i) = "#"
            Next
            podatak(2) = "CIJEV"
            podatak(9) = ESS_SIT
        Else
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                podatak = Module2.procitaj_xdata(tr.GetObject(Specifikacija_id, OpenMode.ForRead), "ESScad")
                tr.Commit()
            End Using
        End If
        podatak(3) = proizvodac
        podatak(4) = ComboBox2.Text
        podatak(5) = ComboBox3.Text
        podatak(6) = NumericUpDown1.Value.ToString
        podatak(7) = tip
        podatak(8) = NumericUpDown2.Value.ToString
        podatak(29) = NumericUpDown3.Value.ToString
        podatak(30) = refID

        If b_crtanje_cijevi = False Then
            Dim tocka_p, tocka_k As Point3d
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim cijev As Line = tr.GetObject(Specifikacija_id, OpenMode.ForWrite)
                For i = 3 To 30
                    Module2.upisi_podatak(cijev, "ESScad", i, podatak(i))
                Next
                tocka_p = cijev.StartPoint
                tocka_k = cijev.EndPoint
                tr.Commit()
            End Using
            If brisi_tekst_cijevi_rekonekt(layer_specifikacija_public, podatak(1)) Then
                crtaj_tekst_cijevi_rekonekt(layer_specifikacija_public, podatak(1), podatak(5), podatak(9), tocka_p, tocka_k, podatak(8))
            End If
            crtanje_uzduznog_module.PROMJENA_DIMENZIJE_CIJEVI_U_UZDUZNOM_PRESJEKU(podatak(1), layer_specifikacija_public, podatak(5), refID, podatak(29))
            Exit Sub
        End If

        provjera_GL_lejera()
        LEJER_GL_OBJEKTA = strLejer
        Dim ppr As PromptPointResult = doc.Editor.GetPoint(New PromptPointOptions(vbLf & "Pocetna tocka cijevi:"))
        If ppr.Status <> PromptStatus.OK Then Exit Sub
        Dim pocetak As New Point3d(ppr.Value.X, ppr.Value.Y, 0)
        Dim redni As Integer = 0
        Do
            Dim ppo As New PromptPointOptions(vbLf & "Krajnja tocka cijevi:")
            ppo.UseBasePoint = True
            ppo.BasePoint = pocetak
            ppr = doc.Editor.GetPoint(ppo)
            If ppr.Status <> PromptStatus.OK Then Exit Do
            Dim kraj As New Point3d(ppr.Value.X, ppr.Value.Y, 0)
            redni += 1
            podatak(1) = "C" & Timedate() & redni
            kanal.upisi_cijev(pocetak, kraj, podatak)
            pocetak = kraj
        Loop While b_crtanje_cijevi_1 = True
    End Sub

End Class
