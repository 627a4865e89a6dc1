Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Public Class Form_pop1

    ''' <summary>
    ''' PUBLIC_POPRECNI_NAREDBA_INT picks the job: 0 draws the installation as a polyline, 1 as a
    ''' line through two 3D points, 2 turns a picked line or polyline into an installation polyline.
    ''' The result goes on layer "CP_INST_" &amp; name with "ESScad_INSTALACIJE" XData holding the DN
    ''' in slot 1, as poprecni reads it. A polyline's Elevation is the burial depth below the
    ''' terrain (cm in the dialog, m in the drawing); a line keeps the levels of its points.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Dim ime_lejera As String = "CP_INST_" & ComboBox1.Text
        Dim instalacija As Entity = Nothing
        Dim nova As Boolean = True

        Me.Hide()
        kreiraj_lejer(ime_lejera)

        Using tr As Transaction = db.TransactionManager.StartTransaction()

            If PUBLIC_POPRECNI_NAREDBA_INT = 0 Then
                Dim poly As New Polyline
                Dim broj_tocaka As Integer = 0
                Dim opcije As New PromptPointOptions(vbLf & "Prva tocka instalacije: ")
                Dim rezultat As PromptPointResult = ed.GetPoint(opcije)
                ' Points are added until the prompt is left with ESC.
                Do While rezultat.Status = PromptStatus.OK
                    poly.AddVertexAt(broj_tocaka, New Point2d(rezultat.Value.X, rezultat.Value.Y), 0, 0, 0)
                    broj_tocaka = broj_tocaka + 1
                    opcije = New PromptPointOptions(vbLf & "Sljedeca tocka instalacije <ESC za kraj>: ")
                    opcije.UseBasePoint = True
                    opcije.BasePoint = rezultat.Value
                    rezultat = ed.GetPoint(opcije)
                Loop
                If broj_tocaka > 1 Then instalacija = poly
            End If

            If PUBLIC_POPRECNI_NAREDBA_INT = 1 Then
                Dim rezultat1 As PromptPointResult = ed.GetPoint(New PromptPointOptions(vbLf & "Pocetna tocka instalacije: "))
                If rezultat1.Status = PromptStatus.OK Then
                    Dim opcije2 As New PromptPointOptions(vbLf & "Krajnja tocka instalacije: ")
                    opcije2.UseBasePoint = True
                    opcije2.BasePoint = rezultat1.Value
                    Dim rezultat2 As PromptPointResult = ed.GetPoint(opcije2)
                    If rezultat2.Status = PromptStatus.OK Then instalacija = New Line(rezultat1.Value, rezultat2.Value)
                End If
            End If

            If PUBLIC_POPRECNI_NAREDBA_INT = 2 Then
                Dim opcije3 As New PromptEntityOptions(vbLf & "Oznacite instalaciju ili objekt: ")
                opcije3.SetRejectMessage(vbLf & "Oznacite liniju ili polyliniju.")
                opcije3.AddAllowedClass(GetType(Line), True)
                opcije3.AddAllowedClass(GetType(Polyline), True)
                Dim rezultat3 As PromptEntityResult = ed.GetEntity(opcije3)
                If rezultat3.Status = PromptStatus.OK Then
                    Dim objekt As Entity = tr.GetObject(rezultat3.ObjectId, OpenMode.ForWrite)
                    If TypeOf objekt Is Line Then
                        ' A line is replaced by a polyline through its end points.
                        Dim linija As Line = objekt
                        Dim poly As New Polyline
                        poly.AddVertexAt(0, New Point2d(linija.StartPoint.X, linija.StartPoint.Y), 0, 0, 0)
                        poly.AddVertexAt(1, New Point2d(linija.EndPoint.X, linija.EndPoint.Y), 0, 0, 0)
                        linija.Erase()
                        instalacija = poly
                    Else
                        instalacija = objekt
                        nova = False
                    End If
                End If
            End If

            If instalacija IsNot Nothing Then
                registriraj_aplikaciju(tr, "ESScad_INSTALACIJE")
                instalacija.Layer = ime_lejera
                If TypeOf instalacija Is Polyline Then CType(instalacija, Polyline).Elevation = -NumericUpDown1.Value / 100
                If nova = True Then
                    Dim prostor As BlockTableRecord = tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
                    prostor.AppendEntity(instalacija)
                    tr.AddNewlyCreatedDBObject(instalacija, True)
                End If
                instalacija.XData = New ResultBuffer(New TypedValue(1001, "ESScad_INSTALACIJE"), New TypedValue(1000, NumericUpDown2.Value.ToString))
            End If

            tr.Commit()
        End Using

        Me.Close()
    End Sub

End Class
