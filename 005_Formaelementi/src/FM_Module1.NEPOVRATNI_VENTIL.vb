' Places a symbol block in model space of the active drawing, building its definition only on
' first use. The block is named from "Vcad", NAREDBA and IME_LEJERA; if the block table lacks it,
' eight lines on layer IME_LEJERA are drawn into a new, non-explodable definition, otherwise the
' stored one is reused. Either way a reference at the origin, rotated by ROTACIJA_OBJEKTA, is
' dragged by the user through Class_jig. Only when identifikator reads 1 afterwards does the
' reference get VcadShema extended data, go into model space and get committed. Everything runs in
' one transaction, so a rejected drag also discards a definition made during that call.
Imports System.Math
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Partial Module FM_Module1

    ''' <summary>
    ''' Takes no arguments; its inputs are the module-level values NAREDBA, IME_LEJERA,
    ''' ROTACIJA_OBJEKTA, IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK, and it learns the drag outcome
    ''' through identifikator.
    ''' </summary>
    Public Sub NEPOVRATNI_VENTIL()
        Dim ThisDrawing As Document
        ThisDrawing = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = ThisDrawing.Database
        Dim pnt0 As New Point3d(0, 0, 0)
        ' One transaction covers the block definition, the registered application and the
        ' reference, so nothing reaches the drawing unless Commit runs.
        Using myT As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim acBlkTbl As Teigha.DatabaseServices.BlockTable
            ' Opened read-only; UpgradeOpen switches to write only when a new definition must be
            ' added.
            acBlkTbl = myT.GetObject(acCurDb.BlockTableId, _
                                         Teigha.DatabaseServices.OpenMode.ForRead)
            Dim lijep_t, lijep_b, kraj, desni_k, desni_g, kraj_gore As Point3d
            Dim lijevi_k, lijevi_g, kraj1, kraj2, kraj3, kraj4 As Point3d
            Dim acBlkTblRec As Teigha.DatabaseServices.BlockTableRecord
            ' The same name string is the lookup key in both branches, so a second call with equal
            ' NAREDBA and IME_LEJERA reuses the first geometry.
            If acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                acBlkTbl.UpgradeOpen()
                acBlkTblRec = New Teigha.DatabaseServices.BlockTableRecord()
                'postavljamo ime
                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA
                'mogucnost izmjene
                acBlkTblRec.Explodable = False
                ' The record is added and registered with the transaction before any entity is
                ' appended to it.
                acBlkTbl.Add(acBlkTblRec)
                myT.AddNewlyCreatedDBObject(acBlkTblRec, True)
                ' Points on one side are offset from lijep_t, which sits 0.3 from the origin along
                ' KUT0, by 0.2 and 0.24 along KUT90 and KUT270.
                lijep_t = PolarPoint(pnt0, KUT0, 0.3)
                lijep_b = PolarPoint(lijep_t, KUT270, 0.2)
                kraj = PolarPoint(lijep_t, KUT270, 0.24)
                desni_g = PolarPoint(lijep_t, KUT90, 0.2)
                kraj_gore = PolarPoint(lijep_t, KUT90, 0.24)
                ' The other side mirrors this, starting 0.3 along KUT180 and using the same 0.2
                ' and 0.24 offsets.
                lijevi_k = PolarPoint(pnt0, KUT180, 0.3)
                desni_k = PolarPoint(lijevi_k, KUT270, 0.2)
                kraj1 = PolarPoint(lijevi_k, KUT270, 0.24)
                lijevi_g = PolarPoint(lijevi_k, KUT90, 0.2)
                kraj2 = PolarPoint(lijevi_k, KUT90, 0.24)

                ' This line and the next join the 0.2 offset point below one side to the 0.2 point
                ' above the other, so the two lines cross between the sides.
                Dim acLine As New Line(lijep_b, lijevi_g)
                ' SetDatabaseDefaults runs before Layer is set, otherwise it would replace
                ' IME_LEJERA with the current layer; Layer needs a layer of that name to exist in
                ' the drawing.
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                myT.AddNewlyCreatedDBObject(acLine, True)
                acLine = New Line(desni_g, desni_k)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                myT.AddNewlyCreatedDBObject(acLine, True)
                ' The end strokes use the 0.24 offsets, so each reaches 0.04 past the ends of the
                ' crossing lines.
                acLine = New Line(kraj, kraj_gore)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                myT.AddNewlyCreatedDBObject(acLine, True)
                acLine = New Line(kraj1, kraj2)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                myT.AddNewlyCreatedDBObject(acLine, True)

                ' desni_k, desni_g, lijevi_k and lijevi_g are reused with new values here; the
                ' earlier values are no longer needed.
                kraj3 = PolarPoint(pnt0, KUT0, 0.1)
                kraj4 = PolarPoint(pnt0, KUT180, 0.1)
                desni_k = PolarPoint(kraj3, KUT90, 0.15)
                desni_g = PolarPoint(kraj3, KUT270, 0.15)
                lijevi_k = PolarPoint(kraj4, KUT90, 0.15)
                lijevi_g = PolarPoint(kraj4, KUT270, 0.15)

                ' These four lines form a closed box: two sides 0.15 each way from points 0.1 on
                ' either side of the origin, then the two joins between their ends.
                acLine = New Line(desni_k, desni_g)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                myT.AddNewlyCreatedDBObject(acLine, True)
                acLine = New Line(lijevi_k, lijevi_g)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                myT.AddNewlyCreatedDBObject(acLine, True)
                acLine = New Line(desni_k, lijevi_k)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                myT.AddNewlyCreatedDBObject(acLine, True)
                acLine = New Line(desni_g, lijevi_g)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                myT.AddNewlyCreatedDBObject(acLine, True)

                Dim poid As Teigha.DatabaseServices.ObjectId
                ' The definition's ObjectId is read back from the table by name for the reference.
                poid = acBlkTbl(acBlkTblRec.Name)
                Dim acBlkRef As Blockreference
                acBlkRef = New Blockreference(pnt0, poid)
                ' Cleared before the drag so that a value left by an earlier call cannot count as
                ' acceptance.
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim USERJIG As New Class_jig(acBlkRef)
                Dim ed As Editor
                ed = ThisDrawing.Editor
                ' Drag blocks until the jig ends; the placed position and the outcome come back
                ' through the reference and identifikator.
                ed.Drag(USERJIG)

                If identifikator = 1 Then
                    Dim acRegAppTbl As Teigha.DatabaseServices.RegAppTable
                    acRegAppTbl = myT.GetObject(acCurDb.RegAppTableId, _
                                                Teigha.DatabaseServices.OpenMode.ForRead)
                    ' Extended data may only name an application registered in the RegAppTable, so
                    ' VcadShema is added on first use.
                    If acRegAppTbl.Has("VcadShema") = False Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New Teigha.DatabaseServices.RegAppTableRecord()
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        myT.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If

                    Dim acResBuf As Teigha.DatabaseServices.ResultBuffer
                    ' Dim acArr(10) gives eleven slots: the 1001 application name, then ten 1000
                    ' strings.
                    Dim acArr(10) As Teigha.DatabaseServices.TypedValue
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1001, "VcadShema"), 0)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, IME_OBJEKTA), 1)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, PROFIL_OBJEKTA), 2)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, RADNI_TLAK), 3)
                    ' Slots 4 to 10 are filled with "0" strings, keeping the record at a fixed
                    ' length of eleven entries.
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 4)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 5)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 6)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 7)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 8)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 9)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 10)

                    acResBuf = New Teigha.DatabaseServices.ResultBuffer(acArr)
                    ' Attached before the entity joins the database, so it is stored with it on
                    ' append.
                    acBlkRef.XData = acResBuf
                    ' Z is forced to 0 so the block lies in the XY plane wherever the drag left
                    ' it.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    ' As with the lines, defaults come first so the explicit layer wins.
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA
                    Dim acBlkTblRecs As Teigha.DatabaseServices.BlockTableRecord
                    acBlkTblRecs = myT.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' The model space origin is set to the origin point in this branch only.
                    acBlkTblRecs.Origin = pnt0
                    acBlkTblRecs.AppendEntity(acBlkRef)
                    myT.AddNewlyCreatedDBObject(acBlkRef, True)
                    ' Commit keeps the new definition, the registration and the placed reference
                    ' together.
                    myT.Commit()
                    acRegAppTbl.Dispose()
                    myT.Dispose()

                Else
                    ' Leaving without Commit aborts the transaction when the Using block ends,
                    ' which removes the definition created above as well.
                    acBlkRef.Dispose()
                    Exit Sub
                End If
            Else
                ' The stored definition is reused unchanged; no lines are redrawn.
                Dim blockName As String
                blockName = "Vcad" & NAREDBA & IME_LEJERA
                Dim poid As Teigha.DatabaseServices.ObjectId
                poid = acBlkTbl(blockName)
                Dim acBlkRef As Blockreference
                acBlkRef = New Blockreference(pnt0, poid)
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim USERJIG As New Class_jig(acBlkRef)
                Dim ed As Editor
                ed = ThisDrawing.Editor
                ed.Drag(USERJIG)
                ' Same acceptance test, data layout and placement as the first branch, without
                ' setting the model space origin.
                If identifikator = 1 Then
                    Dim acRegAppTbl As Teigha.DatabaseServices.RegAppTable
                    acRegAppTbl = myT.GetObject(acCurDb.RegAppTableId, _
                                                Teigha.DatabaseServices.OpenMode.ForRead)
                    If acRegAppTbl.Has("VcadShema") = False Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New Teigha.DatabaseServices.RegAppTableRecord()
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        myT.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If

                    Dim acResBuf As Teigha.DatabaseServices.ResultBuffer
                    Dim acArr(10) As Teigha.DatabaseServices.TypedValue
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1001, "VcadShema"), 0)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, IME_OBJEKTA), 1)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, PROFIL_OBJEKTA), 2)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, RADNI_TLAK), 3)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 4)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 5)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 6)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 7)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 8)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 9)
                    acArr.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 10)

                    acResBuf = New Teigha.DatabaseServices.ResultBuffer(acArr)
                    acBlkRef.XData = acResBuf
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA
                    Dim acBlkTblRecs As Teigha.DatabaseServices.BlockTableRecord
                    acBlkTblRecs = myT.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acBlkTblRecs.AppendEntity(acBlkRef)
                    myT.AddNewlyCreatedDBObject(acBlkRef, True)
                    myT.Commit()
                    acRegAppTbl.Dispose()
                    myT.Dispose()
                Else
                    ' The transaction ends uncommitted, so the drawing is left as it was before
                    ' the call.
                    acBlkRef.Dispose()
                End If
            End If
        End Using
    End Sub


End Module
