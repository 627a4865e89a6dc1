Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' ESSIMKTKN: imports surveyed KT/KN points (ground or cover level and invert level) from a text
''' file as an underlay. Each row is "naziv x y KT [KN]", the fields apart by spaces, tabs or ";",
''' decimals with "." or ",". Each point becomes a POINT at (x, y, KT) with its KT as a text on
''' layer ESS_KT (so the terrain commands and the height pick of the manhole dialog can use them),
''' and its KN, when given, as a text below it on layer ESS_KN. Rows that are not points are
''' skipped.
''' </summary>
Public Class frm_import_kt

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        OpenFileDialog1.FileName = ""
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then TextBox1.Text = OpenFileDialog1.FileName
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If TextBox1.Text = "" Then
            MsgBox("Odaberite datoteku s tockama!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
            Exit Sub
        End If
        Dim retci() As String
        Try
            retci = IO.File.ReadAllLines(TextBox1.Text)
        Catch ex As Exception
            MsgBox("Datoteku nije moguce procitati!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
            Exit Sub
        End Try
        Me.Hide()

        Pocetne_postavke()
        Dim multiplikator As Integer = 100
        If ESS_SIT = "m" Then multiplikator = 1
        Dim visina As Double = 0.18 * ESS_V_TEKSTA * multiplikator
        kreiraj_lejer("ESS_KT")
        kreiraj_lejer("ESS_KN")

        Dim broj_tocaka As Integer = 0
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            For Each redak As String In retci
                Dim polja() As String = redak.Split(New Char() {" "c, ControlChars.Tab, ";"c}, StringSplitOptions.RemoveEmptyEntries)
                If polja.Length < 4 Then Continue For
                Dim brojevi As New List(Of Double)
                For i = 1 To Math.Min(polja.Length - 1, 4)
                    Dim broj As Double
                    If Not Double.TryParse(polja(i).Replace(",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, broj) Then Exit For
                    brojevi.Add(broj)
                Next
                If brojevi.Count < 3 Then Continue For

                Dim tocka As New DBPoint
                tocka.Position = New Point3d(brojevi(0), brojevi(1), brojevi(2))
                dodaj(tr, ms, tocka, "ESS_KT")
                dodaj(tr, ms, tekst(Format(brojevi(2), "0.00"), New Point3d(brojevi(0), brojevi(1), brojevi(2)), visina), "ESS_KT")
                If brojevi.Count > 3 Then
                    dodaj(tr, ms, tekst(Format(brojevi(3), "0.00"), New Point3d(brojevi(0), brojevi(1) - 1.5 * visina, brojevi(3)), visina), "ESS_KN")
                End If
                broj_tocaka += 1
            Next
            tr.Commit()
        End Using
        doc.Editor.WriteMessage(vbLf & "Uvezeno tocaka: " & broj_tocaka & vbLf)
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    Private Sub dodaj(ByVal tr As Transaction, ByVal ms As BlockTableRecord, ByVal ent As Entity, ByVal lejer As String)
        ent.SetDatabaseDefaults()
        ent.Layer = lejer
        ms.AppendEntity(ent)
        tr.AddNewlyCreatedDBObject(ent, True)
    End Sub

    Private Function tekst(ByVal sadrzaj As String, ByVal tocka As Point3d, ByVal visina As Double) As DBText
        Dim t As New DBText
        t.TextString = sadrzaj
        t.Position = tocka
        t.Height = visina
        Return t
    End Function

End Class
