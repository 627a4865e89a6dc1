Imports System.Math
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports Teigha.Colors


Partial Module FM_Module1

    Public Sub EVO_ZASUN()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = doc.Database

        ' The definition is drawn around the origin, so the reference position is the point the
        ' symbol centres on.
        Dim ptStart As New Point3d(0, 0, 0)

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction

            ' Open the Block table for read
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

            ' The block name combines NAREDBA and IME_LEJERA, so each pair gets its own
            ' definition. When one already exists, its geometry is reused as is, and changes to
            ' the drawing code below never reach drawings that already hold the block.
            If acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then

                ' Open the Block table for write
                acBlkTbl.UpgradeOpen()
                Dim acBlkTblRec As New BlockTableRecord

                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA

                ' A non-explodable block keeps the xdata-tagged reference as a single object.
                acBlkTblRec.Explodable = False

                ' Add to the block table and to the transaction
                acBlkTbl.Add(acBlkTblRec)
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                ' POINTS         
                Dim pt1 As Point3d = PolarPoint(ptStart, KUT0, 0.3)

                ' With KUT90 opposite KUT270 and KUT0 opposite KUT180, pt2 to pt9 and pt4 to pt7
                ' cross at ptStart. Together they form the two valve triangles, 0.6 wide and 0.4
                ' high.
                Dim pt2 As Point3d = PolarPoint(pt1, KUT270, 0.2)
                Dim pt3 As Point3d = PolarPoint(pt1, KUT270, 0.24)
                Dim pt4 As Point3d = PolarPoint(pt1, KUT90, 0.2)
                Dim pt5 As Point3d = PolarPoint(pt1, KUT90, 0.24)

                Dim pt6 As Point3d = PolarPoint(ptStart, KUT180, 0.3)
                Dim pt7 As Point3d = PolarPoint(pt6, KUT270, 0.2)
                Dim pt8 As Point3d = PolarPoint(pt6, KUT270, 0.24)
                Dim pt9 As Point3d = PolarPoint(pt6, KUT90, 0.2)
                Dim pt10 As Point3d = PolarPoint(pt6, KUT90, 0.24)

                ' LINES 
                Dim acLine As Line
                acLine = New Line(pt2, pt9)
                acLine.SetDatabaseDefaults(acCurDb)
                ' Layer is set after SetDatabaseDefaults for the same reason. Every entity of the
                ' symbol goes on IME_LEJERA.
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                acLine = New Line(pt4, pt7)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                ' pt3 to pt5 and pt8 to pt10 are end bars 0.48 long, 0.24 each side of pt1 and
                ' pt6, so they stand past the 0.4 triangle height.
                acLine = New Line(pt3, pt5)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                acLine = New Line(pt8, pt10)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                ' POINTS
                Dim pt11 As Point3d = PolarPoint(ptStart, KUT0, 0.15)
                Dim pt12 As Point3d = PolarPoint(ptStart, KUT180, 0.15)

                ' pt13 to pt16 are the corners of a 0.3 by 0.2 box centred on ptStart, drawn over
                ' the crossing point.
                Dim pt13 As Point3d = PolarPoint(pt11, KUT90, 0.1)
                Dim pt14 As Point3d = PolarPoint(pt11, KUT270, 0.1)

                Dim pt15 As Point3d = PolarPoint(pt12, KUT90, 0.1)
                Dim pt16 As Point3d = PolarPoint(pt12, KUT270, 0.1)

                ' LINES 
                acLine = New Line(pt13, pt14)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                acLine = New Line(pt15, pt16)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                acLine = New Line(pt13, pt15)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                acLine = New Line(pt14, pt16)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)


                ' This is the record just added, looked up again by its name.
                Dim ObjectId As ObjectId = acBlkTbl(acBlkTblRec.Name)
                ' Create a Block reference 
                Dim acBlkRef As BlockReference = New BlockReference(ptStart, ObjectId)
                ' identifikator is a shared module field, so it is reset before every drag and a
                ' value left by an earlier run cannot count as acceptance.
                identifikator = 0
                ' Rotation is set before Drag so the preview already shows the final orientation.
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim MyJig As Class_jig = New Class_jig(acBlkRef)
                Dim MyEditor As Editor = doc.Editor()
                Call MyEditor.Drag(MyJig)

                ' Nothing is written to the drawing unless identifikator is 1 after Drag returns.
                If identifikator = 1 Then

                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    ' Check to see if our AppName is in the RegApp table; if not, add
                    If acRegAppTbl.Has("VcadShema") = False Then

                        ' Open RegApp table for write
                        acRegAppTbl.UpgradeOpen()

                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"

                        ' Add the new RegApp to the RegApp Table and the Transaction
                        acRegAppTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                    End If

                    ' Create the Xdata: the application name (type 1001)
                    ' followed by string values (type 1000).
                    Dim acXdataForApp(10) As TypedValue

                    ' The 1001 app name must come first and must already be in the RegApp table
                    ' before XData is assigned, which is why the table is checked above. Slots 1
                    ' to 3 hold name, profile and working pressure; slots 4 to 10 are "0", 11
                    ' values in all.
                    acXdataForApp.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    acXdataForApp.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    acXdataForApp.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    acXdataForApp.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 4)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 5)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 6)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 7)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 8)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 9)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 10)

                    ' Define the ResultBuffer object
                    ' The value of Xdata is of type ResultBuffer.
                    ' It is a collection of an array of typedvalues. 
                    Dim rbXdata As New ResultBuffer(acXdataForApp)
                    ' Assign the resultbuffer to the Xdata property of the block reference.
                    acBlkRef.XData = rbXdata


                    ' The drag point may carry an elevation. Z is forced to 0 so the symbol lies
                    ' in the XY plane.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)

                    ' Assign the layer to the block reference
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    ' This must follow SetDatabaseDefaults, which would otherwise leave the
                    ' reference on the current layer.
                    acBlkRef.Layer = IME_LEJERA

                    ' Add the block reference to the model space
                    Dim acBlkTblRec2 As BlockTableRecord
                    acBlkTblRec2 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acBlkTblRec2.Origin = ptStart
                    acBlkTblRec2.AppendEntity(acBlkRef)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Commit happens only when the drag was accepted. Otherwise the Using block
                    ' disposes the transaction uncommitted, which aborts it. That also discards a
                    ' block definition created above, so the next run builds it again.
                    acTrans.Commit()

                    acRegAppTbl.Dispose()
                    acTrans.Dispose() ' Objekt dispose am Ende des Befehls
                End If

            Else

                ' Same name rule as the check above; both must stay in step.
                Dim name As String = "Vcad" & NAREDBA & IME_LEJERA
                Dim ObjectId As ObjectId = acBlkTbl(name)
                ' Create a Block reference 
                Dim acBlkRef As BlockReference = New BlockReference(ptStart, ObjectId)
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim MyJig As Class_jig = New Class_jig(acBlkRef)
                Dim MyEditor As Editor = doc.Editor()
                Call MyEditor.Drag(MyJig)

                If identifikator = 1 Then

                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    ' Check to see if our AppName is in the RegApp table; if not, add
                    If acRegAppTbl.Has("VcadShema") = False Then

                        ' Open RegApp table for write
                        acRegAppTbl.UpgradeOpen()

                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"

                        ' Add the new RegApp to the RegApp Table and the Transaction
                        acRegAppTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                    End If

                    ' Create the Xdata: the application name (type 1001)
                    ' followed by string values (type 1000).
                    Dim acXdataForApp(10) As TypedValue

                    acXdataForApp.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    acXdataForApp.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    acXdataForApp.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    acXdataForApp.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 4)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 5)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 6)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 7)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 8)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 9)
                    acXdataForApp.SetValue(New TypedValue(1000, "0"), 10)

                    ' Define the ResultBuffer object
                    ' The value of Xdata is of type ResultBuffer.
                    ' It is a collection of an array of typedvalues. 
                    Dim rbXdata As New ResultBuffer(acXdataForApp)
                    ' Assign the resultbuffer to the Xdata property of the block reference.
                    acBlkRef.XData = rbXdata


                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)

                    ' Assign the layer to the block reference
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA

                    ' Add the block reference to the model space
                    Dim acBlkTblRec2 As BlockTableRecord
                    acBlkTblRec2 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acBlkTblRec2.AppendEntity(acBlkRef)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    acTrans.Commit()

                    acRegAppTbl.Dispose()
                    acTrans.Dispose() ' Objekt dispose am Ende des Befehls
                End If

            End If
        End Using

    End Sub


End Module
