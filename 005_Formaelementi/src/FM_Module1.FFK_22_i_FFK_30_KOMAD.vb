' Builds and places a small fitting symbol in the active drawing. It has two variants, which
' differ only in the angle of one leg (KUT22 or KUT30). Each sub first looks for a block
' definition named from NAREDBA and IME_LEJERA; if none exists it draws four lines into a new
' definition, otherwise it reuses the stored one. A block reference is then dragged through
' Class_jig. Only when the module field identifikator reads 1 afterwards is the reference tagged
' with VcadShema extended data and appended to model space. The module fields NAREDBA, IME_LEJERA,
' IME_OBJEKTA, PROFIL_OBJEKTA, RADNI_TLAK and ROTACIJA_OBJEKTA must be set before either sub is
' called.
Imports MgdInterop
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TGp = Teigha.GraphicsInterface
Imports System.Runtime.InteropServices
Imports Teigha.Runtime
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO

Partial Module FM_Module1


#Region "Centar formacija elemenata"

#Region "Fitinzi, prirubnice, kolektori"



#Region "FCF"
    ''' <summary>
    ''' Draws the variant whose angled leg follows KUT22. All work happens in one transaction, so a
    ''' cancelled drag leaves the drawing unchanged, including any block definition created in this
    ''' call.
    ''' </summary>
    Public Sub FFK_22_KOMAD()

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        ' tocka1 is the base point at the origin; the block geometry is measured from it, and the
        ' reference starts there before the jig moves it.
        Dim tocka1 As New Point3d(0, 0, 0)
        Dim tocka2, tocka3, tocka4, tocka5, tocka6, tocka7 As Point3d

        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord
            Dim linija As Line

            ' The name depends only on NAREDBA and IME_LEJERA, not on the angle, so when a
            ' definition with that name already exists its stored geometry is reused as it is.
            If Not bt.Has("Vcad" & NAREDBA & IME_LEJERA) Then
                ' The block table was opened for read and must be upgraded to write before a new
                ' record can be added.
                bt.UpgradeOpen() 'otvori
                btr = New BlockTableRecord
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' A non-explodable definition keeps the symbol's lines together as one block
                ' reference.
                btr.Explodable = False
                bt.Add(btr)
                tr.AddNewlyCreatedDBObject(btr, True)

                ' Point layout: tocka2 ends a 0.3 leg along KUT22 and tocka4 ends a 0.3 leg along
                ' KUT180. tocka5 and tocka7 each sit 0.24 from tocka4, in the KUT270 and KUT90
                ' directions, so the end bar drawn between them spans two 0.24 arms.
                tocka2 = PolarPoint(tocka1, FM_Module1.KUT22, 0.3)
                tocka4 = PolarPoint(tocka1, FM_Module1.KUT180, 0.3)
                tocka5 = PolarPoint(tocka4, FM_Module1.KUT270, 0.24)
                tocka7 = PolarPoint(tocka4, FM_Module1.KUT90, 0.24)

                ' Each line receives database defaults first and the layer IME_LEJERA second,
                ' because SetDatabaseDefaults would otherwise replace the layer with the drawing's
                ' current one.
                linija = New Line(tocka5, tocka7)
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                tr.AddNewlyCreatedDBObject(linija, True)

                ' The second end bar is built around tocka2 with directions KUT22 plus and minus
                ' KUT90, so it turns with the angled leg; its ends are 0.24 from tocka2.
                tocka3 = PolarPoint(tocka2, FM_Module1.KUT22 + FM_Module1.KUT90, 0.24)
                tocka6 = PolarPoint(tocka2, FM_Module1.KUT22 - FM_Module1.KUT90, 0.24)
                linija = New Line(tocka3, tocka6)
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                tr.AddNewlyCreatedDBObject(linija, True)

                ' Both legs meet at tocka1, so the insertion point lies at the junction of the
                ' angled and straight legs.
                linija = New Line(tocka1, tocka2)
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                tr.AddNewlyCreatedDBObject(linija, True)

                linija = New Line(tocka4, tocka1)
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                tr.AddNewlyCreatedDBObject(linija, True)

                ' Looking the name up again returns the id of the record just added, since it is
                ' already in the table within this transaction.
                Dim id1 As ObjectId = bt.Item(btr.Name)
                Dim br As New BlockReference(tocka1, id1)
                ' identifikator is shared module state. It is cleared before the drag so that only
                ' a value set during this drag counts, not one left over from an earlier
                ' placement.
                identifikator = 0
                ' The rotation is applied before the jig, so the preview already shows the symbol
                ' turned by ROTACIJA_OBJEKTA.
                br.Rotation = FM_Module1.ROTACIJA_OBJEKTA

                Dim jigger As New Class_jig(br)
                Dim ed As Editor = doc.Editor
                ' The result of Drag is not used; the outcome is read back from identifikator
                ' instead.
                ed.Drag(jigger)

                If identifikator = 1 Then
                    ' Extended data can only be attached under a registered application name, so
                    ' VcadShema is added to the registered application table if the drawing lacks
                    ' it.
                    Dim rat As RegAppTable = tr.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If (rat.Has("VcadShema") = False) Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    ' tvs(10) gives eleven slots, 0 to 10. They hold the application name, then
                    ' IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK as strings, then seven strings of
                    ' "0", so every position is filled.
                    Dim tvs(10) As TypedValue
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, FM_Module1.PROFIL_OBJEKTA), 2)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim rb As New ResultBuffer(tvs)
                    br.XData = rb

                    ' The Z coordinate is forced to 0, so the symbol lies in the XY plane whatever
                    ' elevation the jig left.
                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0)
                    br.SetDatabaseDefaults(db)
                    br.Layer = IME_LEJERA

                    ' Model space is opened for write only after placement is confirmed. In this
                    ' branch its Origin is also set to tocka1, which the reuse branch does not do.
                    Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ms.Origin = tocka1
                    ms.AppendEntity(br)
                    tr.AddNewlyCreatedDBObject(br, True)
                    ' A single commit makes the new definition, the application record and the
                    ' reference persist together.
                    tr.Commit()
                    rat.Dispose()
                    tr.Dispose()
                    Exit Sub

                Else
                    ' The reference was never added to the database, so it is disposed here. With
                    ' no commit, leaving the Using block rolls back the definition created above.
                    br.Dispose()
                End If

            Else

                ' Reuse branch: no geometry is drawn. The existing definition is found by the same
                ' composed name, and only a new reference is placed.
                Dim INTER_BLOCK_NAME As String = "Vcad" & NAREDBA & IME_LEJERA
                Dim d1 As ObjectId = bt(INTER_BLOCK_NAME)

                ' Add the block reference in model space of active view
                Dim br As New BlockReference(tocka1, d1)
                identifikator = 0
                br.Rotation = FM_Module1.ROTACIJA_OBJEKTA

                Dim jigger As New Class_jig(br)
                Dim ed As Editor = doc.Editor
                ed.Drag(jigger)

                ' From here on the steps mirror the first branch: VcadShema registration, the same
                ' eleven extended data values, Z set to 0 and layer IME_LEJERA.
                If identifikator = 1 Then

                    Dim rat As RegAppTable = tr.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If (rat.Has("VcadShema") = False) Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    Dim tvs(10) As TypedValue
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, FM_Module1.PROFIL_OBJEKTA), 2)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim rb As New ResultBuffer(tvs)
                    br.XData = rb

                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0)
                    br.SetDatabaseDefaults(db)
                    br.Layer = IME_LEJERA

                    Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Unlike the first branch, the model space origin is left untouched here.
                    ms.AppendEntity(br)
                    tr.AddNewlyCreatedDBObject(br, True)
                    tr.Commit()
                    rat.Dispose()
                    tr.Dispose()

                Else
                    ' A cancelled drag only discards the reference; the existing definition stays
                    ' as it was.
                    br.Dispose()
                End If

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Draws the variant whose angled leg follows KUT30. Apart from that angle in tocka2, tocka3
    ''' and tocka6, its block naming, extended data and cancel handling match FFK_22_KOMAD.
    ''' </summary>
    Public Sub FFK_30_KOMAD()

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Dim tocka1 As New Point3d(0, 0, 0)
        Dim tocka2, tocka3, tocka4, tocka5, tocka6, tocka7 As Point3d

        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord
            Dim linija As Line

            ' The name carries no angle. After FFK_22_KOMAD has run with the same NAREDBA and
            ' IME_LEJERA, this check finds that stored definition and skips drawing.
            If Not bt.Has("Vcad" & NAREDBA & IME_LEJERA) Then
                bt.UpgradeOpen() 'otvori
                btr = New BlockTableRecord
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA
                btr.Explodable = False
                bt.Add(btr)
                tr.AddNewlyCreatedDBObject(btr, True)

                ' tocka2 is 0.3 from the origin along KUT30; tocka4 and the end bar through tocka5
                ' and tocka7 are laid out as in the KUT22 variant.
                tocka2 = PolarPoint(tocka1, FM_Module1.KUT30, 0.3)
                tocka4 = PolarPoint(tocka1, FM_Module1.KUT180, 0.3)
                tocka5 = PolarPoint(tocka4, FM_Module1.KUT270, 0.24)
                tocka7 = PolarPoint(tocka4, FM_Module1.KUT90, 0.24)

                linija = New Line(tocka5, tocka7)
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                tr.AddNewlyCreatedDBObject(linija, True)

                ' The bar at tocka2 uses KUT30 plus and minus KUT90, so it follows this variant's
                ' angled leg.
                tocka3 = PolarPoint(tocka2, FM_Module1.KUT30 + FM_Module1.KUT90, 0.24)
                tocka6 = PolarPoint(tocka2, FM_Module1.KUT30 - FM_Module1.KUT90, 0.24)
                linija = New Line(tocka3, tocka6)
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                tr.AddNewlyCreatedDBObject(linija, True)

                linija = New Line(tocka1, tocka2)
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                tr.AddNewlyCreatedDBObject(linija, True)

                linija = New Line(tocka4, tocka1)
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                tr.AddNewlyCreatedDBObject(linija, True)

                Dim id1 As ObjectId = bt.Item(btr.Name)
                Dim br As New BlockReference(tocka1, id1)
                ' As in the other sub, clearing identifikator before Drag stops a stale 1 from
                ' placing a reference.
                identifikator = 0
                br.Rotation = FM_Module1.ROTACIJA_OBJEKTA

                Dim jigger As New Class_jig(br)
                Dim ed As Editor = doc.Editor
                ed.Drag(jigger)

                If identifikator = 1 Then
                    Dim rat As RegAppTable = tr.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If (rat.Has("VcadShema") = False) Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    ' Same eleven-value record as the KUT22 variant, with IME_OBJEKTA,
                    ' PROFIL_OBJEKTA and RADNI_TLAK in slots 1 to 3.
                    Dim tvs(10) As TypedValue
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, FM_Module1.PROFIL_OBJEKTA), 2)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim rb As New ResultBuffer(tvs)
                    br.XData = rb

                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0)
                    ' SetDatabaseDefaults resets properties such as the layer, so IME_LEJERA has
                    ' to be assigned after it.
                    br.SetDatabaseDefaults(db)
                    br.Layer = IME_LEJERA

                    Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ms.Origin = tocka1
                    ms.AppendEntity(br)
                    tr.AddNewlyCreatedDBObject(br, True)
                    ' The commit persists the definition, the application record and the reference
                    ' at once.
                    tr.Commit()
                    rat.Dispose()
                    tr.Dispose()
                    Exit Sub

                Else
                    ' Cancelling here also drops the just-created definition, since the
                    ' transaction ends without a commit.
                    br.Dispose()
                End If

            Else

                ' Reuse branch: only a reference to the stored definition is created.
                Dim INTER_BLOCK_NAME As String = "Vcad" & NAREDBA & IME_LEJERA
                Dim d1 As ObjectId = bt(INTER_BLOCK_NAME)

                ' Add the block reference in model space of active view
                Dim br As New BlockReference(tocka1, d1)
                identifikator = 0
                br.Rotation = FM_Module1.ROTACIJA_OBJEKTA

                Dim jigger As New Class_jig(br)
                Dim ed As Editor = doc.Editor
                ed.Drag(jigger)

                ' Only a confirmed drag reaches the tagging and append steps.
                If identifikator = 1 Then

                    Dim rat As RegAppTable = tr.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If (rat.Has("VcadShema") = False) Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    Dim tvs(10) As TypedValue
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, FM_Module1.PROFIL_OBJEKTA), 2)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim rb As New ResultBuffer(tvs)
                    br.XData = rb

                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0)
                    br.SetDatabaseDefaults(db)
                    br.Layer = IME_LEJERA

                    Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' The reference is appended without changing the model space origin.
                    ms.AppendEntity(br)
                    tr.AddNewlyCreatedDBObject(br, True)
                    tr.Commit()
                    rat.Dispose()
                    tr.Dispose()

                Else
                    ' On cancel only the unused reference is discarded.
                    br.Dispose()
                End If

            End If

        End Using

    End Sub


#End Region


#End Region

#End Region

End Module
