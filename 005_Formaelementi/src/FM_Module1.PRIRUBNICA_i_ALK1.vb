' Two routines each place one instance of a named, non-explodable block into model space and let
' the user position it with a jig before anything is committed. Each builds the block name from
' NAREDBA and IME_LEJERA. It creates the block definition, with its own lines, only when no block
' of that name exists; otherwise it reuses whatever definition already has that name. After the
' drag, the shared flag identifikator decides the outcome. At 1, the reference gets VcadShema
' xdata, goes on layer IME_LEJERA and the transaction is committed. Otherwise nothing is
' committed, so a definition created in the same call is rolled back as well.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices


Partial Module FM_Module1
    ''' <summary>
    ''' A definition first created here holds a single line between two points, each 0.24 from the
    ''' base point ST: one along KUT90 and one along KUT270.
    ''' </summary>
    Public Sub PRIRUBNICA()
        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Teigha.DatabaseServices.Database = doc.Database
        ' ST is the block base point and the initial insertion point, and in the create branch it
        ' is also assigned as the model space origin.
        Dim ST As Point3d = New Point3d(0.0, 0.0, 0.0)
        ' The new block definition, the registered app and the reference all live in this one
        ' transaction and persist only if Commit is reached.
        Using tr = db.TransactionManager.StartTransaction
            Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), Teigha.DatabaseServices.BlockTable)
            ' Only the name is checked. An existing definition is reused as it is, even if ALK1
            ' created it with different geometry under the same NAREDBA and IME_LEJERA values.
            If Not bt.Has("Vcad" & NAREDBA & IME_LEJERA) Then
                ' The block table was opened for read, so it must be upgraded to write before Add.
                bt.UpgradeOpen()
                Dim btr = New Teigha.DatabaseServices.BlockTableRecord
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' With Explodable = False, references to this definition cannot be exploded into
                ' loose lines, which would lose the reference that carries the xdata.
                btr.Explodable = False
                bt.Add(btr)
                tr.AddNewlyCreatedDBObject(btr, True)
                Dim A As Point3d = PolarPoint(ST, KUT90, 0.24)
                Dim A1 As Point3d = PolarPoint(ST, KUT270, 0.24)
                Dim linija1 As New Line(A1, A)
                ' SetDatabaseDefaults assigns the current layer among other properties, so Layer
                ' has to be set after it or it would be overwritten.
                linija1.SetDatabaseDefaults(db)
                linija1.Layer = IME_LEJERA
                btr.AppendEntity(linija1)
                tr.AddNewlyCreatedDBObject(linija1, True)
                ' The id is read back from the table by name. After Add it refers to the record
                ' just created.
                Dim id As Teigha.DatabaseServices.ObjectId = bt(btr.Name)
                Dim blkRef As New Teigha.DatabaseServices.BlockReference(ST, id)
                ' The flag is reset before the drag, so a 1 left over from an earlier placement
                ' cannot insert this reference when the drag ends any other way.
                identifikator = 0
                ' The rotation is set before the reference is handed to Class_jig.
                blkRef.Rotation = ROTACIJA_OBJEKTA
                Dim jig1 As New Class_jig(blkRef)
                Dim ed = doc.Editor
                ' During Drag the reference is still outside the database. Whatever Position it
                ' holds afterwards is what gets stored.
                ed.Drag(jig1)
                ' Insertion happens only when identifikator equals 1 after the drag; any other
                ' value takes the Else branch.
                If identifikator = 1 Then
                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = CType(tr.GetObject(db.RegAppTableId,
                                OpenMode.ForRead), RegAppTable)
                    ' Xdata can only be attached under a registered application name, so VcadShema
                    ' is added to the RegApp table the first time it is needed in a drawing.
                    If acRegAppTbl.Has("VcadShema") = False Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        tr.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    ' Declaring (10) gives indices 0 to 10, which is eleven values. Index 0 holds
                    ' the 1001 app name. Indices 1 to 3 hold IME_OBJEKTA, PROFIL_OBJEKTA and
                    ' RADNI_TLAK as 1000 strings, and indices 4 to 10 hold seven literal "0"
                    ' strings. All four insertion paths in this file use the same order.
                    Dim acXdataTV(10) As TypedValue
                    acXdataTV.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    acXdataTV.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    acXdataTV.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    acXdataTV.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 4)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 5)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 6)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 7)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 8)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 9)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 10)
                    ' The ResultBuffer wraps the array, and assigning XData attaches it to the
                    ' reference before the reference is added to model space.
                    Dim acXdataRb As New ResultBuffer(acXdataTV)
                    blkRef.XData = acXdataRb
                    ' Z is forced to 0, so the reference sits at zero elevation whatever Z the
                    ' dragged position carried.
                    blkRef.Position = New Point3d(blkRef.Position.X, blkRef.Position.Y, 0.0)
                    ' As with the line above, SetDatabaseDefaults would reset the layer, so
                    ' IME_LEJERA is assigned right after it.
                    blkRef.SetDatabaseDefaults(db)
                    blkRef.Layer = IME_LEJERA
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = tr.GetObject(bt(BlockTableRecord.ModelSpace),
                        OpenMode.ForWrite)
                    ' Only the create branch sets the model space Origin to ST, which is (0,0,0).
                    acBlkTblRec.Origin = ST
                    acBlkTblRec.AppendEntity(blkRef)
                    tr.AddNewlyCreatedDBObject(blkRef, True)
                    ' Commit is the single point at which the new definition, the registered app
                    ' and the reference become permanent.
                    tr.Commit()
                    acRegAppTbl.Dispose()
                    tr.Dispose()
                Else
                    ' On this path the reference never entered the database, so the transaction
                    ' does not own it and it must be disposed here. The uncommitted transaction is
                    ' then aborted at End Using, which discards any block definition created
                    ' above.
                    blkRef.Dispose()
                End If
            Else
                ' When the definition already exists, only a new reference is created. The steps
                ' are the same as above, except that model space Origin is left untouched.
                Dim imebloka As String = "Vcad" & NAREDBA & IME_LEJERA
                Dim id As Teigha.DatabaseServices.ObjectId = bt(imebloka)
                Dim blkRef As New Teigha.DatabaseServices.BlockReference(ST, id)
                identifikator = 0
                blkRef.Rotation = ROTACIJA_OBJEKTA
                Dim jig1 As New Class_jig(blkRef)
                Dim ed = doc.Editor
                ed.Drag(jig1)
                If identifikator = 1 Then
                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = CType(tr.GetObject(db.RegAppTableId,
                                OpenMode.ForRead), RegAppTable)
                    If acRegAppTbl.Has("VcadShema") = False Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        tr.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    Dim acXdataTV(10) As TypedValue
                    acXdataTV.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    acXdataTV.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    acXdataTV.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    acXdataTV.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 4)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 5)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 6)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 7)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 8)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 9)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 10)
                    Dim acXdataRb As New ResultBuffer(acXdataTV)
                    blkRef.XData = acXdataRb
                    blkRef.Position = New Point3d(blkRef.Position.X, blkRef.Position.Y, 0.0)
                    blkRef.SetDatabaseDefaults(db)
                    blkRef.Layer = IME_LEJERA
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = tr.GetObject(bt(BlockTableRecord.ModelSpace),
                        OpenMode.ForWrite)
                    acBlkTblRec.AppendEntity(blkRef)
                    tr.AddNewlyCreatedDBObject(blkRef, True)
                    tr.Commit()
                    acRegAppTbl.Dispose()
                    tr.Dispose()
                Else
                    blkRef.Dispose()
                End If
            End If
        End Using
    End Sub
    ''' <summary>
    ''' The placement flow is the same as in PRIRUBNICA. A newly created definition, however, gets
    ''' five lines built from points offset from A, which lies 0.3 from ST along KUT180.
    ''' </summary>
    Public Sub ALK1()
        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Teigha.DatabaseServices.Database = doc.Database
        Dim ST As Point3d = New Point3d(0.0, 0.0, 0.0)
        Using tr = db.TransactionManager.StartTransaction
            Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), Teigha.DatabaseServices.BlockTable)
            If Not bt.Has("Vcad" & NAREDBA & IME_LEJERA) Then
                bt.UpgradeOpen()
                Dim btr = New Teigha.DatabaseServices.BlockTableRecord
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA
                btr.Explodable = False
                bt.Add(btr)
                tr.AddNewlyCreatedDBObject(btr, True)
                ' The points chain from A. C and F lie 0.1 and 0.24 along KUT270, G and J lie 0.1
                ' and 0.24 along KUT90, and K and M lie 0.15 along KUT270 and KUT90.
                Dim A As Point3d = PolarPoint(ST, KUT180, 0.3)
                Dim C As Point3d = PolarPoint(A, KUT270, 0.1)
                Dim F As Point3d = PolarPoint(A, KUT270, 0.24)
                Dim G As Point3d = PolarPoint(A, KUT90, 0.1)
                Dim J As Point3d = PolarPoint(A, KUT90, 0.24)
                Dim K As Point3d = PolarPoint(A, KUT270, 0.15)
                Dim M As Point3d = PolarPoint(A, KUT90, 0.15)
                Dim B As Point3d = PolarPoint(ST, KUT0, 0.3)
                Dim E As Point3d = PolarPoint(C, KUT0, 0.6)
                Dim D As Point3d = PolarPoint(B, KUT270, 0.24)
                Dim I As Point3d = PolarPoint(G, KUT0, 0.4)
                Dim H As Point3d = PolarPoint(B, KUT90, 0.24)
                ' L and N run along KUT0 from K and M by unequal distances, 0.65 and 0.35, so the
                ' first line joins ends that are not offset equally from A.
                Dim L As Point3d = PolarPoint(K, KUT0, 0.65)
                Dim N As Point3d = PolarPoint(M, KUT0, 0.35)
                Dim ravna1 As New Line(L, N)
                ravna1.SetDatabaseDefaults(db)
                ravna1.Layer = IME_LEJERA
                btr.AppendEntity(ravna1)
                tr.AddNewlyCreatedDBObject(ravna1, True)
                ' O and P use the same bases and angle as L and N but are each 0.0566 farther
                ' (0.7066 − 0.65 and 0.4066 − 0.35). This makes O–P a copy of L–N shifted along
                ' KUT0.
                Dim O As Point3d = PolarPoint(K, KUT0, 0.7066)
                Dim P As Point3d = PolarPoint(M, KUT0, 0.4066)
                ' ravna1 is reused for each new Line. Each earlier Line is already appended to btr
                ' and registered with the transaction, so dropping the variable's reference loses
                ' nothing.
                ravna1 = New Line(O, P)
                ravna1.SetDatabaseDefaults(db)
                ravna1.Layer = IME_LEJERA
                btr.AppendEntity(ravna1)
                tr.AddNewlyCreatedDBObject(ravna1, True)
                ravna1 = New Line(C, E)
                ravna1.SetDatabaseDefaults(db)
                ravna1.Layer = IME_LEJERA
                btr.AppendEntity(ravna1)
                tr.AddNewlyCreatedDBObject(ravna1, True)
                ravna1 = New Line(G, I)
                ravna1.SetDatabaseDefaults(db)
                ravna1.Layer = IME_LEJERA
                btr.AppendEntity(ravna1)
                tr.AddNewlyCreatedDBObject(ravna1, True)
                ' F–J runs between the points 0.24 from A along KUT270 and along KUT90, spanning
                ' the full height of the other lines.
                ravna1 = New Line(F, J)
                ravna1.SetDatabaseDefaults(db)
                ravna1.Layer = IME_LEJERA
                btr.AppendEntity(ravna1)
                tr.AddNewlyCreatedDBObject(ravna1, True)
                Dim id As Teigha.DatabaseServices.ObjectId = bt(btr.Name)
                Dim blkRef As New Teigha.DatabaseServices.BlockReference(ST, id)
                ' As in PRIRUBNICA, the flag is cleared before Drag so that only a fresh 1 leads
                ' to insertion.
                identifikator = 0
                blkRef.Rotation = ROTACIJA_OBJEKTA
                Dim jig1 As New Class_jig(blkRef)
                Dim ed = doc.Editor
                ed.Drag(jig1)
                If identifikator = 1 Then
                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = CType(tr.GetObject(db.RegAppTableId,
                                OpenMode.ForRead), RegAppTable)
                    ' VcadShema is registered only when it is missing, so repeated placements
                    ' share one RegApp record.
                    If acRegAppTbl.Has("VcadShema") = False Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        tr.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    ' The xdata layout matches PRIRUBNICA exactly, so references from both
                    ' routines carry the same eleven values.
                    Dim acXdataTV(10) As TypedValue
                    acXdataTV.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    acXdataTV.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    acXdataTV.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    acXdataTV.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 4)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 5)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 6)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 7)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 8)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 9)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 10)
                    Dim acXdataRb As New ResultBuffer(acXdataTV)
                    blkRef.XData = acXdataRb
                    blkRef.Position = New Point3d(blkRef.Position.X, blkRef.Position.Y, 0.0)
                    blkRef.SetDatabaseDefaults(db)
                    blkRef.Layer = IME_LEJERA
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = tr.GetObject(bt(BlockTableRecord.ModelSpace),
                        OpenMode.ForWrite)
                    ' As in PRIRUBNICA, only the branch that created the definition sets the model
                    ' space Origin.
                    acBlkTblRec.Origin = ST
                    acBlkTblRec.AppendEntity(blkRef)
                    tr.AddNewlyCreatedDBObject(blkRef, True)
                    ' Nothing in the new definition or the reference survives unless this Commit
                    ' runs.
                    tr.Commit()
                    acRegAppTbl.Dispose()
                    tr.Dispose()
                Else
                    ' After a drag that did not set the flag, the reference is disposed and the
                    ' uncommitted definition lines are rolled back with the transaction.
                    blkRef.Dispose()
                End If
            Else
                ' The reuse path draws no lines, so the placed block shows whatever geometry the
                ' existing definition of that name holds.
                Dim imebloka As String = "Vcad" & NAREDBA & IME_LEJERA
                Dim id As Teigha.DatabaseServices.ObjectId = bt(imebloka)
                Dim blkRef As New Teigha.DatabaseServices.BlockReference(ST, id)
                identifikator = 0
                blkRef.Rotation = ROTACIJA_OBJEKTA
                Dim jig1 As New Class_jig(blkRef)
                Dim ed = doc.Editor
                ed.Drag(jig1)
                ' This is the same acceptance test as in the create branch; only identifikator = 1
                ' leads to the xdata, layer and commit steps.
                If identifikator = 1 Then
                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = CType(tr.GetObject(db.RegAppTableId,
                                OpenMode.ForRead), RegAppTable)
                    If acRegAppTbl.Has("VcadShema") = False Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        tr.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    Dim acXdataTV(10) As TypedValue
                    acXdataTV.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    acXdataTV.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    acXdataTV.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    acXdataTV.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 4)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 5)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 6)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 7)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 8)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 9)
                    acXdataTV.SetValue(New TypedValue(1000, "0"), 10)
                    Dim acXdataRb As New ResultBuffer(acXdataTV)
                    blkRef.XData = acXdataRb
                    blkRef.Position = New Point3d(blkRef.Position.X, blkRef.Position.Y, 0.0)
                    blkRef.SetDatabaseDefaults(db)
                    blkRef.Layer = IME_LEJERA
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = tr.GetObject(bt(BlockTableRecord.ModelSpace),
                        OpenMode.ForWrite)
                    acBlkTblRec.AppendEntity(blkRef)
                    tr.AddNewlyCreatedDBObject(blkRef, True)
                    tr.Commit()
                    acRegAppTbl.Dispose()
                    tr.Dispose()
                Else
                    ' The reference is disposed by hand because it was never added to model space.
                    blkRef.Dispose()
                End If
            End If
        End Using
    End Sub
End Module
