Option Strict Off
Option Explicit On

Imports System
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports BLOK_JIG_KLASA
Imports System.Runtime.InteropServices.Marshal
Imports System.Math
Imports Bricscad.Runtime
Imports Teigha.Colors
Imports Teigha.BoundaryRepresentation
Imports Teigha.GraphicsInterface
Imports Teigha.Internal
Imports Teigha.LayerManager
Imports Teigha.PlottingServices
Imports Teigha.Publishing


Partial Module FM_Module1
    '*******************************************************************************
    '*******************************************************************************
    '*******************************************************************************

    '*******************************************************************************
    '*******************************************************************************
    '*******************************************************************************
    Public Sub POVRATNI_VENTIL()
        ' Defines the check-valve block on first use, then lets the user drag one reference into
        ' place. If the placement is accepted, the reference is written to model space with
        ' VcadShema XData; if not, nothing is saved.
        Dim acDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        ' Every object below is read or created through this one database and the single
        ' transaction opened on it, so nothing is saved to the drawing until that transaction
        ' commits.
        Dim acCurDb As Database = acDoc.Database
        '----------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------
        Dim o_tocka As New Point3d(0, 0, 0)
        ' tocka1 to tocka12 are filled only in the branch that builds a new definition; the reuse
        ' branch never reads them.
        Dim tocka1 As Point3d
        Dim tocka2 As Point3d
        Dim tocka3 As Point3d
        Dim tocka4 As Point3d
        Dim tocka5 As Point3d
        Dim tocka6 As Point3d
        Dim tocka7 As Point3d
        Dim tocka8 As Point3d
        Dim tocka9 As Point3d
        Dim tocka10 As Point3d
        Dim tocka11 As Point3d
        Dim tocka12 As Point3d
        '----------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim acBlkTbl As BlockTable
            ' The table is opened ForRead first and upgraded only when a definition has to be
            ' added, so the reuse path never opens it for writing.
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
            ' The block is keyed by NAREDBA plus the layer name, so each command gets one
            ' definition per layer. When that definition already exists, the geometry below is
            ' skipped and the stored block is reused unchanged.
            If Not acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) Then
                ' Add on a table that is still open ForRead would fail, so the upgrade must come
                ' before it.
                acBlkTbl.UpgradeOpen()
                Dim acBlkTblRec As New BlockTableRecord
                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' With Explodable False, references of this block cannot be broken into their
                ' separate lines and circle by the EXPLODE command.
                acBlkTblRec.Explodable = False
                acBlkTbl.Add(acBlkTblRec)
                ' This new definition exists only inside the open transaction. If the placement is
                ' not accepted, Exit Sub leaves without Commit, the Using block ends the
                ' transaction, and the definition is discarded along with it.
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)
                '----------------------------------------------------------------------------------
                '----------------------------------------------------------------------------------
                '----------------------------------------------------------------------------------
                Dim acCirc As New Circle()
                ' SetDatabaseDefaults gives the circle the drawing's current layer. Unlike the
                ' lines below, it is never assigned IME_LEJERA, so it keeps whichever layer was
                ' current when the definition was built.
                acCirc.SetDatabaseDefaults(acCurDb)
                ' o_tocka is (0,0,0), the point the references are inserted by, so the circle sits
                ' right on the insertion point.
                acCirc.Center = o_tocka
                acCirc.Radius = 0.1
                acBlkTblRec.AppendEntity(acCirc)
                acTrans.AddNewlyCreatedDBObject(acCirc, True)
                '-----------------------------------
                tocka1 = PolarPoint(o_tocka, KUT0, 0.3)
                tocka2 = PolarPoint(tocka1, KUT270, 0.2)
                tocka3 = PolarPoint(tocka1, KUT270, 0.24)
                tocka4 = PolarPoint(tocka1, KUT90, 0.2)
                tocka5 = PolarPoint(tocka1, KUT90, 0.24)
                '-----------------------------------
                tocka6 = PolarPoint(o_tocka, KUT180, 0.3)
                tocka7 = PolarPoint(tocka6, KUT270, 0.2)
                tocka8 = PolarPoint(tocka6, KUT270, 0.24)
                tocka9 = PolarPoint(tocka6, KUT90, 0.2)
                tocka10 = PolarPoint(tocka6, KUT90, 0.24)
                '-----------------------------------
                Dim lineObj23 As Line = New Line(tocka2, tocka9)
                lineObj23.SetDatabaseDefaults(acCurDb)
                lineObj23.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(lineObj23)
                acTrans.AddNewlyCreatedDBObject(lineObj23, True)
                Dim lineObj4 As Line = New Line(tocka4, tocka7)
                lineObj4.SetDatabaseDefaults(acCurDb)
                lineObj4.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(lineObj4)
                acTrans.AddNewlyCreatedDBObject(lineObj4, True)
                ' lineObj5 and lineObj6 each join the two 0.24 points taken from a single side
                ' point: tocka3 to tocka5 around tocka1, and tocka8 to tocka10 around tocka6. The
                ' diagonals end at the 0.2 points, so changing either distance alone changes how
                ' the two kinds of line line up.
                Dim lineObj5 As Line = New Line(tocka3, tocka5)
                lineObj5.SetDatabaseDefaults(acCurDb)
                lineObj5.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(lineObj5)
                acTrans.AddNewlyCreatedDBObject(lineObj5, True)
                Dim lineObj6 As Line = New Line(tocka8, tocka10)
                lineObj6.SetDatabaseDefaults(acCurDb)
                lineObj6.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(lineObj6)
                acTrans.AddNewlyCreatedDBObject(lineObj6, True)
                '-----------------------------------
                tocka11 = PolarPoint(o_tocka, KUT270, 0.15)
                tocka12 = PolarPoint(tocka11, KUT0, 0.08)
                '-----------------------------------
                Dim lineObj24 As Line = New Line(tocka11, o_tocka)
                lineObj24.SetDatabaseDefaults(acCurDb)
                lineObj24.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(lineObj24)
                acTrans.AddNewlyCreatedDBObject(lineObj24, True)
                Dim lineObj25 As Line = New Line(tocka11, tocka12)
                lineObj25.SetDatabaseDefaults(acCurDb)
                lineObj25.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(lineObj25)
                acTrans.AddNewlyCreatedDBObject(lineObj25, True)
                ' The lookup by name works because the record was added to the table earlier in
                ' this same transaction. It gives the same id as acBlkTblRec.ObjectId.
                Dim blockId2 As ObjectId = acBlkTbl.Item(acBlkTblRec.Name)
                Dim acBlkRef1 As BlockReference = New BlockReference(o_tocka, blockId2)
                ' Reset before dragging so that a 1 left over from an earlier placement cannot
                ' count as acceptance. Only a value of 1 after Drag leads to the reference being
                ' saved.
                identifikator = 0
                ' Rotation is set before Drag so the preview already shows the symbol turned by
                ' ROTACIJA_OBJEKTA, in radians as BlockReference.Rotation expects.
                acBlkRef1.Rotation = ROTACIJA_OBJEKTA
                ' Class_jig receives this same reference object, and the code below reads its
                ' Position after Drag. The saved location is therefore whatever the reference
                ' holds when Drag returns.
                Dim Fjig1 As Class_jig = New Class_jig(acBlkRef1)
                Dim acEd1 As Editor = acDoc.Editor()
                ' The PromptResult returned by Drag is discarded, and acceptance is read only from
                ' identifikator. Any outcome that leaves identifikator at 0 ends the command
                ' without saving.
                acEd1.Drag(Fjig1)
                If identifikator = 1 Then
                    Dim acRegAppTbl As RegAppTable
                    ' The table is opened only after acceptance, so a rejected placement never
                    ' creates the application record.
                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    ' The application name must be in the RegAppTable before any XData naming it
                    ' is assigned, otherwise the assignment fails.
                    If Not acRegAppTbl.Has("VcadShema") Then
                        ' As with the block table, the record can only be added once the table is
                        ' open for writing.
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    Dim tv(10) As TypedValue
                    ' Slot 0 must be the 1001 application name. Slots 1 to 3 hold the name,
                    ' profile and working pressure, and slots 4 to 10 are fixed "0" strings.
                    ' tv(10) has eleven entries, and every one is filled.
                    tv.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    tv.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    tv.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    tv.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    tv.SetValue(New TypedValue(1000, "0"), 4)
                    tv.SetValue(New TypedValue(1000, "0"), 5)
                    tv.SetValue(New TypedValue(1000, "0"), 6)
                    tv.SetValue(New TypedValue(1000, "0"), 7)
                    tv.SetValue(New TypedValue(1000, "0"), 8)
                    tv.SetValue(New TypedValue(1000, "0"), 9)
                    tv.SetValue(New TypedValue(1000, "0"), 10)
                    ' ResultBuffer keeps the array's slot order, which is the order readers of
                    ' this XData see: the 1001 name, then the ten 1000 strings.
                    Dim rb As ResultBuffer = New ResultBuffer(tv)
                    acBlkRef1.XData = rb
                    ' Drops the Z of the dragged position so the symbol always lies at elevation
                    ' 0.
                    acBlkRef1.Position = New Point3d(acBlkRef1.Position.X, acBlkRef1.Position.Y, 0)
                    ' SetDatabaseDefaults resets the layer and other properties to the drawing's
                    ' current defaults, so the layer has to be assigned after this call, not
                    ' before.
                    acBlkRef1.SetDatabaseDefaults(acCurDb)
                    ' A layer named IME_LEJERA must already exist in the drawing, or this
                    ' assignment fails.
                    acBlkRef1.Layer = IME_LEJERA
                    Dim acBlkTblRec1 As BlockTableRecord
                    ' Model space is looked up through the same block table and opened ForWrite
                    ' only now, once the placement has been accepted.
                    acBlkTblRec1 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' This sets the base point of model space itself, not of the symbol
                    ' definition, to o_tocka. Only the branches that create a definition do this;
                    ' the reuse branches skip it.
                    acBlkTblRec1.Origin = o_tocka
                    acBlkTblRec1.AppendEntity(acBlkRef1)
                    ' Once it is registered with the transaction, the reference belongs to the
                    ' database, so it must not be disposed by hand like the rejected one below.
                    acTrans.AddNewlyCreatedDBObject(acBlkRef1, True)
                    ' Commit is the only point where the reference, the application name and any
                    ' new block definition become permanent.
                    acTrans.Commit()
                    ' Exit Sub after these calls still leaves through End Using, which closes the
                    ' transaction's scope.
                    acRegAppTbl.Dispose()
                    acTrans.Dispose()
                    Exit Sub
                Else
                    ' A reference never added to the database has no owner to free it, so it is
                    ' disposed here. The new definition, by contrast, belongs to the transaction
                    ' and is dropped when the transaction ends without Commit.
                    acBlkRef1.Dispose()
                    Exit Sub
                End If
            Else
                ' Reuses the stored definition. Its geometry is whatever was drawn when this name
                ' was first created, whatever the code above now draws.
                Dim blkRecId As ObjectId = acBlkTbl("Vcad" & NAREDBA & IME_LEJERA)
                Dim acBlkRef As BlockReference = New BlockReference(o_tocka, blkRecId)
                ' This is the same reset as in the branch that creates the block, for the same
                ' reason.
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim Fjig As Class_jig = New Class_jig(acBlkRef)
                Dim acEd As Editor = acDoc.Editor()
                ' As above, Drag's own result is ignored and only identifikator decides.
                acEd.Drag(Fjig)
                ' Same acceptance test, XData and commit as the branch that creates the block.
                ' Keep the two branches in step when changing either.
                If identifikator = 1 Then
                    Dim acRegAppTbl As RegAppTable
                    ' The table is opened only after acceptance here too. When an earlier command
                    ' already registered VcadShema, the Has test skips creating it.
                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    ' The eleven slots use the same layout as the creating branch, and any code
                    ' that reads this XData by position relies on both branches writing identical
                    ' slots.
                    Dim tv(10) As TypedValue
                    tv.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    tv.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    tv.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    tv.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    tv.SetValue(New TypedValue(1000, "0"), 4)
                    tv.SetValue(New TypedValue(1000, "0"), 5)
                    tv.SetValue(New TypedValue(1000, "0"), 6)
                    tv.SetValue(New TypedValue(1000, "0"), 7)
                    tv.SetValue(New TypedValue(1000, "0"), 8)
                    tv.SetValue(New TypedValue(1000, "0"), 9)
                    tv.SetValue(New TypedValue(1000, "0"), 10)
                    Dim rb As ResultBuffer = New ResultBuffer(tv)
                    acBlkRef.XData = rb
                    ' The reference is flattened to Z 0 before SetDatabaseDefaults and the layer,
                    ' in the same order as the creating branch.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA
                    Dim acBlkTblRec1 As BlockTableRecord
                    ' This branch appends to model space without touching its Origin.
                    acBlkTblRec1 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acBlkTblRec1.AppendEntity(acBlkRef)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)
                    ' Nothing follows the outer If, so ending here without Exit Sub has the same
                    ' effect as in the creating branch.
                    acTrans.Commit()
                    acRegAppTbl.Dispose()
                    acTrans.Dispose()
                Else
                    ' The rejected reference is disposed, and the transaction ends uncommitted at
                    ' End Using. Nothing changes, since this branch created no definition.
                    acBlkRef.Dispose()
                End If
            End If
        End Using
    End Sub
    '*******************************************************************************
    '******************************************************************************************************************************************************************
    '******************************************************************************************************************************************************************
    '******************************************************************************************************************************************************************
    '******************************************************************************************************************************************************************
    Public Sub NADZEMNI_HIDRANT()
        ' Follows the same flow as POVRATNI_VENTIL, with a single circle as the symbol. The block
        ' name is built only from NAREDBA and the layer, so the caller must give the two symbols
        ' different NAREDBA values. Otherwise both subs insert whichever symbol was defined first
        ' on that layer.
        Dim acDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        ' The database and transaction pattern is the same as in POVRATNI_VENTIL; only the
        ' definition's geometry differs.
        Dim acCurDb As Database = acDoc.Database
        Dim o_tocka As New Point3d(0, 0, 0)
        '----------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
            ' The Has test and the name assigned below must use the same expression, or the
            ' existence check and the stored name would disagree.
            If Not acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) Then
                acBlkTbl.UpgradeOpen()
                Dim acBlkTblRec As New BlockTableRecord
                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA
                acBlkTblRec.Explodable = False
                acBlkTbl.Add(acBlkTblRec)
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)
                '----------------------------------------------------------------------------------
                '----------------------------------------------------------------------------------
                '----------------------------------------------------------------------------------
                Dim acCirc As New Circle()
                ' As in POVRATNI_VENTIL, the circle keeps the layer that is current when it is
                ' defined. Being the only entity, it puts all of the symbol's drawn geometry on
                ' that layer, while the reference itself goes on IME_LEJERA.
                acCirc.SetDatabaseDefaults(acCurDb)
                acCirc.Center = o_tocka
                ' This circle is the whole hydrant symbol, centred on the insertion point and 0.6
                ' across.
                acCirc.Radius = 0.3
                acBlkTblRec.AppendEntity(acCirc)
                acTrans.AddNewlyCreatedDBObject(acCirc, True)
                '-----------------------------------
                '-----------------------------------
                Dim blockId2 As ObjectId = acBlkTbl.Item(acBlkTblRec.Name)
                Dim acBlkRef1 As BlockReference = New BlockReference(o_tocka, blockId2)
                ' identifikator is not local to this sub. It is cleared here, as before every
                ' other Drag in this file, so only a 1 set during this drag saves the hydrant.
                identifikator = 0
                acBlkRef1.Rotation = ROTACIJA_OBJEKTA
                Dim Fjig1 As Class_jig = New Class_jig(acBlkRef1)
                Dim acEd1 As Editor = acDoc.Editor()
                ' Drag's return value is ignored here as well.
                acEd1.Drag(Fjig1)
                ' On acceptance, the code registers VcadShema if needed, attaches the same XData
                ' layout as the valve, flattens the position, sets the layer, appends the
                ' reference and commits.
                If identifikator = 1 Then
                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    ' The slot layout matches POVRATNI_VENTIL exactly, so both symbols carry name,
                    ' profile and working pressure in slots 1 to 3.
                    Dim tv(10) As TypedValue
                    tv.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    tv.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    tv.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    tv.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    tv.SetValue(New TypedValue(1000, "0"), 4)
                    tv.SetValue(New TypedValue(1000, "0"), 5)
                    tv.SetValue(New TypedValue(1000, "0"), 6)
                    tv.SetValue(New TypedValue(1000, "0"), 7)
                    tv.SetValue(New TypedValue(1000, "0"), 8)
                    tv.SetValue(New TypedValue(1000, "0"), 9)
                    tv.SetValue(New TypedValue(1000, "0"), 10)
                    Dim rb As ResultBuffer = New ResultBuffer(tv)
                    acBlkRef1.XData = rb
                    acBlkRef1.Position = New Point3d(acBlkRef1.Position.X, acBlkRef1.Position.Y, 0)
                    ' SetDatabaseDefaults comes before the layer assignment for the same reason as
                    ' in POVRATNI_VENTIL.
                    acBlkRef1.SetDatabaseDefaults(acCurDb)
                    acBlkRef1.Layer = IME_LEJERA
                    Dim acBlkTblRec1 As BlockTableRecord
                    acBlkTblRec1 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Model space's own Origin is set only in this creating branch, as in
                    ' POVRATNI_VENTIL.
                    acBlkTblRec1.Origin = o_tocka
                    acBlkTblRec1.AppendEntity(acBlkRef1)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef1, True)
                    ' Commit makes the circle definition, the application record and the reference
                    ' permanent together; none of them persists on its own.
                    acTrans.Commit()
                    acRegAppTbl.Dispose()
                    acTrans.Dispose()
                    Exit Sub
                Else
                    ' Disposing the unsaved reference and leaving without Commit also discards the
                    ' circle definition just built, so the next call builds it again.
                    acBlkRef1.Dispose()
                    Exit Sub
                End If
            Else
                ' On reuse, whatever symbol was first stored under this name is inserted, whether
                ' or not it is a circle.
                Dim blkRecId As ObjectId = acBlkTbl("Vcad" & NAREDBA & IME_LEJERA)
                Dim acBlkRef As BlockReference = New BlockReference(o_tocka, blkRecId)
                ' Reset before Drag, exactly as in the creating branch.
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim Fjig As Class_jig = New Class_jig(acBlkRef)
                Dim acEd As Editor = acDoc.Editor()
                acEd.Drag(Fjig)
                ' The acceptance test is the same as in the creating branch.
                If identifikator = 1 Then
                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    ' The eleven values are the same as in the creating branch.
                    Dim tv(10) As TypedValue
                    tv.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    tv.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    tv.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    tv.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    tv.SetValue(New TypedValue(1000, "0"), 4)
                    tv.SetValue(New TypedValue(1000, "0"), 5)
                    tv.SetValue(New TypedValue(1000, "0"), 6)
                    tv.SetValue(New TypedValue(1000, "0"), 7)
                    tv.SetValue(New TypedValue(1000, "0"), 8)
                    tv.SetValue(New TypedValue(1000, "0"), 9)
                    tv.SetValue(New TypedValue(1000, "0"), 10)
                    Dim rb As ResultBuffer = New ResultBuffer(tv)
                    acBlkRef.XData = rb
                    ' The order is: drop Z, then apply defaults, then set the layer, so that
                    ' IME_LEJERA survives SetDatabaseDefaults.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA
                    Dim acBlkTblRec1 As BlockTableRecord
                    ' The reuse branch does not change model space's Origin.
                    acBlkTblRec1 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acBlkTblRec1.AppendEntity(acBlkRef)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)
                    ' This is the only write to the drawing in this branch, because the definition
                    ' already existed.
                    acTrans.Commit()
                    acRegAppTbl.Dispose()
                    acTrans.Dispose()
                Else
                    ' On rejection, the reference is freed and the transaction ends uncommitted at
                    ' End Using, leaving the drawing as it was.
                    acBlkRef.Dispose()
                End If
            End If
        End Using
    End Sub
End Module
