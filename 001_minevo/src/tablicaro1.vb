Imports ess_v20_1
Partial Class tablicaro1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the lists from the drawing, one row per manhole: ListView1 its name, ListBox1 its
    ''' cover level KT, ListBox2 "shape;size;cover size;cover class;cover material;block;
    ''' rotation;x;y;KT;KN" (the records hold no cover, "-"), ListBox3 to ListBox8 its pipes c1 to
    ''' c6, the ones leaving it first, as "height above the floor KD;direction from the manhole;
    ''' degrees;DN;layer", "0" where there is none.
    ''' </summary>
    Private Sub tablicaro1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim doc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim filList() = {New Teigha.DatabaseServices.TypedValue(Teigha.DatabaseServices.DxfCode.ExtendedDataRegAppName, "ESScad"), New Teigha.DatabaseServices.TypedValue(Teigha.DatabaseServices.DxfCode.Start, "INSERT")}
        Dim psr = doc.Editor.SelectAll(New Bricscad.EditorInput.SelectionFilter(filList))
        If psr.Status <> Bricscad.EditorInput.PromptStatus.OK Then Exit Sub
        Using tr = doc.Database.TransactionManager.StartTransaction
            For Each id In psr.Value.GetObjectIds
                Dim okno As Teigha.DatabaseServices.BlockReference = tr.GetObject(id, Teigha.DatabaseServices.OpenMode.ForRead)
                Dim p() As String = procitaj_xdata(okno, "ESScad")
                If p(2) <> "REVIZIJSKO OKNO" Then Continue For
                Dim velicina As String = p(11) & "x" & p(12)
                If p(17) = "OKRUGLO" Then velicina = "fi" & p(11)
                Dim blok As String = CType(tr.GetObject(okno.BlockTableRecord, Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.BlockTableRecord).Name
                ListView1.Items.Add(p(5))
                ListBox1.Items.Add(tekst_u_broj(p(7)).ToString)
                ListBox2.Items.Add(String.Join(";", {p(17), velicina, "-", "-", "-", blok, okno.Rotation.ToString, okno.Position.X.ToString, okno.Position.Y.ToString, tekst_u_broj(p(7)).ToString, tekst_u_broj(p(9)).ToString}))
                ' The pipes before the manhole in its channels' lists leave it toward the outlet (c1,
                ' "0" when none does), the ones after it come in.
                Dim spojevi As New List(Of String)
                For Each izlaz In {True, False}
                    If izlaz = False And spojevi.Count = 0 Then spojevi.Add("0")
                    For Each kanal As String In p(22).Split(";"c)
                        Dim cijev_id = nadi_objekt_kanala(If(izlaz, crtanje_uzduznog_module.oib_cijevi_prije(p(1), kanal), crtanje_uzduznog_module.oib_cijevi_poslije(p(1), kanal)))
                        If cijev_id = Teigha.DatabaseServices.ObjectId.Null Then Continue For
                        Dim linija As Teigha.DatabaseServices.Line = tr.GetObject(cijev_id, Teigha.DatabaseServices.OpenMode.ForRead)
                        Dim drugi = linija.EndPoint
                        If linija.EndPoint.DistanceTo(okno.Position) < linija.StartPoint.DistanceTo(okno.Position) Then drugi = linija.StartPoint
                        Dim kut As Double = New Teigha.Geometry.Point2d(okno.Position.X, okno.Position.Y).GetVectorTo(New Teigha.Geometry.Point2d(drugi.X, drugi.Y)).Angle
                        Dim visina As Double = vrati_kotu_uljeva_ili_izljeva(p(1), linija.Layer, If(izlaz, "KN", "KU")) - tekst_u_broj(p(24))
                        spojevi.Add(Math.Round(visina, 2) & ";" & kut & ";" & Format(kut * 180 / Math.PI, "0") & ";" & procitaj_xdata(linija, "ESScad")(5) & ";" & linija.Layer)
                    Next
                Next
                Dim liste() = {ListBox3, ListBox4, ListBox5, ListBox6, ListBox7, ListBox8}
                For i = 0 To 5
                    liste(i).Items.Add(If(i < spojevi.Count, spojevi(i), "0"))
                Next
            Next
            tr.Commit()
        End Using
    End Sub
End Class
