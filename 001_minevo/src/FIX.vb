Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' ESSfixkanal: repairs the channel records provjera_kanala_ESS finds broken. A channel's list
''' ("ESScad_KANAL" and the number: manhole, pipe, manhole, ...) is made again from the drawing:
''' a pipe runs from its manhole back to the one before it (kanal), so from the manhole at the end
''' of its first pipe, each pipe of the channel (field 22) that ends at the last manhole, then the
''' manhole at its start; a rotated channel's list runs the other way. The channels whose list
''' differs from that are listed, and Popravi writes theirs.
''' </summary>
Public Class FIX

    Private ispravne_liste As New Dictionary(Of String, String)

    Private Sub FIX_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ListBox1.Items.Clear()
        ispravne_liste.Clear()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForRead)
            For Each id As ObjectId In lt
                Dim ime As String = CType(tr.GetObject(id, OpenMode.ForRead), LayerTableRecord).Name
                If Strings.Left(ime, 10) = "ESS_KANAL_" AndAlso IsNumeric(Mid(ime, 11)) Then
                    Dim broj_s As String = Mid(ime, 11)
                    Dim lista As String = lista_iz_crteza(broj_s)
                    If lista <> "" And lista <> crtanje_uzduznog_module.VRATI_SUMU_OIBOVA(broj_s) Then
                        ispravne_liste.Add(broj_s, lista)
                        ListBox1.Items.Add("Kanal " & broj_s)
                    End If
                End If
            Next
            tr.Commit()
        End Using
        Button1.Enabled = ispravne_liste.Count > 0
        If ispravne_liste.Count = 0 Then Label1.Text = "Zapisi svih kanala su ispravni."
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        For Each kanal As KeyValuePair(Of String, String) In ispravne_liste
            If crtanje_uzduznog_module.VRATI_SUMU_OIBOVA(kanal.Key) = "0;0;0" Then
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Module2.krug_s_podacima(tr, "ESScad_KANAL" & kanal.Key, {kanal.Value})
                    tr.Commit()
                End Using
            Else
                promjeni_podatke_u_krugu_rekonekt(kanal.Key, kanal.Value)
            End If
        Next
        MsgBox("Ispravljeni su zapisi " & ispravne_liste.Count & " kanala.", MsgBoxStyle.OkOnly, "ESScad")
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The list of channel broj_s as its pipes and manholes lie in the drawing; "" when it makes
    ''' no manhole, pipe, manhole run.
    ''' </summary>
    Private Function lista_iz_crteza(ByVal broj_s As String) As String
        Dim okna As New List(Of Tuple(Of String, Point3d))
        Dim cijevi As New List(Of Tuple(Of String, Point3d, Point3d))
        Dim filList(0) As TypedValue
        filList(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
        Dim psr As PromptSelectionResult = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(New SelectionFilter(filList))
        If psr.Status <> PromptStatus.OK Then Return ""
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In psr.Value.GetObjectIds()
                Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
                Dim podatak() As String = Module2.procitaj_xdata(ent, "ESScad")
                If TypeOf ent Is BlockReference And podatak(2) = "REVIZIJSKO OKNO" Then okna.Add(Tuple.Create(podatak(1), CType(ent, BlockReference).Position))
                If TypeOf ent Is Line And podatak(2) = "CIJEV" And podatak(22) = broj_s Then cijevi.Add(Tuple.Create(podatak(1), CType(ent, Line).EndPoint, CType(ent, Line).StartPoint))
            Next
            tr.Commit()
        End Using

        ' The writers put pipe ends on the manholes' insertion points.
        Dim blizu = Function(a As Point3d, b As Point3d) Math.Sqrt((a.X - b.X) ^ 2 + (a.Y - b.Y) ^ 2) < 0.001
        ' The first pipe is the one no other pipe of the channel ends at.
        Dim cijev = cijevi.FirstOrDefault(Function(c) Not cijevi.Any(Function(d) blizu(d.Item3, c.Item2)))
        If cijev Is Nothing Then Return ""
        Dim okno = okna.FirstOrDefault(Function(o) blizu(o.Item2, cijev.Item2))
        If okno Is Nothing Then Return ""
        Dim lista As New List(Of String) From {okno.Item1}
        Do
            Dim kraj As Point3d = okno.Item2
            cijev = cijevi.FirstOrDefault(Function(c) blizu(c.Item2, kraj) And Not lista.Contains(c.Item1))
            If cijev Is Nothing Then Exit Do
            Dim kraj_cijevi As Point3d = cijev.Item3
            okno = okna.FirstOrDefault(Function(o) blizu(o.Item2, kraj_cijevi))
            If okno Is Nothing Then Exit Do
            lista.Add(cijev.Item1)
            lista.Add(okno.Item1)
        Loop
        If lista.Count < 3 Then Return ""
        If UTVRDIVANJE_FLIP_KANALA(broj_s) = "1" Then lista.Reverse()
        Return String.Join(";", lista)
    End Function

End Class
