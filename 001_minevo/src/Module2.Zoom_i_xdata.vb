Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Module Module2

    ''' <summary>
    ''' Zooms to the manholes and pipes of a channel: every ESScad object on layer lejer
    ''' ("ESS_KANAL_" and the channel number). The profile lies on the same layer but carries no
    ''' ESScad data, so it is left out. A layer with no such object leaves the view as it is.
    ''' </summary>
    Public Sub ZOOM_NA_KANAL(ByVal lejer As String)
        Dim filList(1) As TypedValue
        filList(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
        filList(1) = New TypedValue(DxfCode.LayerName, lejer)
        zumiraj_na_objekte(New SelectionFilter(filList))
    End Sub

    ''' <summary>
    ''' Zooms to the longitudinal profile of a channel: the objects on layer lejer tagged with
    ''' the profile's lejer_N (pointer) or lejer_P (lines, texts, level markers) data, the same
    ''' selection bris_uzduzni erases.
    ''' </summary>
    Public Sub ZOOM_NA_UZDUZNI(ByVal lejer As String)
        Dim filList(4) As TypedValue
        filList(0) = New TypedValue(DxfCode.Operator, "<or")
        filList(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, lejer & "_N")
        filList(2) = New TypedValue(DxfCode.ExtendedDataRegAppName, lejer & "_P")
        filList(3) = New TypedValue(DxfCode.Operator, "or>")
        filList(4) = New TypedValue(DxfCode.LayerName, lejer)
        zumiraj_na_objekte(New SelectionFilter(filList))
    End Sub

    ''' <summary>
    ''' Turns a channel off: its layer and its text layers (_T_CIJEVI, _T_RO, _T_RO1) are switched
    ''' off, and an invisible "ElneVo_UGASEN" circle marks the channel, which the palette list
    ''' shows with the switched-off picture (status 2).
    ''' </summary>
    Public Sub GASI_KANAL(ByVal lejer As String)
        promjena_vidljivosti_kanala(lejer, True)
    End Sub

    ''' <summary>
    ''' Turns a channel on again: the reverse of GASI_KANAL. The "ElneVo_UGASEN" marker is erased,
    ''' so the palette shows the channel with or without its profile again.
    ''' </summary>
    Public Sub PALI_KANAL(ByVal lejer As String)
        promjena_vidljivosti_kanala(lejer, False)
    End Sub

    Private Sub promjena_vidljivosti_kanala(ByVal lejer As String, ByVal ugasi As Boolean)
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim mydb As Database = doc.Database
        Dim ed As Editor = doc.Editor
        ' The channel number is the layer name without "ESS_KANAL_".
        Dim broj_kanala As String = Right(lejer, lejer.Length - 10)

        Using Tr_ As Transaction = mydb.TransactionManager.StartTransaction

            Dim lt As LayerTable = Tr_.GetObject(mydb.LayerTableId, OpenMode.ForRead)
            For Each ime_lejera As String In {lejer, lejer & "_T_CIJEVI", lejer & "_T_RO", lejer & "_T_RO1"}
                If lt.Has(ime_lejera) Then
                    Dim ltr As LayerTableRecord = Tr_.GetObject(lt(ime_lejera), OpenMode.ForWrite)
                    ltr.IsOff = ugasi
                End If
            Next

            Dim filList(1) As TypedValue
            filList(0) = New TypedValue(DxfCode.Start, "Circle,")
            filList(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ElneVo_UGASEN" & broj_kanala)
            Dim acPSR As PromptSelectionResult = ed.SelectAll(New SelectionFilter(filList))

            If ugasi = False Then
                If acPSR.Status = PromptStatus.OK Then
                    For Each id As ObjectId In acPSR.Value.GetObjectIds
                        Dim krug As Entity = Tr_.GetObject(id, OpenMode.ForWrite)
                        krug.Erase()
                    Next
                End If
            ElseIf acPSR.Status <> PromptStatus.OK And lt.Has(lejer) Then
                krug_s_podacima(Tr_, "ElneVo_UGASEN" & broj_kanala, {broj_kanala})
            End If

            Tr_.Commit()
        End Using

        ispuni_listview_kanalima()
    End Sub

    ''' <summary>
    ''' Sets the view on the area of the selected objects (line ends, block, text and circle
    ''' positions), with a tenth of its size as margin. Nothing selected leaves the view.
    ''' </summary>
    Private Sub zumiraj_na_objekte(ByVal filter As SelectionFilter)
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim tocke As New List(Of Point3d)

        Dim acPSR As PromptSelectionResult = ed.SelectAll(filter)
        If acPSR.Status <> PromptStatus.OK Then Exit Sub

        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction
            For Each id As ObjectId In acPSR.Value.GetObjectIds
                Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
                If TypeOf ent Is Line Then
                    tocke.Add(CType(ent, Line).StartPoint)
                    tocke.Add(CType(ent, Line).EndPoint)
                End If
                If TypeOf ent Is BlockReference Then tocke.Add(CType(ent, BlockReference).Position)
                If TypeOf ent Is DBText Then tocke.Add(CType(ent, DBText).Position)
                If TypeOf ent Is Circle Then tocke.Add(CType(ent, Circle).Center)
            Next
            tr.Commit()
        End Using
        If tocke.Count = 0 Then Exit Sub

        Dim min_x As Double = tocke.Min(Function(t) t.X)
        Dim max_x As Double = tocke.Max(Function(t) t.X)
        Dim min_y As Double = tocke.Min(Function(t) t.Y)
        Dim max_y As Double = tocke.Max(Function(t) t.Y)
        ' A single point (or a straight run along one axis) still gets a visible window.
        Dim sirina As Double = Math.Max(max_x - min_x, max_y - min_y) * 0.1 + 1

        Dim pogled As ViewTableRecord = ed.GetCurrentView()
        pogled.CenterPoint = New Point2d((min_x + max_x) / 2, (min_y + max_y) / 2)
        pogled.Width = max_x - min_x + 2 * sirina
        pogled.Height = max_y - min_y + 2 * sirina
        ed.SetCurrentView(pogled)
    End Sub

    ''' <summary>
    ''' Chainage of a manhole on the channel of layer lejer: 0 for the first object of the
    ''' channel's list ("ESScad_KANAL" and the number), otherwise the manhole's field 8, as the
    ''' profile drawing (farbaj_uzduzni) takes it.
    ''' </summary>
    Public Function vrati_STACIONAZu_okna(ByVal oib_okna As String, ByVal lejer As String) As Double
        Dim broj_kanala As String = Right(lejer, lejer.Length - 10)
        Dim lista() As String = crtanje_uzduznog_module.VRATI_SUMU_OIBOVA(broj_kanala).Split(";")
        If lista(0) = oib_okna Then Return 0
        Dim pozicija As Point3d
        Dim podatak() As String = procitaj_xdata_objekta(oib_okna, pozicija)
        If podatak Is Nothing Then Return 0
        Return tekst_u_broj(podatak(8))
    End Function

    ''' <summary>
    ''' Plan position of a manhole with its cover level KT (field 7) as Z. A manhole that is not
    ''' found gives (0,0,0).
    ''' </summary>
    Public Function vrati_poziciju_i_kt_okna(ByVal oib_okna As String) As Point3d
        Dim pozicija As Point3d
        Dim podatak() As String = procitaj_xdata_objekta(oib_okna, pozicija)
        If podatak Is Nothing Then Return New Point3d(0, 0, 0)
        Return New Point3d(pozicija.X, pozicija.Y, tekst_u_broj(podatak(7)))
    End Function

    ''' <summary>
    ''' Invert level of a manhole: "KN" gives the outflow level (field 9); "KU" the inflow level
    ''' of the channel of layer lejer (field 23, whose ";" list runs parallel to the channel list
    ''' in field 22). A manhole that is not found gives 0.
    ''' </summary>
    Public Function vrati_kotu_uljeva_ili_izljeva(ByVal oib_okna As String, ByVal lejer As String, ByVal vrsta_kote As String) As Double
        Dim pozicija As Point3d
        Dim podatak() As String = procitaj_xdata_objekta(oib_okna, pozicija)
        If podatak Is Nothing Then Return 0
        If vrsta_kote = "KN" Then Return tekst_u_broj(podatak(9))

        Dim kota As String = podatak(23)
        If InStr(1, podatak(23), ";") <> 0 Then
            Dim kote() As String = podatak(23).Split(";")
            Dim kanali() As String = podatak(22).Split(";")
            For i = 0 To UBound(kanali)
                If kanali(i) = Right(lejer, lejer.Length - 10) And i <= UBound(kote) Then kota = kote(i)
            Next
        End If
        Return tekst_u_broj(kota)
    End Function

    ''' <summary>
    ''' Fields 0 to 30 of the "ESScad" data of the manhole or pipe whose field 1 is oib (a field
    ''' the object lacks reads "0"), with its position (block position or pipe start) in pozicija.
    ''' Nothing when no such object exists.
    ''' </summary>
    Public Function procitaj_xdata_objekta(ByVal oib As String, ByRef pozicija As Point3d) As String()
        Dim id As ObjectId = nadi_objekt_kanala(oib)
        If id = ObjectId.Null Then Return Nothing
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
            If TypeOf ent Is BlockReference Then pozicija = CType(ent, BlockReference).Position
            If TypeOf ent Is Line Then pozicija = CType(ent, Line).StartPoint
            Dim podatak() As String = procitaj_xdata(ent, "ESScad")
            tr.Commit()
            Return podatak
        End Using
    End Function

    ''' <summary>
    ''' The manhole or pipe whose "ESScad" field 1 is oib. Its labels carry the same field 1, so
    ''' only field 2 "REVIZIJSKO OKNO" or "CIJEV" counts. ObjectId.Null when there is none.
    ''' </summary>
    Public Function nadi_objekt_kanala(ByVal oib As String) As ObjectId
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim filList(0) As TypedValue
        filList(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
        Dim acPSR As PromptSelectionResult = doc.Editor.SelectAll(New SelectionFilter(filList))
        If acPSR.Status <> PromptStatus.OK Then Return ObjectId.Null

        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction
            For Each id As ObjectId In acPSR.Value.GetObjectIds
                Dim podatak() As String = procitaj_xdata(tr.GetObject(id, OpenMode.ForRead), "ESScad")
                If podatak(1) = oib And (podatak(2) = "REVIZIJSKO OKNO" Or podatak(2) = "CIJEV") Then
                    tr.Commit()
                    Return id
                End If
            Next
            tr.Commit()
        End Using
        Return ObjectId.Null
    End Function

    ''' <summary>
    ''' Fields 0 to 30 of an entity's data under application app, as text, "0" where the buffer
    ''' ends early. Nothing when the entity has no such data.
    ''' </summary>
    Public Function procitaj_xdata(ByVal ent As Entity, ByVal app As String) As String()
        Dim rb As ResultBuffer = ent.GetXDataForApplication(app)
        If rb Is Nothing Then Return Nothing
        Dim podatak(30) As String
        For i = 0 To 30
            podatak(i) = "0"
        Next
        Dim brojac As Integer = 0
        For Each tv As TypedValue In rb
            If brojac <= 30 Then podatak(brojac) = tv.Value.ToString
            brojac += 1
        Next
        Return podatak
    End Function

    ''' <summary>
    ''' Adds an invisible record circle on layer ESS_RO (as the channel settings circles of the
    ''' palette list) carrying app's data: the values in order after the application name. The
    ''' application name is registered first.
    ''' </summary>
    Public Sub krug_s_podacima(ByVal Tr_ As Transaction, ByVal app As String, ByVal vrijednosti() As String)
        registriraj_aplikaciju(Tr_, app)
        kreiraj_lejer("ESS_RO")
        Dim oCircle As Circle = nevidljivi_krug(Tr_, "ESS_RO")

        Dim typedValue1(vrijednosti.Length) As TypedValue
        typedValue1.SetValue(New TypedValue(1001, app), 0)
        For i = 0 To vrijednosti.Length - 1
            typedValue1.SetValue(New TypedValue(1000, vrijednosti(i)), i + 1)
        Next
        oCircle.XData = New ResultBuffer(typedValue1)
    End Sub

    ''' <summary>
    ''' An invisible circle (0,0, radius 2) added to model space on layer lejer, the carrier of a
    ''' record circle's data.
    ''' </summary>
    Public Function nevidljivi_krug(ByVal Tr_ As Transaction, ByVal lejer As String) As Circle
        Dim mydb As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim acBlkTbl As BlockTable = Tr_.GetObject(mydb.BlockTableId, OpenMode.ForRead)
        Dim CurSpace As BlockTableRecord = Tr_.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
        Dim oCircle As New Circle
        oCircle.SetDatabaseDefaults(mydb)
        oCircle.Center = New Point3d(0, 0, 0)
        oCircle.Radius = 2
        oCircle.Visible = False
        oCircle.Layer = lejer
        CurSpace.AppendEntity(oCircle)
        Tr_.AddNewlyCreatedDBObject(oCircle, True)
        Return oCircle
    End Function

    ''' <summary>
    ''' Writes vrijednost into field indeks of the entity's data under app (index 0 is the
    ''' application name); the other fields keep their values. The entity must be open for write.
    ''' </summary>
    Public Sub upisi_podatak(ByVal ent As Entity, ByVal app As String, ByVal indeks As Integer, ByVal vrijednost As String)
        Dim vrijednosti As New List(Of TypedValue)
        Dim i As Integer = 0
        For Each tv As TypedValue In ent.GetXDataForApplication(app)
            If i = indeks Then
                vrijednosti.Add(New TypedValue(tv.TypeCode, vrijednost))
            Else
                vrijednosti.Add(tv)
            End If
            i += 1
        Next
        ent.XData = New ResultBuffer(vrijednosti.ToArray)
    End Sub

    ''' <summary>
    ''' A number stored as text with either decimal separator, read with the current culture's
    ''' separator (the 0.6 test the readers of the records use).
    ''' </summary>
    Public Function tekst_u_broj(ByVal tekst As String) As Double
        Return CDbl(pretvori_separator(tekst))
    End Function

    ''' <summary>
    ''' The text with the current culture's decimal separator in place of the other one.
    ''' </summary>
    Public Function pretvori_separator(ByVal tekst As String) As String
        Dim pom_decimalni As Double = 0.6
        If Mid(pom_decimalni.ToString, 2, 1) = "." Then tekst = tekst.Replace(",", ".")
        If Mid(pom_decimalni.ToString, 2, 1) = "," Then tekst = tekst.Replace(".", ",")
        Return tekst
    End Function

End Module
