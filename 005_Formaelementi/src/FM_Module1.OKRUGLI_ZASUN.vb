' Places one reference of a block whose definition is named "Vcad" & NAREDBA & IME_LEJERA,
' building that definition first if the drawing lacks it. The definition holds a circle of radius
' 0.1 at the origin and four lines. The user positions the reference through Class_jig with
' Editor.Drag. Only when the shared flag identifikator reads 1 after the drag does the code attach
' eleven XData strings under "VcadShema", put the reference on layer IME_LEJERA and add it to
' model space in the same transaction.
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports Bricscad.Runtime
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Partial Module FM_Module1
    Sub OKRUGLI_ZASUN()
        Dim Doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = Doc.Database
        Dim ptOrigen As New Point3d(0.0, 0.0, 0.0)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            ' The block name decides the branch: a missing definition is built below, while an
            ' existing one is reused as is, so geometry changes here only reach drawings that lack
            ' the block.
            If bt.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                bt.UpgradeOpen()
                Dim btr As New BlockTableRecord
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' Setting this to False stops users from exploding references to this block.
                btr.Explodable = False
                bt.Add(btr)
                tr.AddNewlyCreatedDBObject(btr, True)


                ' The circle gets no Layer of its own, so it stays on the layer
                ' SetDatabaseDefaults gives it, unlike the four lines that follow.
                Dim krug As New Circle
                krug.SetDatabaseDefaults(db)

                krug.Center = ptOrigen
                krug.Radius = 0.1
                btr.AppendEntity(krug)
                tr.AddNewlyCreatedDBObject(krug, True)
                ' p2 and p7 lie 0.3 from the origin along KUT0 and KUT180. From each of them, two
                ' points lie 0.2 and 0.24 along KUT270 and two along KUT90: p3, p4, p5, p6 from
                ' p2, and p8, p9, p10, p1 from p7.
                Dim p1, p2, p3, p4, p5, p6, p7, p8, p9, p10 As New Point3d
                p2 = PolarPoint(ptOrigen, KUT0, 0.3)
                p3 = PolarPoint(p2, KUT270, 0.2)
                p4 = PolarPoint(p2, KUT270, 0.24)
                p5 = PolarPoint(p2, KUT90, 0.2)
                p6 = PolarPoint(p2, KUT90, 0.24)
                p7 = PolarPoint(ptOrigen, KUT180, 0.3)
                p8 = PolarPoint(p7, KUT270, 0.2)
                p9 = PolarPoint(p7, KUT270, 0.24)
                p10 = PolarPoint(p7, KUT90, 0.2)
                p1 = PolarPoint(p7, KUT90, 0.24)

                ' The first two lines join the 0.2 points crosswise between the two ends (p3 to
                ' p10, p5 to p8).
                Dim cev As New Line(p3, p10)
                cev.SetDatabaseDefaults(db)
                cev.Layer = IME_LEJERA
                btr.AppendEntity(cev)
                tr.AddNewlyCreatedDBObject(cev, True)

                cev = New Line(p5, p8)
                cev.SetDatabaseDefaults(db)
                cev.Layer = IME_LEJERA
                btr.AppendEntity(cev)
                tr.AddNewlyCreatedDBObject(cev, True)

                ' The last two lines join the 0.24 points at each end (p4 to p6, p9 to p1).
                cev = New Line(p4, p6)
                cev.SetDatabaseDefaults(db)
                cev.Layer = IME_LEJERA
                btr.AppendEntity(cev)
                tr.AddNewlyCreatedDBObject(cev, True)

                cev = New Line(p9, p1)
                cev.SetDatabaseDefaults(db)
                cev.Layer = IME_LEJERA
                btr.AppendEntity(cev)
                tr.AddNewlyCreatedDBObject(cev, True)
                ' The id is looked up by name after bt.Add, so it points to the definition just
                ' added.
                Dim btrid As ObjectId = bt(btr.Name)
                Dim blkRef As New BlockReference(ptOrigen, btrid)
                ' The flag is reset before dragging so a 1 left by an earlier run is not taken as
                ' acceptance.
                identifikator = 0
                ' The rotation is set before the jig so the drag shows the reference already
                ' rotated.
                blkRef.Rotation = ROTACIJA_OBJEKTA
                Dim myJig As New Class_jig(blkRef)
                Dim ed As Editor = Doc.Editor
                ed.Drag(myJig)
                If identifikator = 1 Then
                    ' registra la aplicazione
                    Dim regAppTbl As RegAppTable = DirectCast(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    ' XData may only name an application registered in this table, so "VcadShema"
                    ' is added once if it is missing.
                    If regAppTbl.Has("VcadShema") = False Then
                        regAppTbl.UpgradeOpen()
                        Dim ratRec As New RegAppTableRecord
                        ratRec.Name = "VcadShema"
                        regAppTbl.Add(ratRec)
                        tr.AddNewlyCreatedDBObject(ratRec, True)
                    End If
                    ' definisce il typedvalues per l'array
                    Dim xDataList(10) As TypedValue
                    ' The eleven slots are fixed: slot 0 is the application name, slots 1 to 3
                    ' hold IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK, and slots 4 to 10 hold "0".
                    ' Code that reads this XData relies on these positions.
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim xDataSet As New ResultBuffer(xDataList)
                    blkRef.XData = xDataSet

                    ' X and Y come from the drag, and Z is forced to 0.
                    blkRef.Position = New Point3d(blkRef.Position.X, blkRef.Position.Y, 0.0)
                    ' SetDatabaseDefaults runs before Layer is set, so the layer assignment on the
                    ' next line is not overwritten.
                    blkRef.SetDatabaseDefaults(db)
                    blkRef.Layer = IME_LEJERA
                    Dim blkTableRecord As BlockTableRecord = DirectCast(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                    blkTableRecord.Origin = ptOrigen
                    blkTableRecord.AppendEntity(blkRef)
                    tr.AddNewlyCreatedDBObject(blkRef, True)
                    ' The commit saves the new block definition, the registered application and
                    ' the placed reference together.
                    tr.Commit()
                    regAppTbl.Dispose()
                    tr.Dispose()
                    Exit Sub
                Else
                    ' The reference was never added to the database, so it is disposed here. The
                    ' transaction then ends without Commit, which also rolls back the block
                    ' definition made in this run, so the next run builds it again.
                    blkRef.Dispose()
                End If
            Else
                ' This is the reuse path: the stored definition is referenced without rebuilding
                ' its geometry.
                Dim btrid As ObjectId = bt("Vcad" & NAREDBA & IME_LEJERA)
                Dim blkRef As New BlockReference(ptOrigen, btrid)
                identifikator = 0
                blkRef.Rotation = ROTACIJA_OBJEKTA
                Dim myJig As New Class_jig(blkRef)
                Dim ed As Editor = Doc.Editor
                ed.Drag(myJig)
                ' This acceptance handling matches the first branch, so changes to the XData
                ' layout or the layer must be made in both places.
                If identifikator = 1 Then
                    ' registra la aplicazione
                    Dim regAppTbl As RegAppTable = DirectCast(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    If regAppTbl.Has("VcadShema") = False Then
                        regAppTbl.UpgradeOpen()
                        Dim ratRec As New RegAppTableRecord
                        ratRec.Name = "VcadShema"
                        regAppTbl.Add(ratRec)
                        tr.AddNewlyCreatedDBObject(ratRec, True)
                    End If
                    ' definisce il typedvalues per l'array
                    Dim xDataList(10) As TypedValue
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    xDataList.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim xDataSet As New ResultBuffer(xDataList)
                    blkRef.XData = xDataSet

                    blkRef.Position = New Point3d(blkRef.Position.X, blkRef.Position.Y, 0.0)
                    blkRef.SetDatabaseDefaults(db)
                    blkRef.Layer = IME_LEJERA
                    Dim blkTableRecord As BlockTableRecord = DirectCast(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                    blkTableRecord.AppendEntity(blkRef)
                    tr.AddNewlyCreatedDBObject(blkRef, True)
                    ' Only the reference and any newly registered application are saved here,
                    ' because the definition already existed.
                    tr.Commit()
                    regAppTbl.Dispose()
                    tr.Dispose()
                Else
                    ' If the drag is not accepted, nothing is added and the transaction ends
                    ' without Commit.
                    blkRef.Dispose()
                End If
            End If

        End Using
    End Sub

End Module
