' Two commands each insert one small symbol into the active drawing. Each symbol is a named block
' that the user places by dragging. Both follow the same path: open the block table, reuse the
' definition named "Vcad" & NAREDBA & IME_LEJERA if it exists, or else build it from lines on
' layer IME_LEJERA. A BlockReference at the origin is then rotated by ROTACIJA_OBJEKTA and handed
' to Class_jig through Editor.Drag. Only when the module-level identifikator equals 1 after the
' drag is the reference tagged with "VcadShema" extended data, added to model space and committed.
' The name does not depend on which command runs, so whichever command first creates a given name
' fixes the geometry that both commands later reuse under it.
Imports System
Imports System.Math
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports acadApp = Bricscad.ApplicationServices.Application
Partial Module FM_Module1

    ''' <summary>
    ''' Builds or reuses the plain symbol: three lines that meet at one point. Then it runs the
    ''' drag-and-place sequence described for the module.
    ''' </summary>
    Public Sub PE_TULJAK()

        Dim acDoc As Document
        acDoc = acadApp.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = acDoc.Database

        Dim ishodiste As Point3d = New Point3d(0, 0, 0)

        ' Commit is called only on the accepted path. If the drag is cancelled, the transaction is
        ' disposed without Commit and aborts, so a block definition created earlier in this same
        ' run is rolled back too.
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            ' Get block table for reading
            Dim acBlkTbl As BlockTable
            ' The table is opened read-only and upgraded only when a new definition must be added.
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

            ' Check the block name, to see whether it's
            ' already in use
            If Not acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) Then

                ' Add on a symbol table requires write access, so the read-only table is upgraded
                ' here before the new record is inserted.
                acBlkTbl.UpgradeOpen()

                ' Add the new block to the block table
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = New BlockTableRecord()
                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' References to this block cannot be exploded, so the three lines always stay
                ' grouped with the extended data attached to the reference.
                acBlkTblRec.Explodable = False
                acBlkTbl.Add(acBlkTblRec)
                ' Registering the new record with the transaction makes it follow the
                ' transaction's commit or abort like every other object created here.
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                ' Points 1 and 2 lie 0.3 from the origin along KUT0 and KUT180. Points 3 and 4 lie
                ' 0.2 from point 2 along KUT90 and KUT270. Point 2 is the shared end of all three
                ' lines.
                Dim geom_tocka_1 As Point3d = PolarPoint((ishodiste), KUT0, 0.3)
                Dim geom_tocka_2 As Point3d = PolarPoint((ishodiste), KUT180, 0.3)
                Dim geom_tocka_3 As Point3d = PolarPoint(geom_tocka_2, KUT90, 0.2)
                Dim geom_tocka_4 As Point3d = PolarPoint(geom_tocka_2, KUT270, 0.2)

                Dim acLine_PE_tuljak As Line

                ' The first line runs from point 2 to point 1; the next two run from point 2 out
                ' to points 3 and 4.
                acLine_PE_tuljak = New Line(geom_tocka_2, geom_tocka_1)
                ' SetDatabaseDefaults assigns the current layer among other properties, so Layer
                ' must be set after it or the explicit layer would be overwritten. The layer
                ' IME_LEJERA must already exist in the drawing.
                acLine_PE_tuljak.SetDatabaseDefaults(acCurDb)
                acLine_PE_tuljak.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine_PE_tuljak)
                acTrans.AddNewlyCreatedDBObject(acLine_PE_tuljak, True)
                ' The variable is reused, but each New creates a separate entity that must be
                ' appended and registered on its own.
                acLine_PE_tuljak = New Line(geom_tocka_2, geom_tocka_3)
                acLine_PE_tuljak.SetDatabaseDefaults(acCurDb)
                acLine_PE_tuljak.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine_PE_tuljak)
                acTrans.AddNewlyCreatedDBObject(acLine_PE_tuljak, True)
                acLine_PE_tuljak = New Line(geom_tocka_2, geom_tocka_4)
                acLine_PE_tuljak.SetDatabaseDefaults(acCurDb)
                acLine_PE_tuljak.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine_PE_tuljak)
                acTrans.AddNewlyCreatedDBObject(acLine_PE_tuljak, True)

                ' Create a BlockReference object for the new block

                Dim index_bloka As ObjectId = acBlkTbl(acBlkTblRec.Name)
                Dim acBlkRef As BlockReference
                ' The reference starts at the origin; its final position comes from the jig.
                acBlkRef = New BlockReference(ishodiste, index_bloka)
                ' Only the value 1 after Drag is treated as acceptance. Resetting to 0 first keeps
                ' a value left from an earlier command from placing the symbol without the user
                ' confirming.
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA

                Dim myEntityJig As Class_jig
                myEntityJig = New Class_jig(acBlkRef)

                Dim acDocEditor As Editor
                acDocEditor = acDoc.Editor

                ' The reference is not yet in the database while it is dragged. It is added only
                ' in the accepted branch below.
                acDocEditor.Drag(myEntityJig)

                ' Acceptance path: make sure the application name is registered, attach extended
                ' data, then append the reference to model space.
                If identifikator = 1 Then

                    ' Extended data can only be attached under an application name registered in
                    ' the RegApp table, so the name is added on first use and left alone
                    ' afterwards.
                    Dim rAppTbl As RegAppTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    If Not rAppTbl.Has("VcadShema") Then
                        rAppTbl.UpgradeOpen()
                        Dim rAppTblRcd As New RegAppTableRecord
                        rAppTblRcd.Name = "VcadShema"
                        rAppTbl.Add(rAppTblRcd)
                        acTrans.AddNewlyCreatedDBObject(rAppTblRcd, True)
                    End If

                    '"Create xData to attach to your block reference created earlier

                    Dim DataToAdd_block(10) As TypedValue
                    ' Group code 1001 must come first and names the registered application. Then
                    ' come eleven-slot data: three 1000 string fields taken from IME_OBJEKTA,
                    ' PROFIL_OBJEKTA and RADNI_TLAK, followed by seven string fields fixed at "0".
                    DataToAdd_block(0) = New TypedValue(1001, "VcadShema")
                    DataToAdd_block(1) = New TypedValue(1000, IME_OBJEKTA)
                    DataToAdd_block(2) = New TypedValue(1000, PROFIL_OBJEKTA)
                    DataToAdd_block(3) = New TypedValue(1000, RADNI_TLAK)
                    DataToAdd_block(4) = New TypedValue(1000, "0")
                    DataToAdd_block(5) = New TypedValue(1000, "0")
                    DataToAdd_block(6) = New TypedValue(1000, "0")
                    DataToAdd_block(7) = New TypedValue(1000, "0")
                    DataToAdd_block(8) = New TypedValue(1000, "0")
                    DataToAdd_block(9) = New TypedValue(1000, "0")
                    DataToAdd_block(10) = New TypedValue(1000, "0")

                    Dim rbBlock As New ResultBuffer(DataToAdd_block)
                    acBlkRef.XData = rbBlock
                    ' Keeps the X and Y chosen during the drag and forces Z to 0, so the symbol
                    ' always lies in the XY plane whatever elevation the jig produced.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    ' As with the lines, defaults are applied first and the layer afterwards, so
                    ' the reference ends up on IME_LEJERA rather than the current layer.
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA

                    ' Add the block reference to the model space

                    Dim acBlkTblRecSym As BlockTableRecord
                    ' Model space is opened for write only now, after the user has accepted,
                    ' because appending requires write access.
                    acBlkTblRecSym = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Of the four placement branches, only the two that create a new definition
                    ' set the model-space Origin to the origin; the two reuse branches leave it
                    ' unchanged.
                    acBlkTblRecSym.Origin = ishodiste
                    acBlkTblRecSym.AppendEntity(acBlkRef)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Save the changes and dispose of the transaction
                    acTrans.Commit()
                    ' These explicit Dispose calls come after Commit. End Using then disposes the
                    ' transaction again on leaving the block.
                    rAppTbl.Dispose()
                    acTrans.Dispose()

                Else
                    ' On cancel the reference was never appended to the database, so it is
                    ' disposed here. The uncommitted transaction then discards the block
                    ' definition created above.
                    acBlkRef.Dispose()
                End If


            Else
                ' Reuse path: the existing definition is inserted as it is, even if it was built
                ' by the other command under the same name.
                Dim BlockName As [String] = "Vcad" & NAREDBA & IME_LEJERA
                Dim index_bloka As ObjectId = acBlkTbl(BlockName)
                Dim acBlkRef As BlockReference
                acBlkRef = New BlockReference(ishodiste, index_bloka)
                ' Same acceptance protocol as the new-definition branch: cleared before Drag and
                ' tested for 1 afterwards.
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA

                Dim myEntityJig As Class_jig
                myEntityJig = New Class_jig(acBlkRef)

                Dim acDocEditor As Editor
                acDocEditor = acDoc.Editor

                ' Only the definition lookup differs from the branch above; drag, tagging and
                ' insertion are identical.
                acDocEditor.Drag(myEntityJig)

                If identifikator = 1 Then

                    Dim rAppTbl As RegAppTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    ' This check matters here too, because the block definition may have been
                    ' created in a run that never registered the name.
                    If Not rAppTbl.Has("VcadShema") Then
                        rAppTbl.UpgradeOpen()
                        Dim rAppTblRcd As New RegAppTableRecord
                        rAppTblRcd.Name = "VcadShema"
                        rAppTbl.Add(rAppTblRcd)
                        acTrans.AddNewlyCreatedDBObject(rAppTblRcd, True)
                    End If

                    '"Create xData to attach to your block reference created earlier

                    Dim DataToAdd_block(10) As TypedValue
                    ' The extended data layout is the same eleven entries as in the other
                    ' branches, so code that reads "VcadShema" data sees one format from both
                    ' commands.
                    DataToAdd_block(0) = New TypedValue(1001, "VcadShema")
                    DataToAdd_block(1) = New TypedValue(1000, IME_OBJEKTA)
                    DataToAdd_block(2) = New TypedValue(1000, PROFIL_OBJEKTA)
                    DataToAdd_block(3) = New TypedValue(1000, RADNI_TLAK)
                    DataToAdd_block(4) = New TypedValue(1000, "0")
                    DataToAdd_block(5) = New TypedValue(1000, "0")
                    DataToAdd_block(6) = New TypedValue(1000, "0")
                    DataToAdd_block(7) = New TypedValue(1000, "0")
                    DataToAdd_block(8) = New TypedValue(1000, "0")
                    DataToAdd_block(9) = New TypedValue(1000, "0")
                    DataToAdd_block(10) = New TypedValue(1000, "0")

                    Dim rbBlock As New ResultBuffer(DataToAdd_block)
                    acBlkRef.XData = rbBlock
                    ' Z is flattened to 0 here as well before the defaults and layer are applied.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)

                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA


                    ' Add the block reference to the model space

                    Dim acBlkTblRecSym As BlockTableRecord
                    acBlkTblRecSym = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Unlike the new-definition branch, model space's Origin is not touched before
                    ' the append.
                    acBlkTblRecSym.AppendEntity(acBlkRef)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Save the changes and dispose of the transaction
                    acTrans.Commit()
                    rAppTbl.Dispose()
                    acTrans.Dispose()

                Else
                    ' The existing definition is kept. Only the unplaced reference is disposed,
                    ' and nothing else was changed in the transaction.
                    acBlkRef.Dispose()
                End If

            End If

        End Using


    End Sub

    ''' <summary>
    ''' Same flow as PE_TULJAK, with a four-point variant of the symbol. Because the block name
    ''' comes only from NAREDBA and IME_LEJERA, this command reuses a definition PE_TULJAK already
    ''' made under that name, and PE_TULJAK likewise reuses one made here.
    ''' </summary>
    Public Sub PE_TULJAK_S_PRIRUBNICOM()

        Dim acDoc As Document
        acDoc = acadApp.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = acDoc.Database

        Dim ishodiste As Point3d = New Point3d(0, 0, 0)

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            ' Get block table for reading
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

            ' Check the block name, to see whether it's
            ' already in use
            If Not acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) Then

                acBlkTbl.UpgradeOpen()

                ' Add the new block to the block table
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = New BlockTableRecord()
                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA
                acBlkTblRec.Explodable = False
                acBlkTbl.Add(acBlkTblRec)
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                ' Points 1 and 2 match the plain symbol. Points 3 and 5 lie 0.2 from point 2 along
                ' KUT90 and KUT270. Points 4 and 6 lie 0.24 along the same angles, and points 7
                ' and 8 move 0.01 from points 4 and 6 along KUT0.
                Dim geom_tocka_1 As Point3d = PolarPoint((ishodiste), KUT0, 0.3)
                Dim geom_tocka_2 As Point3d = PolarPoint((ishodiste), KUT180, 0.3)
                Dim geom_tocka_3 As Point3d = PolarPoint(geom_tocka_2, KUT90, 0.2)
                Dim geom_tocka_4 As Point3d = PolarPoint(geom_tocka_2, KUT90, 0.24)
                Dim geom_tocka_5 As Point3d = PolarPoint(geom_tocka_2, KUT270, 0.2)
                Dim geom_tocka_6 As Point3d = PolarPoint(geom_tocka_2, KUT270, 0.24)
                Dim geom_tocka_7 As Point3d = PolarPoint(geom_tocka_4, KUT0, 0.01)
                Dim geom_tocka_8 As Point3d = PolarPoint(geom_tocka_6, KUT0, 0.01)

                Dim acLine_PE_tuljak As Line

                ' Three lines: the 0.6 segment from point 2 to point 1, a 0.4 segment from point 5
                ' to point 3 through point 2, and a 0.48 segment from point 8 to point 7 offset
                ' 0.01 along KUT0.
                acLine_PE_tuljak = New Line(geom_tocka_2, geom_tocka_1)
                ' Defaults come before the layer for the same reason as in PE_TULJAK.
                acLine_PE_tuljak.SetDatabaseDefaults(acCurDb)
                acLine_PE_tuljak.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine_PE_tuljak)
                acTrans.AddNewlyCreatedDBObject(acLine_PE_tuljak, True)
                acLine_PE_tuljak = New Line(geom_tocka_5, geom_tocka_3)
                acLine_PE_tuljak.SetDatabaseDefaults(acCurDb)
                acLine_PE_tuljak.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine_PE_tuljak)
                acTrans.AddNewlyCreatedDBObject(acLine_PE_tuljak, True)
                acLine_PE_tuljak = New Line(geom_tocka_8, geom_tocka_7)
                acLine_PE_tuljak.SetDatabaseDefaults(acCurDb)
                acLine_PE_tuljak.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine_PE_tuljak)
                acTrans.AddNewlyCreatedDBObject(acLine_PE_tuljak, True)

                ' Create a BlockReference object for the new block

                Dim index_bloka As ObjectId = acBlkTbl(acBlkTblRec.Name)
                Dim acBlkRef As BlockReference
                acBlkRef = New BlockReference(ishodiste, index_bloka)
                ' Cleared before Drag so that only an acceptance in this run counts.
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA

                Dim myEntityJig As Class_jig
                myEntityJig = New Class_jig(acBlkRef)

                Dim acDocEditor As Editor
                acDocEditor = acDoc.Editor

                ' The reference is outside the database during the drag and is added only if
                ' identifikator becomes 1.
                acDocEditor.Drag(myEntityJig)

                If identifikator = 1 Then

                    Dim rAppTbl As RegAppTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    If Not rAppTbl.Has("VcadShema") Then
                        rAppTbl.UpgradeOpen()
                        Dim rAppTblRcd As New RegAppTableRecord
                        rAppTblRcd.Name = "VcadShema"
                        rAppTbl.Add(rAppTblRcd)
                        acTrans.AddNewlyCreatedDBObject(rAppTblRcd, True)
                    End If

                    '"Create xData to attach to your block reference created earlier

                    Dim DataToAdd_block(10) As TypedValue
                    DataToAdd_block(0) = New TypedValue(1001, "VcadShema")
                    DataToAdd_block(1) = New TypedValue(1000, IME_OBJEKTA)
                    DataToAdd_block(2) = New TypedValue(1000, PROFIL_OBJEKTA)
                    DataToAdd_block(3) = New TypedValue(1000, RADNI_TLAK)
                    DataToAdd_block(4) = New TypedValue(1000, "0")
                    DataToAdd_block(5) = New TypedValue(1000, "0")
                    DataToAdd_block(6) = New TypedValue(1000, "0")
                    DataToAdd_block(7) = New TypedValue(1000, "0")
                    DataToAdd_block(8) = New TypedValue(1000, "0")
                    DataToAdd_block(9) = New TypedValue(1000, "0")
                    DataToAdd_block(10) = New TypedValue(1000, "0")

                    Dim rbBlock As New ResultBuffer(DataToAdd_block)
                    acBlkRef.XData = rbBlock
                    ' Keeps the dragged X and Y and forces Z to 0.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA

                    ' Add the block reference to the model space

                    Dim acBlkTblRecSym As BlockTableRecord
                    acBlkTblRecSym = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' As in PE_TULJAK, only this new-definition branch sets model space's Origin.
                    acBlkTblRecSym.Origin = ishodiste
                    acBlkTblRecSym.AppendEntity(acBlkRef)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Save the changes and dispose of the transaction
                    acTrans.Commit()
                    rAppTbl.Dispose()
                    acTrans.Dispose()

                Else
                    ' Cancelling discards the reference, and the uncommitted transaction also
                    ' rolls back the new three-line definition.
                    acBlkRef.Dispose()
                End If


            Else
                ' Reuse path: whatever lines the existing definition holds are inserted, whichever
                ' command created it.
                Dim BlockName As [String] = "Vcad" & NAREDBA & IME_LEJERA
                Dim index_bloka As ObjectId = acBlkTbl(BlockName)
                Dim acBlkRef As BlockReference
                acBlkRef = New BlockReference(ishodiste, index_bloka)
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA

                Dim myEntityJig As Class_jig
                myEntityJig = New Class_jig(acBlkRef)

                Dim acDocEditor As Editor
                acDocEditor = acDoc.Editor

                ' Drag, tagging and insertion below match the new-definition branch of this
                ' command.
                acDocEditor.Drag(myEntityJig)

                If identifikator = 1 Then

                    Dim rAppTbl As RegAppTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    If Not rAppTbl.Has("VcadShema") Then
                        rAppTbl.UpgradeOpen()
                        Dim rAppTblRcd As New RegAppTableRecord
                        rAppTblRcd.Name = "VcadShema"
                        rAppTbl.Add(rAppTblRcd)
                        acTrans.AddNewlyCreatedDBObject(rAppTblRcd, True)
                    End If

                    '"Create xData to attach to your block reference created earlier

                    Dim DataToAdd_block(10) As TypedValue
                    DataToAdd_block(0) = New TypedValue(1001, "VcadShema")
                    DataToAdd_block(1) = New TypedValue(1000, IME_OBJEKTA)
                    DataToAdd_block(2) = New TypedValue(1000, PROFIL_OBJEKTA)
                    DataToAdd_block(3) = New TypedValue(1000, RADNI_TLAK)
                    DataToAdd_block(4) = New TypedValue(1000, "0")
                    DataToAdd_block(5) = New TypedValue(1000, "0")
                    DataToAdd_block(6) = New TypedValue(1000, "0")
                    DataToAdd_block(7) = New TypedValue(1000, "0")
                    DataToAdd_block(8) = New TypedValue(1000, "0")
                    DataToAdd_block(9) = New TypedValue(1000, "0")
                    DataToAdd_block(10) = New TypedValue(1000, "0")

                    Dim rbBlock As New ResultBuffer(DataToAdd_block)
                    acBlkRef.XData = rbBlock
                    ' Z is forced to 0 before the defaults and layer are applied.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA

                    ' Add the block reference to the model space

                    Dim acBlkTblRecSym As BlockTableRecord
                    acBlkTblRecSym = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Model space's Origin is left unchanged on this reuse path.
                    acBlkTblRecSym.AppendEntity(acBlkRef)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Save the changes and dispose of the transaction
                    acTrans.Commit()
                    rAppTbl.Dispose()
                    acTrans.Dispose()

                Else
                    ' Only the unplaced reference is disposed. The transaction ends without Commit
                    ' and has made no other change.
                    acBlkRef.Dispose()
                End If

            End If

        End Using


    End Sub


End Module
