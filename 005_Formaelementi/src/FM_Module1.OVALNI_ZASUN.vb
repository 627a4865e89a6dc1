' Builds a block made of an ellipse and four lines, then lets the user drag one reference of it
' into model space. The block definition is named from NAREDBA and IME_LEJERA. It is built the
' first time that name is missing and is reused on later calls. Class_jig drives the drag, and the
' module-level flag identifikator decides afterwards whether the reference is kept. A kept
' reference gets xdata under the VcadShema application with IME_OBJEKTA, PROFIL_OBJEKTA,
' RADNI_TLAK and seven "0" strings, and then the transaction commits. Otherwise the transaction
' ends uncommitted and every change it made is rolled back.
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Core
Imports Teigha
Imports Bricscad
Imports Bricscad.ApplicationServices
Imports Teigha.Colors
Imports System
Imports System.Math
Imports BrxMgd = Bricscad.Runtime
Imports System.Windows.Forms
Partial Module FM_Module1

    'FUNKCIJE ZA IZRACUN POLOGAJA

    '--------------CRTANJE-OVALNOG-ZASUNA-------------------------------
    Public Sub OVALNI_ZASUN()
        ' Works on whichever drawing is active when the command runs. The block origin and the
        ' starting position of the reference are both the world origin.
        Dim ADoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim ADb As Database = ADoc.Database
        Dim insertionPoint As New Point3d(0, 0, 0)

        ' All table, block and entity edits share this one transaction, so one Commit or its
        ' absence decides the fate of the whole call.
        Using btr As Transaction = ADb.TransactionManager.StartTransaction()
            Dim Block_table As BlockTable = btr.GetObject( _
                ADb.BlockTableId, OpenMode.ForRead)

            ' The name is the cache key: geometry is drawn only when no record with this name
            ' exists. Changing the drawing code below has no effect on a drawing that already
            ' holds the block.
            If Block_table.Has("Vcad" + NAREDBA + IME_LEJERA) = False Then
                Block_table.UpgradeOpen()
                ' Share the name of the block 
                Dim blockDef As New BlockTableRecord()
                blockDef.Name = "Vcad" + NAREDBA + IME_LEJERA
                ' With Explodable set to False, placed references cannot be exploded into their
                ' loose lines and ellipse.
                blockDef.Explodable = False

                ' Add blockTableRecord to the blockTable
                Block_table.Add(blockDef)
                ' The record must be in the table and registered with the transaction before
                ' entities can be appended to it.
                btr.AddNewlyCreatedDBObject(blockDef, True)

                Dim ucs_x_smjer As Vector3d = ADb.Ucsxdir
                Dim ucs_y_smjer As Vector3d = ADb.Ucsydir
                ' The UCS normal is the cross product of the UCS X and Y axes, so the ellipse lies
                ' in the current UCS plane, not always in world XY.
                Dim UCSNormal As Vector3d = ucs_x_smjer.CrossProduct(ucs_y_smjer)
                Dim NormalVector As Vector3d = UCSNormal.GetNormal
                ' The major axis vector (0, 0.15, 0) gives a major radius of 0.15 along Y. The
                ' ratio 0.5 gives a minor radius of 0.075. The angles 0 to 2π make a closed
                ' ellipse.
                Dim B As New Ellipse(insertionPoint, NormalVector, New Vector3d(0, 0.15, 0), 0.5, 0, 2 * PI)
                blockDef.AppendEntity(B)
                btr.AddNewlyCreatedDBObject(B, True)
                ' p1 is 0.3 from the origin in direction KUT0. p2 and p5 are 0.2 from p1 along
                ' KUT270 and KUT90, and p2a and p5a are 0.24 from p1 in those same directions,
                ' slightly further out.
                Dim p1 As Point3d = PolarPoint(insertionPoint, KUT0, 0.3)
                Dim p2 As Point3d = PolarPoint(p1, KUT270, 0.2)
                Dim p2a As Point3d = PolarPoint(p1, KUT270, 0.24)
                Dim p5 As Point3d = PolarPoint(p1, KUT90, 0.2)
                Dim p5a As Point3d = PolarPoint(p1, KUT90, 0.24)

                ' These points mirror the p1 group on the KUT180 side, giving four corners at 0.2
                ' and four end points at 0.24.
                Dim p3 As Point3d = PolarPoint(insertionPoint, KUT180, 0.3)
                Dim p4 As Point3d = PolarPoint(p3, KUT270, 0.2)
                Dim p4a As Point3d = PolarPoint(p3, KUT270, 0.24)
                Dim p6 As Point3d = PolarPoint(p3, KUT90, 0.2)
                Dim p6a As Point3d = PolarPoint(p3, KUT90, 0.24)



                Dim aLine As Line
                ' p2 to p6 and, next, p5 to p4 join opposite corners, so the two lines cross at
                ' the insertion point.
                aLine = New Line(p2, p6)
                aLine.SetDatabaseDefaults(ADb)
                aLine.Layer = IME_LEJERA
                blockDef.AppendEntity(aLine)
                btr.AddNewlyCreatedDBObject(aLine, True)

                ' Assigning Layer by name needs a layer called IME_LEJERA to exist in the drawing.
                aLine = New Line(p5, p4)
                aLine.SetDatabaseDefaults(ADb)
                aLine.Layer = IME_LEJERA
                blockDef.AppendEntity(aLine)
                btr.AddNewlyCreatedDBObject(aLine, True)

                ' This line and the next join the 0.24 points on each side, giving two end bars
                ' slightly longer than the 0.4 span between the corners.
                aLine = New Line(p2a, p5a)
                aLine.SetDatabaseDefaults(ADb)
                aLine.Layer = IME_LEJERA
                blockDef.AppendEntity(aLine)
                btr.AddNewlyCreatedDBObject(aLine, True)

                aLine = New Line(p4a, p6a)
                aLine.SetDatabaseDefaults(ADb)
                aLine.Layer = IME_LEJERA
                blockDef.AppendEntity(aLine)
                btr.AddNewlyCreatedDBObject(aLine, True)

                ' The id is read back from the table by name, so the reference points at the
                ' record just added.
                Dim aObjectId As ObjectId = _
                Block_table(blockDef.Name)

                Dim aBlkRef As New BlockReference(insertionPoint, aObjectId)

                ' The flag is reset before dragging so that a value left by an earlier call cannot
                ' cause this reference to be kept.
                identifikator = 0
                aBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim aJig As New Class_jig(aBlkRef)
                Dim ed As Editor = ADoc.Editor
                ' Drag returns only when the user ends the jig. The outcome is read from
                ' identifikator, not from the return value.
                ed.Drag(aJig)


                ' Only the value 1 keeps the reference. Any other value disposes it, and the
                ' uncommitted transaction also discards the new block definition and its geometry.
                If identifikator = 1 Then
                    'xdata
                    'to set an xdata
                    Dim regTable As RegAppTable = btr.GetObject(ADb.RegAppTableId, OpenMode.ForRead)
                    ' The application name must be registered in the RegApp table before xdata
                    ' with that name can be attached.
                    If regTable.Has("VcadShema") = False Then
                        regTable.UpgradeOpen()
                        Dim regTableRec As New RegAppTableRecord()
                        regTableRec.Name = "VcadShema"
                        regTable.Add(regTableRec)
                        btr.AddNewlyCreatedDBObject(regTableRec, True)
                    End If

                    ' The array holds 11 entries. Code 1001 opens the VcadShema group, and each
                    ' later code 1000 entry is a string.
                    Dim collection(10) As TypedValue
                    collection.SetValue(New TypedValue( _
                                        CType(1001, LispDataType), _
                                        "VcadShema"), _
                                        0)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), _
                                        IME_OBJEKTA), 1)
                    collection.SetValue(New TypedValue( _
                    CType(1000, LispDataType), _
                                                     PROFIL_OBJEKTA), 2)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), _
                                                     RADNI_TLAK), 3)
                    ' Positions 4 to 10 are filled with the string "0", so the record always holds
                    ' exactly eleven values.
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 4)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 5)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 6)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 7)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 8)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 9)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 10)

                    Dim resBuf As New ResultBuffer(collection)
                    'to set it to an entity   
                    aBlkRef.XData = resBuf
                    ' Z is forced to 0 while the dragged X and Y are kept.
                    aBlkRef.Position = New Geometry.Point3d(aBlkRef.Position.X, aBlkRef.Position.Y, 0)
                    aBlkRef.SetDatabaseDefaults(ADb)
                    ' SetDatabaseDefaults runs first, so this layer assignment replaces the
                    ' default layer it applied.
                    aBlkRef.Layer = IME_LEJERA
                    Dim modelSpace As BlockTableRecord = _
                        btr.GetObject(Block_table(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Only this branch sets the model space Origin, and it sets it to the world
                    ' origin.
                    modelSpace.Origin = insertionPoint
                    modelSpace.AppendEntity(aBlkRef)
                    btr.AddNewlyCreatedDBObject(aBlkRef, True)
                    ' Commit makes the block definition, the RegApp record and the reference
                    ' permanent together.
                    btr.Commit()
                    regTable.Dispose()
                    btr.Dispose()

                Else
                    ' The reference was never added to the database, so it is disposed here. The
                    ' transaction rolls back when the Using block ends.
                    aBlkRef.Dispose()
                End If


            Else

                'postoji definicija blok
                ' Share the name of the block  
                Dim blockName As String = "Vcad" + NAREDBA + IME_LEJERA

                ' Reuses the stored definition, so the ellipse and lines are not rebuilt on this
                ' path.
                Dim objectId As ObjectId = Block_table(blockName)

                Dim aBlkRef As New BlockReference(insertionPoint, objectId)
                ' This branch follows the same reset, drag and flag-check sequence as the first
                ' one.
                identifikator = 0
                aBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim aJig As New Class_jig(aBlkRef)
                Dim ed As Editor = ADoc.Editor

                ed.Drag(aJig)
                ' Here a rejected drag leaves the existing block definition untouched, since
                ' nothing in the table was changed.
                If identifikator = 1 Then
                    Dim regTable As RegAppTable = btr.GetObject(ADb.RegAppTableId, OpenMode.ForRead)
                    If regTable.Has("VcadShema") = False Then
                        regTable.UpgradeOpen()
                        Dim regTableRec As New RegAppTableRecord()
                        regTableRec.Name = "VcadShema"
                        regTable.Add(regTableRec)
                        btr.AddNewlyCreatedDBObject(regTableRec, True)
                    End If

                    ' The xdata layout matches the first branch entry for entry, so both paths
                    ' produce references that read back the same way.
                    Dim collection(10) As TypedValue
                    collection.SetValue(New TypedValue( _
                                        CType(1001, LispDataType), _
                                        "VcadShema"), _
                                        0)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), _
                                        IME_OBJEKTA), 1)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), _
                                                     PROFIL_OBJEKTA), 2)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), _
                                                     RADNI_TLAK), 3)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 4)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 5)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 6)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 7)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 8)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 9)
                    collection.SetValue(New TypedValue( _
                                        CType(1000, LispDataType), "0"), 10)

                    Dim resBuf As New ResultBuffer(collection)
                    'to set it to an entity   
                    aBlkRef.XData = resBuf
                    ' This path does not touch model space Origin. Otherwise the reference is
                    ' placed exactly as in the first branch.
                    aBlkRef.Position = New Geometry.Point3d(aBlkRef.Position.X, aBlkRef.Position.Y, 0)
                    aBlkRef.SetDatabaseDefaults(ADb)
                    aBlkRef.Layer = IME_LEJERA

                    Dim modelSpace As BlockTableRecord = _
                       btr.GetObject(Block_table(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Appending to model space and registering the reference with the transaction
                    ' must both happen before Commit for it to be saved.
                    modelSpace.AppendEntity(aBlkRef)
                    btr.AddNewlyCreatedDBObject(aBlkRef, True)
                    btr.Commit()
                    regTable.Dispose()
                    btr.Dispose()

                Else
                    ' Disposing the unused reference is all the cleanup needed, because it was
                    ' never added to any container.
                    aBlkRef.Dispose()
                End If
            End If

        End Using


    End Sub

End Module
