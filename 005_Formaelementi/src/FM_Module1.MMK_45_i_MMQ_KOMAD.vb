' Two commands that let the user place a fitting symbol in model space as a block reference. Each
' one looks up a block definition named "Vcad" & NAREDBA & IME_LEJERA and, if it is missing, first
' builds it from three arcs and two short lines drawn around the origin. It then lets the user
' drag a reference with Class_jig, and the module-level identifikator flag decides the outcome.
' When the flag is 1 after the drag, the reference gets "VcadShema" xdata, goes on layer
' IME_LEJERA and the transaction commits; otherwise nothing is written. An existing definition is
' reused unchanged, so when both commands run with the same NAREDBA and IME_LEJERA, the first one
' to run fixes the shape both will place.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime

Partial Module FM_Module1
    ''' <summary>
    ''' Places the variant whose side arc and leg are laid out along KUT45. All work happens in one
    ''' transaction, and every path except a confirmed drag leaves it uncommitted, so End Using
    ''' aborts it and any newly built definition is discarded with it.
    ''' </summary>
    Public Sub MMK_45_KOMAD()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim Origin As New Point3d(0, 0, 0)
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
            ' Block table lookup by name: each NAREDBA/IME_LEJERA combination gets its own
            ' definition, built only the first time it is missing.
            If acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                ' The table was opened ForRead, and adding a record to it requires write access.
                acBlkTbl.UpgradeOpen()
                Dim acBlkTblRec As New BlockTableRecord
                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' References to this definition cannot be exploded into loose arcs and lines.
                acBlkTblRec.Explodable = False

                ' Add the new block to the block table
                acBlkTbl.Add(acBlkTblRec)
                ' Registering the record with the transaction ties it to Commit; if the drag is
                ' cancelled, the definition is rolled back together with everything else.
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                Dim c1, c2, c3 As Point3d
                Dim acArc0, acArc1, acArc2 As Arc

                ' The first arc has radius 0.1, and its centre lies 0.1082 from the origin along
                ' KUT112. Arc angles are start and end angles measured from the X axis, and the
                ' arc sweeps counterclockwise from start to end.
                c1 = PolarPoint(Origin, KUT112, 0.1082)
                acArc0 = New Arc(c1, 0.1, KUT270, KUT315)
                acArc0.SetDatabaseDefaults(acCurDb)
                acBlkTblRec.AppendEntity(acArc0)
                acTrans.AddNewlyCreatedDBObject(acArc0, True)

                ' The second arc has radius 0.15 and its centre 0.3 along KUT180, so it ends on
                ' the origin-side leg that runs out to 0.15 along KUT180.
                c2 = PolarPoint(Origin, KUT180, 0.3)
                acArc1 = New Arc(c2, 0.15, KUT270, KUT90)
                acArc1.SetDatabaseDefaults(acCurDb)
                acBlkTblRec.AppendEntity(acArc1)
                acTrans.AddNewlyCreatedDBObject(acArc1, True)

                c3 = PolarPoint(Origin, KUT45, 0.3)
                ' The third arc has the same radius 0.15 with its centre 0.3 along KUT45. Its
                ' start and end angles are the second arc's angles each shifted by KUT45, matching
                ' its leg turned to the KUT45 direction.
                acArc2 = New Arc(c3, 0.15, KUT90 + KUT45, KUT270 + KUT45)
                acArc2.SetDatabaseDefaults(acCurDb)
                acBlkTblRec.AppendEntity(acArc2)
                acTrans.AddNewlyCreatedDBObject(acArc2, True)

                Dim KOORDINATA90xZ1, KOORDINATA90xZ2, KOORDINATA90xZ3, KOORDINATA90xZ4 As Point3d
                Dim acLine1 As Line

                ' Outer leg points sit at 0.3 * 0.5 = 0.15 from the origin and inner points at
                ' 0.0414. Each line spans inner to outer, so the two legs leave a gap around the
                ' origin.
                KOORDINATA90xZ1 = PolarPoint(Origin, KUT45, (0.3 * 0.5))
                KOORDINATA90xZ2 = PolarPoint(Origin, KUT180, (0.3 * 0.5))
                KOORDINATA90xZ3 = PolarPoint(Origin, KUT45, 0.0414)
                KOORDINATA90xZ4 = PolarPoint(Origin, KUT180, 0.0414)

                acLine1 = New Line(KOORDINATA90xZ3, KOORDINATA90xZ1)
                acLine1.SetDatabaseDefaults(acCurDb)
                ' Only the lines are put on IME_LEJERA explicitly; the arcs keep the layer that
                ' SetDatabaseDefaults gives them.
                acLine1.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine1)
                acTrans.AddNewlyCreatedDBObject(acLine1, True)

                acLine1 = New Line(KOORDINATA90xZ2, KOORDINATA90xZ4)
                acLine1.SetDatabaseDefaults(acCurDb)
                acLine1.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine1)
                acTrans.AddNewlyCreatedDBObject(acLine1, True)

                Dim acObjId As ObjectId
                ' Fetching the id by name from the table yields the record just added, since Add
                ' registered it under acBlkTblRec.Name.
                acObjId = acBlkTbl(acBlkTblRec.Name)

                ' The reference starts at the origin; the jig changes its position while the user
                ' drags.
                Dim acBlkRef As New BlockReference(Origin, acObjId)

                ' The flag is read after Drag to decide placement; resetting it first keeps a
                ' value left over from an earlier command from placing this symbol.
                identifikator = 0
                ' Rotation is set before the drag so the preview already shows the final
                ' orientation.
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim acClassJig1 As New Class_jig(acBlkRef)

                Dim acCurEd As Editor = acDoc.Editor
                ' Drag returns only when the user accepts or cancels the jig.
                acCurEd.Drag(acClassJig1)

                If identifikator = 1 Then
                    Dim acRegTbl As RegAppTable
                    ' Xdata can only be attached under an application name that exists in the
                    ' RegApp table, so "VcadShema" is added on first use.
                    acRegTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    If acRegTbl.Has("VcadShema") = False Then
                        acRegTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If

                    'Create and set the xdata for the block reference
                    Dim rb As ResultBuffer
                    ' tvs(10) holds 11 entries at indices 0..10: the application name first, then
                    ' ten strings in fixed order (IME_OBJEKTA, PROFIL_OBJEKTA, RADNI_TLAK and
                    ' seven "0" fields). Code reading the xdata relies on these positions.
                    Dim tvs(10) As TypedValue
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)

                    ' Assigning XData replaces any xdata the reference carried for this
                    ' application.
                    rb = New ResultBuffer(tvs)
                    acBlkRef.XData = rb
                    ' Z is forced to 0, so the symbol lies in the XY plane whatever point the jig
                    ' ended on.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0.0#)
                    ' SetDatabaseDefaults applies the current layer and other defaults, so the
                    ' explicit Layer must come after it to take effect.
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA

                    ' Add the new object to the block table record and the transaction
                    Dim acBlkTblRecord As BlockTableRecord
                    ' Model space is opened ForWrite because the new reference is appended to it.
                    acBlkTblRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acBlkTblRecord.Origin = Origin
                    acBlkTblRecord.AppendEntity(acBlkRef)
                    ' Until this call the reference was not part of the database, which is why the
                    ' cancel branch must dispose it itself.
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Save the new object to the database
                    acTrans.Commit()
                    acRegTbl.Dispose()
                    acTrans.Dispose()

                Else
                    ' On cancel the reference was never added to the database, so it is disposed
                    ' here; the uncommitted transaction then rolls back the rest.
                    acBlkRef.Dispose()
                End If
            Else
                ' The definition already exists and is reused as stored, so changing the geometry
                ' code above has no effect on drawings that already contain this name.
                Dim ime As String = "Vcad" & NAREDBA & IME_LEJERA
                Dim acObjId As ObjectId
                acObjId = acBlkTbl(ime)

                Dim acBlkRef As New BlockReference(Origin, acObjId)

                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim acClassJig1 As New Class_jig(acBlkRef)

                Dim acCurEd As Editor = acDoc.Editor
                acCurEd.Drag(acClassJig1)

                ' Placement steps match the first branch, except that the model-space Origin is
                ' not assigned here.
                If identifikator = 1 Then
                    Dim acRegTbl As RegAppTable
                    acRegTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    If acRegTbl.Has("VcadShema") = False Then
                        acRegTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If

                    'Create and set the xdata for the block reference
                    Dim rb As ResultBuffer
                    Dim tvs(10) As TypedValue
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)

                    rb = New ResultBuffer(tvs)
                    acBlkRef.XData = rb
                    ' The reference is flattened onto Z = 0 here just as in the first branch.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0.0#)
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA

                    ' Add the new object to the block table record and the transaction
                    Dim acBlkTblRecord As BlockTableRecord
                    acBlkTblRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' The reference is appended to model space before Commit so that Commit writes
                    ' it together with the xdata.
                    acBlkTblRecord.AppendEntity(acBlkRef)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Save the new object to the database
                    acTrans.Commit()
                    acRegTbl.Dispose()
                    acTrans.Dispose()

                Else
                    ' Cancel path: the reference was never added to the database, so it is
                    ' disposed here and the transaction aborts.
                    acBlkRef.Dispose()
                End If

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Places the variant laid out along KUT90. It follows the same create-or-reuse, drag, xdata
    ''' and commit flow as MMK_45_KOMAD, and it shares that method's block name formula.
    ''' </summary>
    Public Sub MMQ_KOMAD()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim Origin As New Point3d(0, 0, 0)
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
            If acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                acBlkTbl.UpgradeOpen()
                Dim acBlkTblRec As New BlockTableRecord
                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA
                acBlkTblRec.Explodable = False

                ' Add the new block to the block table
                acBlkTbl.Add(acBlkTblRec)
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                Dim c1, c2, c3 As Point3d
                Dim acArc0, acArc1, acArc2 As Arc

                ' The first arc has radius 0.1, and its centre lies 0.1414 along KUT90 + KUT45. It
                ' sweeps counterclockwise from KUT270 to KUT0.
                c1 = PolarPoint(Origin, KUT90 + KUT45, 0.1414)
                acArc0 = New Arc(c1, 0.1, KUT270, KUT0)
                acArc0.SetDatabaseDefaults(acCurDb)
                acBlkTblRec.AppendEntity(acArc0)
                acTrans.AddNewlyCreatedDBObject(acArc0, True)

                ' The second arc is the same as in MMK_45_KOMAD: radius 0.15 with its centre 0.3
                ' along KUT180.
                c2 = PolarPoint(Origin, KUT180, 0.3)
                acArc1 = New Arc(c2, 0.15, KUT270, KUT90)
                acArc1.SetDatabaseDefaults(acCurDb)
                acBlkTblRec.AppendEntity(acArc1)
                acTrans.AddNewlyCreatedDBObject(acArc1, True)

                c3 = PolarPoint(Origin, KUT90, 0.3)
                ' The third arc's centre lies 0.3 along KUT90. Its start and end angles are the
                ' second arc's angles shifted by KUT90, so it mirrors the KUT180 side onto the
                ' KUT90 leg.
                acArc2 = New Arc(c3, 0.15, KUT90 + KUT90, KUT270 + KUT90)
                acArc2.SetDatabaseDefaults(acCurDb)
                acBlkTblRec.AppendEntity(acArc2)
                acTrans.AddNewlyCreatedDBObject(acArc2, True)

                Dim KOORDINATA90xZ1, KOORDINATA90xZ2, KOORDINATA90xZ3, KOORDINATA90xZ4 As Point3d
                Dim acLine1 As Line

                ' Outer leg points sit at 0.15 and inner points at 0.2 * 0.5 = 0.1 from the
                ' origin, leaving a wider central gap than the 0.0414 used in MMK_45_KOMAD.
                KOORDINATA90xZ1 = PolarPoint(Origin, KUT90, (0.3 * 0.5))
                KOORDINATA90xZ2 = PolarPoint(Origin, KUT180, (0.3 * 0.5))
                KOORDINATA90xZ3 = PolarPoint(Origin, KUT90, (0.2 * 0.5))
                KOORDINATA90xZ4 = PolarPoint(Origin, KUT180, (0.2 * 0.5))

                acLine1 = New Line(KOORDINATA90xZ3, KOORDINATA90xZ1)
                acLine1.SetDatabaseDefaults(acCurDb)
                acLine1.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine1)
                acTrans.AddNewlyCreatedDBObject(acLine1, True)

                acLine1 = New Line(KOORDINATA90xZ2, KOORDINATA90xZ4)
                acLine1.SetDatabaseDefaults(acCurDb)
                acLine1.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine1)
                acTrans.AddNewlyCreatedDBObject(acLine1, True)

                Dim acObjId As ObjectId
                acObjId = acBlkTbl(acBlkTblRec.Name)

                ' The reference starts at the origin and takes its final position from the jig.
                Dim acBlkRef As New BlockReference(Origin, acObjId)

                ' The flag is cleared so that only a drag in this call can set it to 1 and trigger
                ' placement.
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim acClassJig1 As New Class_jig(acBlkRef)

                Dim acCurEd As Editor = acDoc.Editor
                acCurEd.Drag(acClassJig1)

                If identifikator = 1 Then
                    Dim acRegTbl As RegAppTable
                    ' The "VcadShema" application must be registered before xdata under that name
                    ' can be attached.
                    acRegTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    If acRegTbl.Has("VcadShema") = False Then
                        acRegTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If

                    'Create and set the xdata for the block reference
                    Dim rb As ResultBuffer
                    ' These are the same 11 positional xdata fields as in MMK_45_KOMAD, so readers
                    ' can treat both symbols alike.
                    Dim tvs(10) As TypedValue
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)

                    rb = New ResultBuffer(tvs)
                    acBlkRef.XData = rb
                    ' Z is forced to 0 after the drag so the symbol lies in the XY plane.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0.0#)
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    ' The layer is set after SetDatabaseDefaults so it is not overwritten by the
                    ' current layer.
                    acBlkRef.Layer = IME_LEJERA

                    ' Add the new object to the block table record and the transaction
                    Dim acBlkTblRecord As BlockTableRecord
                    acBlkTblRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acBlkTblRecord.Origin = Origin
                    acBlkTblRecord.AppendEntity(acBlkRef)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Save the new object to the database
                    acTrans.Commit()
                    acRegTbl.Dispose()
                    acTrans.Dispose()

                Else
                    ' Cancelled drag: the reference is disposed here because it never entered the
                    ' database.
                    acBlkRef.Dispose()
                End If
            Else
                ' Reuse branch: the stored geometry is placed unchanged, whichever command built
                ' it.
                Dim ime As String = "Vcad" & NAREDBA & IME_LEJERA
                Dim acObjId As ObjectId
                acObjId = acBlkTbl(ime)

                Dim acBlkRef As New BlockReference(Origin, acObjId)

                identifikator = 0
                ' Rotation is applied before Drag so the jig preview matches the final placement.
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim acClassJig1 As New Class_jig(acBlkRef)

                Dim acCurEd As Editor = acDoc.Editor
                acCurEd.Drag(acClassJig1)

                ' Placement goes ahead only if the drag left identifikator at 1.
                If identifikator = 1 Then
                    Dim acRegTbl As RegAppTable
                    acRegTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    If acRegTbl.Has("VcadShema") = False Then
                        acRegTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If

                    'Create and set the xdata for the block reference
                    Dim rb As ResultBuffer
                    ' Same xdata layout as above: the application name, then ten positional
                    ' strings.
                    Dim tvs(10) As TypedValue
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    tvs.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)

                    rb = New ResultBuffer(tvs)
                    acBlkRef.XData = rb
                    ' The reference is flattened onto Z = 0 before it is appended to model space.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0.0#)
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA

                    ' Add the new object to the block table record and the transaction
                    Dim acBlkTblRecord As BlockTableRecord
                    acBlkTblRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Model space receives the reference only in the confirmed branch.
                    acBlkTblRecord.AppendEntity(acBlkRef)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Save the new object to the database
                    acTrans.Commit()
                    acRegTbl.Dispose()
                    acTrans.Dispose()

                Else
                    ' Cancel path: the reference is disposed, and End Using aborts the uncommitted
                    ' transaction.
                    acBlkRef.Dispose()
                End If

            End If

        End Using

    End Sub
End Module
