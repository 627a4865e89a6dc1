Imports System.Globalization
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' ESSgeowms: a map background from a WMS server. The user gives the server's address, the layer
''' and the coordinate system, then the area in the drawing: the first corner, and the second with
''' the rectangle jig Class_geo. The map of that area is asked for with a GetMap request (WMS
''' 1.1.1, PNG as wide as NumericUpDown1, as high as the area's proportion gives), saved beside
''' the drawing and put in it as a raster image on layer ESS_WMS, at the bottom of the draw order.
''' </summary>
Public Class Form_wms

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If TextBox1.Text = "" Or TextBox2.Text = "" Then
            MsgBox("Upisite adresu WMS servera i sloj!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
            Exit Sub
        End If
        Me.Hide()

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim prva As PromptPointResult = doc.Editor.GetPoint(New PromptPointOptions(vbLf & "Prva tocka :"))
        If prva.Status <> PromptStatus.OK Then Exit Sub
        posalji_tocku_kvadrat = prva.Value
        Dim jig As New Class_geo
        jig.StartJig()
        If identifikator_kvadrat = 0 Then Exit Sub
        Dim minx As Double = Math.Min(posalji_tocku_kvadrat.X, vrati_tocku_kvadrat.X)
        Dim miny As Double = Math.Min(posalji_tocku_kvadrat.Y, vrati_tocku_kvadrat.Y)
        Dim maxx As Double = Math.Max(posalji_tocku_kvadrat.X, vrati_tocku_kvadrat.X)
        Dim maxy As Double = Math.Max(posalji_tocku_kvadrat.Y, vrati_tocku_kvadrat.Y)
        If maxx - minx <= 0 Or maxy - miny <= 0 Then Exit Sub

        Dim sirina As Integer = NumericUpDown1.Value
        Dim visina As Integer = Math.Max(1, Math.Round(sirina * (maxy - miny) / (maxx - minx)))
        Dim ic As CultureInfo = CultureInfo.InvariantCulture
        Dim adresa As String = TextBox1.Text & If(InStr(TextBox1.Text, "?") = 0, "?", "&") &
            "SERVICE=WMS&VERSION=1.1.1&REQUEST=GetMap&LAYERS=" & Uri.EscapeDataString(TextBox2.Text) &
            "&STYLES=&SRS=" & Uri.EscapeDataString(TextBox3.Text) &
            "&BBOX=" & minx.ToString(ic) & "," & miny.ToString(ic) & "," & maxx.ToString(ic) & "," & maxy.ToString(ic) &
            "&WIDTH=" & sirina & "&HEIGHT=" & visina & "&FORMAT=image/png"

        ' The image is kept beside the drawing, or in the temporary folder for an unsaved one.
        Dim mapa As String = IO.Path.GetDirectoryName(doc.Name)
        If mapa = "" Then mapa = IO.Path.GetTempPath()
        Dim ime As String = "ESS_WMS_" & Timedate()
        Dim datoteka As String = IO.Path.Combine(mapa, ime & ".png")
        Try
            Using klijent As New Net.WebClient
                Dim podaci() As Byte = klijent.DownloadData(adresa)
                ' A server that cannot answer sends its error as XML instead of the image.
                If Not LCase(klijent.ResponseHeaders("Content-Type")).StartsWith("image") Then
                    MsgBox("WMS server nije poslao sliku: " & System.Text.Encoding.UTF8.GetString(podaci), MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                    Exit Sub
                End If
                IO.File.WriteAllBytes(datoteka, podaci)
            End Using
        Catch ex As Exception
            MsgBox("WMS server nije dostupan: " & ex.Message, MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
            Exit Sub
        End Try

        kreiraj_lejer("ESS_WMS")
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim id_rjecnika As ObjectId = RasterImageDef.GetImageDictionary(db)
            If id_rjecnika.IsNull Then id_rjecnika = RasterImageDef.CreateImageDictionary(db)
            Dim rjecnik As DBDictionary = tr.GetObject(id_rjecnika, OpenMode.ForWrite)
            Dim definicija As New RasterImageDef
            definicija.SourceFileName = datoteka
            definicija.Load()
            Dim id_definicije As ObjectId = rjecnik.SetAt(ime, definicija)
            tr.AddNewlyCreatedDBObject(definicija, True)

            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim slika As New RasterImage
            slika.SetDatabaseDefaults(db)
            slika.ImageDefId = id_definicije
            slika.Orientation = New CoordinateSystem3d(New Point3d(minx, miny, 0), New Vector3d(maxx - minx, 0, 0), New Vector3d(0, maxy - miny, 0))
            slika.ShowImage = True
            slika.Layer = "ESS_WMS"
            ms.AppendEntity(slika)
            tr.AddNewlyCreatedDBObject(slika, True)
            slika.AssociateRasterDef(definicija)

            Dim redoslijed As DrawOrderTable = tr.GetObject(ms.DrawOrderTableId, OpenMode.ForWrite)
            redoslijed.MoveToBottom(New ObjectIdCollection(New ObjectId() {slika.ObjectId}))
            tr.Commit()
        End Using
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

End Class
