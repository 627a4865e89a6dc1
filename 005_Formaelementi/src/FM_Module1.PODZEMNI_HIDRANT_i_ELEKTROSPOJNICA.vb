' Creates two kinds of block symbol in the active BricsCAD drawing and lets the user place one
' reference of each interactively. Each procedure looks up a block definition named "Vcad" &
' NAREDBA & IME_LEJERA and builds it only if that name is missing: two concentric circles in one,
' two lines in the other. It then drags a reference with Class_jig through Editor.Drag, and if the
' shared flag identifikator reads 1 afterwards, it tags the reference with VcadShema XData and
' appends it to model space. Module-level values (NAREDBA, IME_LEJERA, ROTACIJA_OBJEKTA,
' IME_OBJEKTA, PROFIL_OBJEKTA, RADNI_TLAK) must be set before either procedure is called. All work
' runs in one transaction that is committed only when the placement is accepted.
Imports BricsCAD
Imports Teigha
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Geometry
Imports Teigha.DatabaseServices

Partial Module FM_Module1
    ''' <summary>
    ''' Builds or reuses the two-circle block, lets the user drag one reference into place and
    ''' stores it with its XData only when the drag ends with identifikator equal to 1.
    ''' </summary>
    Public Sub PODZEMNI_HIDRANT()
        Dim AktivniDokument As Document
        Dim VcadBaza As Database
        AktivniDokument = Application.DocumentManager.MdiActiveDocument
        VcadBaza = AktivniDokument.Database

        ' tocka1 serves both as the base point of the block geometry and as the reference's
        ' starting position before the drag moves it.
        Dim tocka1 As New Point3d(0.0, 0.0, 0.0)

        ' When this transaction is disposed without Commit it is aborted, so on a cancelled drag
        ' even a block definition created just above is discarded and gets rebuilt on the next
        ' call.
        Using vcadtrans As Transaction = VcadBaza.TransactionManager.StartTransaction
            Dim tablica_blokova As BlockTable
            tablica_blokova = vcadtrans.GetObject(VcadBaza.BlockTableId, OpenMode.ForRead)
            ' The block name combines NAREDBA and IME_LEJERA, so each distinct pair gets its own
            ' definition, built once per drawing and reused afterwards.
            If tablica_blokova.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                ' The table was opened ForRead, and adding a record without upgrading first would
                ' fail.
                tablica_blokova.UpgradeOpen()
                Dim zapis As New BlockTableRecord
                zapis.Name = "Vcad" & NAREDBA & IME_LEJERA
                zapis.Explodable = False
                tablica_blokova.Add(zapis)
                vcadtrans.AddNewlyCreatedDBObject(zapis, True)

                ' Layer and other properties come from the database's current settings because
                ' SetDatabaseDefaults is called and no layer is assigned; the circles with radii
                ' 0.3 and 0.1 share the centre tocka1 and form a ring.
                Dim krug As New Circle()
                krug.SetDatabaseDefaults(VcadBaza)
                krug.Center = tocka1
                krug.Radius = 0.3
                zapis.AppendEntity(krug)
                vcadtrans.AddNewlyCreatedDBObject(krug, True)

                Dim krug1 As New Circle()
                krug1.SetDatabaseDefaults(VcadBaza)
                krug1.Center = tocka1
                krug1.Radius = 0.1
                zapis.AppendEntity(krug1)
                vcadtrans.AddNewlyCreatedDBObject(krug1, True)

                ' Indexing the table by the name just added returns the ObjectId of the record
                ' created above.
                Dim id_bloka As ObjectId = tablica_blokova(zapis.Name)
                Dim blokcina As New BlockReference(tocka1, id_bloka)
                ' Resetting the shared flag before the drag keeps a 1 left over from an earlier
                ' call from counting as acceptance.
                identifikator = 0
                ' Rotation is set before the drag, so the preview already shows the symbol at
                ' ROTACIJA_OBJEKTA.
                blokcina.Rotation = ROTACIJA_OBJEKTA
                Dim jig As New Class_jig(blokcina)
                Dim urednik As Editor = AktivniDokument.Editor
                ' Drag does not return until the user finishes or cancels the placement.
                urednik.Drag(jig)
                ' Any value other than 1 after the drag takes the discard path below.
                If identifikator = 1 Then
                    Dim tablica As RegAppTable
                    tablica = vcadtrans.GetObject(VcadBaza.RegAppTableId, OpenMode.ForRead)
                    ' An application name must exist in the RegAppTable before XData under it can
                    ' be attached to an entity, so it is registered once per drawing here.
                    If tablica.Has("VcadShema") = False Then
                        tablica.UpgradeOpen()
                        Dim zapisRAT As New RegAppTableRecord
                        zapisRAT.Name = "VcadShema"
                        tablica.Add(zapisRAT)
                        vcadtrans.AddNewlyCreatedDBObject(zapisRAT, True)
                    End If
                    '------------------------------------
                    Dim podaci(10) As TypedValue
                    ' The layout is fixed: index 0 is the 1001 application name, and indexes 1 to
                    ' 10 are 1000 strings, with unused slots filled with "0". Readers of this
                    ' XData rely on these positions, so new values must keep the order.
                    podaci.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    podaci.SetValue(New TypedValue(1000, IME_OBJEKTA), 1) '"ime objekta"
                    podaci.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2) 'profil
                    podaci.SetValue(New TypedValue(1000, RADNI_TLAK), 3) 'radni tlak
                    podaci.SetValue(New TypedValue(1000, "0"), 4) ' prebacivanje u eksplodirano
                    podaci.SetValue(New TypedValue(1000, "0"), 5) ' profil objekta načinjenog po mjeri
                    podaci.SetValue(New TypedValue(1000, "0"), 6) ' sifra
                    podaci.SetValue(New TypedValue(1000, "0"), 7) 'promjer
                    podaci.SetValue(New TypedValue(1000, "0"), 8)
                    podaci.SetValue(New TypedValue(1000, "0"), 9)
                    podaci.SetValue(New TypedValue(1000, "0"), 10)
                    ' Assigning the buffer replaces any XData the reference carried under the same
                    ' application name.
                    Dim spremnik_podataka As New ResultBuffer(podaci)
                    blokcina.XData = spremnik_podataka
                    ' Whatever Z the drag produced, the reference is forced onto the Z = 0 plane
                    ' while keeping the dragged X and Y.
                    blokcina.Position = New Point3d(blokcina.Position.X, blokcina.Position.Y, 0.0)
                    ' SetDatabaseDefaults would overwrite the layer with the current one, so the
                    ' layer is assigned only after it.
                    blokcina.SetDatabaseDefaults(VcadBaza)
                    blokcina.Layer = IME_LEJERA
                    Dim blokzapis As BlockTableRecord
                    ' Model space is opened ForWrite because the new reference is appended to it.
                    blokzapis = vcadtrans.GetObject(tablica_blokova(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Sets the model space record's Origin to tocka1; the branch that reuses an
                    ' existing definition does not do this.
                    blokzapis.Origin = tocka1
                    blokzapis.AppendEntity(blokcina)
                    vcadtrans.AddNewlyCreatedDBObject(blokcina, True)
                    ' The commit stores the new block definition, the application name record and
                    ' the reference together.
                    vcadtrans.Commit()
                    tablica.Dispose()
                    vcadtrans.Dispose()
                    Exit Sub
                Else
                    ' The reference was never added to the database, so it is disposed here; the
                    ' block definition goes away with the uncommitted transaction.
                    blokcina.Dispose()
                End If
            Else
                'bloček postoji pa se koristi
                Dim nazivbloka As String
                ' The existing definition is reused as found, so changing the geometry code above
                ' does not affect drawings that already contain this name.
                nazivbloka = "Vcad" & NAREDBA & IME_LEJERA
                Dim id_bloka As ObjectId = tablica_blokova(nazivbloka)
                Dim blokcina As New BlockReference(tocka1, id_bloka)
                identifikator = 0
                blokcina.Rotation = ROTACIJA_OBJEKTA
                Dim jig As New Class_jig(blokcina)
                Dim urednik As Editor = AktivniDokument.Editor
                ' Same acceptance rule as in the first branch: only identifikator = 1 after the
                ' drag leads to insertion.
                urednik.Drag(jig)
                If identifikator = 1 Then
                    Dim tablica As RegAppTable
                    tablica = vcadtrans.GetObject(VcadBaza.RegAppTableId, OpenMode.ForRead)
                    If tablica.Has("VcadShema") = False Then
                        tablica.UpgradeOpen()
                        Dim zapisRAT As New RegAppTableRecord
                        zapisRAT.Name = "VcadShema"
                        tablica.Add(zapisRAT)
                        vcadtrans.AddNewlyCreatedDBObject(zapisRAT, True)
                    End If
                    '------------------------------------
                    Dim podaci(10) As TypedValue
                    podaci.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    podaci.SetValue(New TypedValue(1000, IME_OBJEKTA), 1) '"ime objekta"
                    podaci.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2) 'profil
                    podaci.SetValue(New TypedValue(1000, RADNI_TLAK), 3) 'radni tlak
                    podaci.SetValue(New TypedValue(1000, "0"), 4) ' prebacivanje u eksplodirano
                    podaci.SetValue(New TypedValue(1000, "0"), 5) ' profil objekta načinjenog po mjeri
                    podaci.SetValue(New TypedValue(1000, "0"), 6) ' sifra
                    podaci.SetValue(New TypedValue(1000, "0"), 7) 'promjer
                    podaci.SetValue(New TypedValue(1000, "0"), 8)
                    podaci.SetValue(New TypedValue(1000, "0"), 9)
                    podaci.SetValue(New TypedValue(1000, "0"), 10)
                    Dim spremnik_podataka As New ResultBuffer(podaci)
                    blokcina.XData = spremnik_podataka
                    blokcina.Position = New Point3d(blokcina.Position.X, blokcina.Position.Y, 0.0)
                    blokcina.SetDatabaseDefaults(VcadBaza)
                    blokcina.Layer = IME_LEJERA
                    Dim blokzapis As BlockTableRecord
                    ' Unlike the first branch, the model space Origin is left untouched here.
                    blokzapis = vcadtrans.GetObject(tablica_blokova(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    blokzapis.AppendEntity(blokcina)
                    vcadtrans.AddNewlyCreatedDBObject(blokcina, True)
                    ' Commits the application name record (if it was new) and the reference; no
                    ' block definition is created on this path.
                    vcadtrans.Commit()
                    tablica.Dispose()
                    vcadtrans.Dispose()
                    Exit Sub
                Else
                    ' Cancelled placement: the unused reference is released and the transaction
                    ' ends uncommitted.
                    blokcina.Dispose()
                End If


            End If
        End Using
    End Sub
    ''' <summary>
    ''' Follows the same create-or-reuse, drag and XData flow as PODZEMNI_HIDRANT, but its block
    ''' consists of two lines built from points derived with PolarPoint.
    ''' </summary>
    Public Sub ELEKTROSPOJNICA()
        Dim AktivniDokument As Document
        Dim VcadBaza As Database
        AktivniDokument = Application.DocumentManager.MdiActiveDocument
        VcadBaza = AktivniDokument.Database
        '========================================
        Dim tocka1 As New Point3d(0.0, 0.0, 0.0)
        ' These Point3d locals take the Object results of PolarPoint; a Nothing result assigned to
        ' a Point3d yields its default value, (0,0,0).
        Dim tocka As Point3d
        Dim tocka3 As Point3d
        Dim tocka4 As Point3d
        Dim tocka8 As Point3d
        Dim tocka9 As Point3d
        Dim tocka12 As Point3d
        Using vcadtrans As Transaction = VcadBaza.TransactionManager.StartTransaction
            Dim tablica_blokova As BlockTable
            tablica_blokova = vcadtrans.GetObject(VcadBaza.BlockTableId, OpenMode.ForRead)
            If tablica_blokova.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                tablica_blokova.UpgradeOpen()
                Dim zapis As New BlockTableRecord
                zapis.Name = "Vcad" & NAREDBA & IME_LEJERA
                zapis.Explodable = False
                tablica_blokova.Add(zapis)
                vcadtrans.AddNewlyCreatedDBObject(zapis, True)

                Dim tocka2 As Object
                ' tocka and tocka3 lie 0.15 from tocka1, along KUT0 and along KUT180.
                tocka2 = PolarPoint(tocka1, KUT0, 0.15)
                If tocka2 Is Nothing Then tocka = Nothing Else tocka = tocka2
                Dim tocka5 As Object
                tocka5 = PolarPoint(tocka1, KUT180, 0.15)
                If tocka5 Is Nothing Then tocka3 = Nothing Else tocka3 = tocka5
                Dim tocka6 As Object
                ' tocka8 and tocka9 are 0.05 from tocka along KUT90 and KUT270, and the same
                ' offsets from tocka3 give tocka4 and tocka12. The offsets are taken from tocka
                ' and tocka3, so those two must be computed first.
                tocka6 = PolarPoint(tocka, KUT90, 0.05)
                If tocka6 Is Nothing Then tocka8 = Nothing Else tocka8 = tocka6
                Dim tocka7 As Object
                tocka7 = PolarPoint(tocka, KUT270, 0.05)
                If tocka7 Is Nothing Then tocka9 = Nothing Else tocka9 = tocka7
                Dim tocka10 As Object
                tocka10 = PolarPoint(tocka3, KUT90, 0.05)
                If tocka10 Is Nothing Then tocka4 = Nothing Else tocka4 = tocka10
                Dim tocka11 As Object
                tocka11 = PolarPoint(tocka3, KUT270, 0.05)
                If tocka11 Is Nothing Then tocka12 = Nothing Else tocka12 = tocka11
                ' One line joins tocka8 to tocka4 and the other joins tocka9 to tocka12, pairing
                ' the points on the same offset direction.
                Dim pravac As New Line(tocka8, tocka4)
                pravac.SetDatabaseDefaults(VcadBaza)
                ' Unlike the circles in the other block, these lines are put on IME_LEJERA
                ' explicitly rather than on the current layer.
                pravac.Layer = IME_LEJERA
                zapis.AppendEntity(pravac)
                vcadtrans.AddNewlyCreatedDBObject(pravac, True)

                Dim pravac1 As New Line(tocka9, tocka12)
                pravac1.SetDatabaseDefaults(VcadBaza)
                pravac1.Layer = IME_LEJERA
                zapis.AppendEntity(pravac1)
                vcadtrans.AddNewlyCreatedDBObject(pravac1, True)

                Dim id_bloka As ObjectId = tablica_blokova(zapis.Name)
                Dim blokcina As New BlockReference(tocka1, id_bloka)
                identifikator = 0
                blokcina.Rotation = ROTACIJA_OBJEKTA
                Dim jig As New Class_jig(blokcina)
                Dim urednik As Editor = AktivniDokument.Editor
                urednik.Drag(jig)
                ' On acceptance the XData, Z flattening, layer and model space steps match those
                ' in PODZEMNI_HIDRANT.
                If identifikator = 1 Then
                    Dim tablica As RegAppTable
                    tablica = vcadtrans.GetObject(VcadBaza.RegAppTableId, OpenMode.ForRead)
                    If tablica.Has("VcadShema") = False Then
                        tablica.UpgradeOpen()
                        Dim zapisRAT As New RegAppTableRecord
                        zapisRAT.Name = "VcadShema"
                        tablica.Add(zapisRAT)
                        vcadtrans.AddNewlyCreatedDBObject(zapisRAT, True)
                    End If
                    '------------------------------------
                    Dim podaci(10) As TypedValue
                    podaci.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    podaci.SetValue(New TypedValue(1000, IME_OBJEKTA), 1) '"ime objekta"
                    podaci.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2) 'profil
                    podaci.SetValue(New TypedValue(1000, RADNI_TLAK), 3) 'radni tlak
                    podaci.SetValue(New TypedValue(1000, "0"), 4) ' prebacivanje u eksplodirano
                    podaci.SetValue(New TypedValue(1000, "0"), 5) ' profil objekta načinjenog po mjeri
                    podaci.SetValue(New TypedValue(1000, "0"), 6) ' sifra
                    podaci.SetValue(New TypedValue(1000, "0"), 7) 'promjer
                    podaci.SetValue(New TypedValue(1000, "0"), 8)
                    podaci.SetValue(New TypedValue(1000, "0"), 9)
                    podaci.SetValue(New TypedValue(1000, "0"), 10)
                    Dim spremnik_podataka As New ResultBuffer(podaci)
                    blokcina.XData = spremnik_podataka
                    blokcina.Position = New Point3d(blokcina.Position.X, blokcina.Position.Y, 0.0)
                    blokcina.SetDatabaseDefaults(VcadBaza)
                    blokcina.Layer = IME_LEJERA
                    Dim blokzapis As BlockTableRecord
                    blokzapis = vcadtrans.GetObject(tablica_blokova(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Sets the model space record's Origin to tocka1 only when the definition was
                    ' just created.
                    blokzapis.Origin = tocka1
                    blokzapis.AppendEntity(blokcina)
                    vcadtrans.AddNewlyCreatedDBObject(blokcina, True)
                    vcadtrans.Commit()
                    tablica.Dispose()
                    vcadtrans.Dispose()
                    Exit Sub
                Else
                    ' Disposing the unused reference leaves the transaction uncommitted, so the
                    ' new two-line definition is dropped as well.
                    blokcina.Dispose()
                End If
            Else
                'bloček postoji pa se koristi
                Dim nazivbloka As String
                nazivbloka = "Vcad" & NAREDBA & IME_LEJERA
                ' The existing definition is reused unchanged, whatever geometry it was built
                ' with.
                Dim id_bloka As ObjectId = tablica_blokova(nazivbloka)
                Dim blokcina As New BlockReference(tocka1, id_bloka)
                identifikator = 0
                blokcina.Rotation = ROTACIJA_OBJEKTA
                Dim jig As New Class_jig(blokcina)
                Dim urednik As Editor = AktivniDokument.Editor
                urednik.Drag(jig)
                If identifikator = 1 Then
                    Dim tablica As RegAppTable
                    tablica = vcadtrans.GetObject(VcadBaza.RegAppTableId, OpenMode.ForRead)
                    If tablica.Has("VcadShema") = False Then
                        tablica.UpgradeOpen()
                        Dim zapisRAT As New RegAppTableRecord
                        zapisRAT.Name = "VcadShema"
                        tablica.Add(zapisRAT)
                        vcadtrans.AddNewlyCreatedDBObject(zapisRAT, True)
                    End If
                    '------------------------------------
                    Dim podaci(10) As TypedValue
                    podaci.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    podaci.SetValue(New TypedValue(1000, IME_OBJEKTA), 1) '"ime objekta"
                    podaci.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2) 'profil
                    podaci.SetValue(New TypedValue(1000, RADNI_TLAK), 3) 'radni tlak
                    podaci.SetValue(New TypedValue(1000, "0"), 4) ' prebacivanje u eksplodirano
                    podaci.SetValue(New TypedValue(1000, "0"), 5) ' profil objekta načinjenog po mjeri
                    podaci.SetValue(New TypedValue(1000, "0"), 6) ' sifra
                    podaci.SetValue(New TypedValue(1000, "0"), 7) 'promjer
                    podaci.SetValue(New TypedValue(1000, "0"), 8)
                    podaci.SetValue(New TypedValue(1000, "0"), 9)
                    podaci.SetValue(New TypedValue(1000, "0"), 10)
                    Dim spremnik_podataka As New ResultBuffer(podaci)
                    blokcina.XData = spremnik_podataka
                    blokcina.Position = New Point3d(blokcina.Position.X, blokcina.Position.Y, 0.0)
                    blokcina.SetDatabaseDefaults(VcadBaza)
                    blokcina.Layer = IME_LEJERA
                    Dim blokzapis As BlockTableRecord
                    blokzapis = vcadtrans.GetObject(tablica_blokova(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    blokzapis.AppendEntity(blokcina)
                    vcadtrans.AddNewlyCreatedDBObject(blokcina, True)
                    ' Stores the reference and any newly registered application name; no
                    ' definition is added on this path.
                    vcadtrans.Commit()
                    tablica.Dispose()
                    vcadtrans.Dispose()
                    Exit Sub
                Else
                    blokcina.Dispose()
                End If


            End If
        End Using
    End Sub

End Module
