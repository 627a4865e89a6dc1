' Draws a block reference that the user places by dragging. On the first use in a drawing it first
' defines a non-explodable block of seven lines on the layer IME_LEJERA. After that, both branches
' follow the same steps: reset identifikator, set the rotation from ROTACIJA_OBJEKTA and drag the
' reference with Class_jig. Only when identifikator reads 1 afterwards does it register the
' VcadShema application, attach XData and append the reference to model space. The module-level
' values NAREDBA, IME_LEJERA, IME_OBJEKTA, PROFIL_OBJEKTA, RADNI_TLAK and ROTACIJA_OBJEKTA must be
' set before the call, because they name the block and fill its data.
Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.EditorInput
Imports Teigha.GraphicsInterface
Imports Teigha.Geometry
Imports Bricscad.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows

Partial Module FM_Module1
    Public Sub TT_KOMAD()
        Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim initPoint = New Point3d(0, 0, 0)
        ' All reads and writes below go through this one transaction. Leaving the Using block
        ' without Commit, as after a cancelled drag, also discards a block definition created in
        ' this call.
        Using trans As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable
            bt = CType(trans.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            ' The block name joins "Vcad", NAREDBA and IME_LEJERA, so each combination gets its
            ' own definition, built once and then reused by the Else branch.
            If bt.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                bt.UpgradeOpen()
                Dim btr As New BlockTableRecord
                ' With Explodable set to False, a placed reference cannot be broken back into its
                ' loose lines.
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA : btr.Explodable = False
                bt.Add(btr)
                trans.AddNewlyCreatedDBObject(btr, True)
                ' Each of the four end bars is built the same way: PolarPoint is called from the
                ' origin with distance 0.3, then twice from that point with distance 0.24 at the
                ' angle plus and minus KUT90, and the two outer points are joined by a line.
                Dim tp1 = PolarPoint(initPoint, KUT0, 0.3)
                Dim p1 As Point3d = tp1
                Dim tp2 = PolarPoint(p1, KUT0 + KUT90, 0.24)
                Dim p2 As Point3d = tp2
                Dim tp3 = PolarPoint(p1, KUT0 - KUT90, 0.24)
                Dim p3 As Point3d = tp3
                Dim l1 = New Line(p2, p3)
                ' SetDatabaseDefaults runs before Layer is assigned, because calling it afterwards
                ' would reset the layer to the database's current one.
                l1.SetDatabaseDefaults(db)
                l1.Layer = IME_LEJERA
                btr.AppendEntity(l1)
                trans.AddNewlyCreatedDBObject(l1, True)
                ' The second end bar starts from the point at KUT180.
                Dim tp4 = PolarPoint(initPoint, KUT180, 0.3)
                Dim p4 As Point3d = tp4
                Dim tp5 = PolarPoint(p4, KUT180 + KUT90, 0.24)
                Dim p5 As Point3d = tp5
                Dim tp6 = PolarPoint(p4, KUT180 - KUT90, 0.24)
                Dim p6 As Point3d = tp6
                l1 = New Line(p5, p6)
                l1.SetDatabaseDefaults(db)
                l1.Layer = IME_LEJERA
                btr.AppendEntity(l1)
                trans.AddNewlyCreatedDBObject(l1, True)
                ' The third end bar starts from the point at KUT90, and its offsets use the angles
                ' KUT90 plus and minus KUT90.
                Dim tp7 = PolarPoint(initPoint, KUT90, 0.3)
                Dim p7 As Point3d = tp7
                Dim tp8 = PolarPoint(p7, KUT90 + KUT90, 0.24)
                Dim p8 As Point3d = tp8
                Dim tp9 = PolarPoint(p7, KUT90 - KUT90, 0.24)
                Dim p9 As Point3d = tp9
                l1 = New Line(p8, p9)
                l1.SetDatabaseDefaults(db)
                l1.Layer = IME_LEJERA
                btr.AppendEntity(l1)
                trans.AddNewlyCreatedDBObject(l1, True)
                ' The connector from p4 to p1 crosses the origin and joins the KUT180 and KUT0 bar
                ' points.
                l1 = New Line(p4, p1)
                l1.SetDatabaseDefaults(db)
                l1.Layer = IME_LEJERA
                btr.AppendEntity(l1)
                trans.AddNewlyCreatedDBObject(l1, True)
                ' The stem from the origin to p7 ties the KUT90 bar to the base point. Together
                ' with the origin-to-p10 stem below, it links every end bar to the insertion
                ' point.
                l1 = New Line(initPoint, p7)
                l1.SetDatabaseDefaults(db)
                l1.Layer = IME_LEJERA
                btr.AppendEntity(l1)
                trans.AddNewlyCreatedDBObject(l1, True)
                ' The fourth end bar starts from the point at KUT270.
                Dim tp10 = PolarPoint(initPoint, KUT270, 0.3)
                Dim p10 As Point3d = tp10
                Dim tp11 = PolarPoint(p10, KUT270 + KUT90, 0.24)
                Dim p11 As Point3d = tp11
                Dim tp12 = PolarPoint(p10, KUT270 - KUT90, 0.24)
                Dim p12 As Point3d = tp12
                l1 = New Line(p11, p12)
                l1.SetDatabaseDefaults(db)
                l1.Layer = IME_LEJERA
                btr.AppendEntity(l1)
                trans.AddNewlyCreatedDBObject(l1, True)
                l1 = New Line(initPoint, p10)
                l1.SetDatabaseDefaults(db)
                l1.Layer = IME_LEJERA
                btr.AppendEntity(l1)
                trans.AddNewlyCreatedDBObject(l1, True)
                ' The definition just added is looked up by name to get the id for a reference
                ' inserted at the origin.
                Dim id_bloka As ObjectId = bt(btr.Name)
                Dim ikona = New BlockReference(initPoint, id_bloka)
                ' identifikator is cleared before the drag, so the check after Drag passes only if
                ' the value becomes 1 during this drag. A value left over from an earlier call
                ' cannot pass it.
                identifikator = 0
                ikona.Rotation = ROTACIJA_OBJEKTA
                Dim ikona_jig = New Class_jig(ikona)
                Dim edi As Editor = doc.Editor
                ' Drag returns when the user ends the jig. The reference's position is read
                ' afterwards and used for the insertion.
                edi.Drag(ikona_jig)
                If identifikator = 1 Then
                    ' The XData below names VcadShema, and an application name must be registered
                    ' in this table before XData using it can be set on an entity.
                    Dim rat As RegAppTable = CType(trans.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    ' provjera da li RegAp za VcadShema postoji
                    If rat.Has("VcadShema") = False Then
                        rat.UpgradeOpen()
                        Dim ratR As RegAppTableRecord = New RegAppTableRecord
                        ratR.Name = "VcadShema" : rat.Add(ratR) : trans.AddNewlyCreatedDBObject(ratR, True)
                    End If
                    ' The array holds eleven values. The 1001 group names the application, and ten
                    ' 1000 string groups follow: IME_OBJEKTA, PROFIL_OBJEKTA, RADNI_TLAK and seven
                    ' fixed "0" strings.
                    Dim rbXData(10) As TypedValue
                    rbXData.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    rbXData.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    rbXData.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    rbXData.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    rbXData.SetValue(New TypedValue(1000, "0"), 4)
                    rbXData.SetValue(New TypedValue(1000, "0"), 5)
                    rbXData.SetValue(New TypedValue(1000, "0"), 6)
                    rbXData.SetValue(New TypedValue(1000, "0"), 7)
                    rbXData.SetValue(New TypedValue(1000, "0"), 8)
                    rbXData.SetValue(New TypedValue(1000, "0"), 9)
                    rbXData.SetValue(New TypedValue(1000, "0"), 10)
                    Dim resbuf = New Teigha.DatabaseServices.ResultBuffer(rbXData)
                    ikona.XData = resbuf
                    ' Z is forced to 0, so the reference lies at zero elevation whatever point the
                    ' drag produced.
                    ikona.Position = New Point3d(ikona.Position.X, ikona.Position.Y, 0)
                    ' The defaults are applied first and the layer is set after them, so the
                    ' reference ends up on IME_LEJERA.
                    ikona.SetDatabaseDefaults(db) : ikona.Layer = IME_LEJERA
                    Dim btr_model As BlockTableRecord
                    ' Model space is opened for write only at this point, after a drag that
                    ' returned with identifikator set to 1.
                    btr_model = CType(trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                    btr_model.Origin = initPoint
                    btr_model.AppendEntity(ikona)
                    trans.AddNewlyCreatedDBObject(ikona, True)
                    ' Commit saves everything together: the block definition if it was created in
                    ' this call, the application registration and the reference.
                    trans.Commit()
                    rat.Dispose()
                    trans.Dispose()
                Else
                    ' The reference was never added to the database, so it has to be disposed here
                    ' explicitly.
                    ikona.Dispose()
                End If
            Else
                ' The definition already exists, so only a new reference is created. It goes
                ' through the same drag, XData and insertion steps as the first branch.
                Dim imebl = "Vcad" & NAREDBA & IME_LEJERA
                Dim id_bloka As ObjectId = bt(imebl)
                Dim ikona = New BlockReference(initPoint, id_bloka)
                ' identifikator is reset here for the same reason as in the first branch.
                identifikator = 0
                ikona.Rotation = ROTACIJA_OBJEKTA
                Dim ikona_jig = New Class_jig(ikona)
                Dim edi As Editor = doc.Editor
                edi.Drag(ikona_jig)
                If identifikator = 1 Then
                    ' registriranje AppName-a u bazi
                    Dim rat As RegAppTable = CType(trans.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    ' provjera da li RegAp za VcadShema postoji
                    If rat.Has("VcadShema") = False Then
                        rat.UpgradeOpen()
                        Dim ratR As RegAppTableRecord = New RegAppTableRecord
                        ratR.Name = "VcadShema" : rat.Add(ratR) : trans.AddNewlyCreatedDBObject(ratR, True)
                    End If
                    ' The XData has the same layout as in the first branch: the application name
                    ' followed by ten strings.
                    Dim rbXData(10) As TypedValue
                    rbXData.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    rbXData.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    rbXData.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    rbXData.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    rbXData.SetValue(New TypedValue(1000, "0"), 4)
                    rbXData.SetValue(New TypedValue(1000, "0"), 5)
                    rbXData.SetValue(New TypedValue(1000, "0"), 6)
                    rbXData.SetValue(New TypedValue(1000, "0"), 7)
                    rbXData.SetValue(New TypedValue(1000, "0"), 8)
                    rbXData.SetValue(New TypedValue(1000, "0"), 9)
                    rbXData.SetValue(New TypedValue(1000, "0"), 10)
                    Dim resbuf = New Teigha.DatabaseServices.ResultBuffer(rbXData)
                    ikona.XData = resbuf
                    ikona.Position = New Point3d(ikona.Position.X, ikona.Position.Y, 0)
                    ikona.SetDatabaseDefaults(db) : ikona.Layer = IME_LEJERA
                    Dim btr_model As BlockTableRecord
                    btr_model = CType(trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                    btr_model.AppendEntity(ikona)
                    trans.AddNewlyCreatedDBObject(ikona, True)
                    trans.Commit()
                    rat.Dispose()
                    trans.Dispose()
                Else
                    ' A cancelled drag leaves the reference outside the database, so it is
                    ' disposed here, and nothing is committed.
                    ikona.Dispose()
                End If
            End If
        End Using
    End Sub
End Module
