' Builds a four-line symbol as a block definition, which the user then places interactively with a
' jig, and records it in model space with attached extended data. FFR_KOMAD reuses the definition
' named "Vcad" & NAREDBA & IME_LEJERA if the block table already holds it; otherwise it creates
' the definition and its geometry first. Both branches then run the same steps: create a reference
' at the origin, rotate it by ROTACIJA_OBJEKTA, drag it with Class_jig, and keep the result only
' when identifikator equals 1 after the drag. Every change, including a newly built definition,
' exists only inside one transaction. Leaving without Commit therefore discards all of it.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Teigha.GraphicsInterface
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Partial Module FM_Module1

    ''' <summary>
    ''' Works on the active document and reads shared module state: NAREDBA, IME_LEJERA,
    ''' ROTACIJA_OBJEKTA, IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK.
    ''' </summary>
    Public Sub FFR_KOMAD()
        Dim doc As Bricscad.ApplicationServices.Document
        doc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument

        Dim db As Teigha.DatabaseServices.Database
        db = doc.Database
        ' Both the block definition's geometry and the initial reference position are measured
        ' from this origin. The jig later moves the reference away from it.
        Dim RefBlockPt As Point3d = New Point3d(0, 0, 0)
        'PICK BLOCK DEFINIRANJE
        Using ACTrans As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction
            Dim BT As BlockTable = ACTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
            ' The block name joins NAREDBA and the layer name, so each pairing gets its own
            ' definition. Once that name exists, its geometry is never rebuilt here.
            If BT.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                ' The table is opened read-only for the Has check and upgraded only when a record
                ' must be added.
                BT.UpgradeOpen()

                Dim BTR As BlockTableRecord = New BlockTableRecord()
                BTR.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' References to this block cannot be exploded into loose lines.
                BTR.Explodable = False
                BT.Add(BTR)
                ACTrans.AddNewlyCreatedDBObject(BTR, True)

                Dim tacka7 As Point3d
                Dim tacka5 As Point3d
                Dim tacka6 As Point3d
                Dim tacka1 As Point3d
                Dim tacka2 As Point3d
                Dim tacka3 As Point3d
                Dim tacka4 As Point3d
                Dim tacka1_5 As Point3d
                Dim tacka1_6 As Point3d
                Dim tacka1_7 As Point3d
                ' tacka1 and tacka3 sit 0.3 from the origin along KUT0 and KUT180. The remaining
                ' points are offsets from these two ends.
                tacka1 = PolarPoint(RefBlockPt, KUT0, 0.3)
                ' On the tacka1 side the offsets are 0.1 and 0.24. On the tacka3 side they are 0.2
                ' and 0.24. Because of this, the two long lines join a 0.1 offset on one end to a
                ' 0.2 offset on the other.
                tacka1_5 = PolarPoint(tacka1, KUT270, 0.1)
                tacka1_6 = PolarPoint(tacka1, KUT270, 0.24)

                tacka1_7 = PolarPoint(tacka1, KUT90, 0.1)
                tacka2 = PolarPoint(tacka1, KUT90, 0.24)

                tacka3 = PolarPoint(RefBlockPt, KUT180, 0.3)
                tacka4 = PolarPoint(tacka3, KUT270, 0.2)
                tacka5 = PolarPoint(tacka3, KUT270, 0.24)
                tacka6 = PolarPoint(tacka3, KUT90, 0.2)
                tacka7 = PolarPoint(tacka3, KUT90, 0.24)

                Dim L As Teigha.DatabaseServices.Line
                Dim objId As Teigha.DatabaseServices.ObjectId

                ' Each line takes the database defaults first, and only then is its layer set to
                ' IME_LEJERA. Setting the layer first would let the defaults overwrite it.
                L = New Teigha.DatabaseServices.Line(tacka1_5, tacka4)
                L.SetDatabaseDefaults(db)
                L.Layer = IME_LEJERA
                BTR.AppendEntity(L)
                ACTrans.AddNewlyCreatedDBObject(L, True)
                L = New Teigha.DatabaseServices.Line(tacka1_7, tacka6)
                L.SetDatabaseDefaults(db)
                L.Layer = IME_LEJERA
                BTR.AppendEntity(L)
                ACTrans.AddNewlyCreatedDBObject(L, True)
                ' This line and the next join the two 0.24 offsets on either side of each end,
                ' closing the shape at both ends.
                L = New Teigha.DatabaseServices.Line(tacka1_6, tacka2)
                L.SetDatabaseDefaults(db)
                L.Layer = IME_LEJERA
                BTR.AppendEntity(L)
                ACTrans.AddNewlyCreatedDBObject(L, True)
                L = New Teigha.DatabaseServices.Line(tacka5, tacka7)
                L.SetDatabaseDefaults(db)
                L.Layer = IME_LEJERA
                BTR.AppendEntity(L)
                ACTrans.AddNewlyCreatedDBObject(L, True)
                ' The definition is looked up again by name to get the ObjectId the new reference
                ' needs.
                objId = BT(BTR.Name)
                Dim acBlkRef As BlockReference = New BlockReference(RefBlockPt, objId)
                ' identifikator is cleared before the drag, so a value of 1 afterwards can only
                ' come from this drag and not from an earlier call.
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim myJig As Class_jig = New Class_jig(acBlkRef)
                Dim ed As Bricscad.EditorInput.Editor
                ed = doc.Editor
                ed.Drag(myJig)

                ' Only a drag that leaves identifikator at 1 keeps the reference. Any other value
                ' leads to Dispose without Commit, which rolls back a definition created above as
                ' well.
                If identifikator = 1 Then
                    Dim RAT As RegAppTable = ACTrans.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    ' The "VcadShema" application must be registered in the RegApp table before
                    ' extended data under that name can be attached to an entity.
                    If RAT.Has("VcadShema") = False Then
                        RAT.UpgradeOpen()
                        Dim RATR As RegAppTableRecord = New RegAppTableRecord()
                        RATR.Name = "VcadShema"
                        RAT.Add(RATR)
                        ACTrans.AddNewlyCreatedDBObject(RATR, True)

                    End If

                    ' Index 0 names the application. Indices 1 to 3 carry IME_OBJEKTA,
                    ' PROFIL_OBJEKTA and RADNI_TLAK. Indices 4 to 10 are all "0", giving 11
                    ' entries in total.
                    Dim xdbTypedValues(10) As TypedValue
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim rb As ResultBuffer = New ResultBuffer(xdbTypedValues)
                    acBlkRef.XData = rb

                    ' Keeps the X and Y chosen during the drag but forces Z to 0. For example, a
                    ' dragged position of (5, 2, 3) is stored as (5, 2, 0).
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    ' The defaults are applied after positioning, and the layer is set after the
                    ' defaults so that it stays IME_LEJERA.
                    acBlkRef.SetDatabaseDefaults(db)
                    acBlkRef.Layer = IME_LEJERA

                    Dim BTRecord As BlockTableRecord

                    ' Model space is opened for write only here, once placement has been
                    ' confirmed.
                    BTRecord = ACTrans.GetObject(BT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    BTRecord.Origin = RefBlockPt

                    BTRecord.AppendEntity(acBlkRef)
                    ACTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Committing here keeps the new definition, the registered application and the
                    ' placed reference together.
                    ACTrans.Commit()
                    RAT.Dispose()
                    ACTrans.Dispose()

                Else
                    ' The reference was never added to the database, so it is disposed directly.
                    ' The transaction then ends uncommitted.
                    acBlkRef.Dispose()
                End If
            Else
                ' This branch uses the existing definition as it is. Changes to the geometry above
                ' do not reach drawings that already contain the block.
                Dim blkName As String
                blkName = "Vcad" & NAREDBA & IME_LEJERA
                Dim objId As Teigha.DatabaseServices.ObjectId
                objId = BT(blkName)


                ' Create a reference to the custom block at the specified location
                Dim acBlkRef As BlockReference = New BlockReference(RefBlockPt, objId)
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                ' Create a new jig object to represent the block
                Dim myJig As Class_jig = New Class_jig(acBlkRef)
                Dim ed As Bricscad.EditorInput.Editor
                ed = doc.Editor
                ' Position the block specifying the jig object
                ed.Drag(myJig)
                ' Same confirmation rule as the first branch: only identifikator equal to 1 after
                ' the drag leads to a commit.
                If identifikator = 1 Then
                    Dim RAT As RegAppTable = ACTrans.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If RAT.Has("VcadShema") = False Then
                        RAT.UpgradeOpen()
                        Dim RATR As RegAppTableRecord = New RegAppTableRecord()
                        RATR.Name = "VcadShema"
                        RAT.Add(RATR)
                        ACTrans.AddNewlyCreatedDBObject(RATR, True)

                    End If
                    ' The extended data layout must match the first branch entry for entry, so
                    ' blocks placed by either path carry the same fields.
                    Dim xdbTypedValues(10) As TypedValue
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    xdbTypedValues.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)


                    Dim rb As ResultBuffer = New ResultBuffer(xdbTypedValues)
                    acBlkRef.XData = rb

                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    acBlkRef.SetDatabaseDefaults(db)
                    acBlkRef.Layer = IME_LEJERA

                    Dim BTRecord As BlockTableRecord
                    ' Unlike the first branch, this one leaves the model space Origin untouched.
                    BTRecord = ACTrans.GetObject(BT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    BTRecord.AppendEntity(acBlkRef)
                    ACTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Commit saves the reference and any newly registered application. Because no
                    ' block definition was created on this path, the commit adds nothing to the
                    ' block table.
                    ACTrans.Commit()
                    RAT.Dispose()
                    ACTrans.Dispose()

                Else
                    ' If the drag is not confirmed, nothing is added and the transaction closes
                    ' without a commit.
                    acBlkRef.Dispose()
                End If
            End If

        End Using
    End Sub

End Module
