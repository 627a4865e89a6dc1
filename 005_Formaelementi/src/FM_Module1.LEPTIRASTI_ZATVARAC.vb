' Inserts a symbol into model space. On first use it builds a non-explodable block definition
' named "Vcad" & NAREDBA & IME_LEJERA from one arc and five lines on layer IME_LEJERA, and later
' calls reuse that definition. Both paths create a block reference at the origin with rotation
' ROTACIJA_OBJEKTA and hand it to Class_jig through Editor.Drag. Only when identifikator reads 1
' after the drag does the code register the VcadShema application, attach XData, add the reference
' to model space and commit. Otherwise the reference is disposed and the transaction ends
' uncommitted.
Imports System.Double
Imports System.Math
Imports Teigha.DatabaseServices
Imports Teigha.Colors
Imports Teigha.Runtime
Imports Teigha.Geometry
Imports Teigha.GraphicsInterface
Imports Teigha.Windows

Imports tColor = Teigha.Colors.Color
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Runtime
Imports BG = Bricscad.GraphicsInterface
Imports TG = Teigha.GraphicsInterface


Partial Module FM_Module1
    ''' <summary>
    ''' Uses the module-level values NAREDBA, IME_LEJERA, ROTACIJA_OBJEKTA, IME_OBJEKTA,
    ''' PROFIL_OBJEKTA and RADNI_TLAK, so they must be set before the call; IME_LEJERA serves both
    ''' in the block name and as the layer.
    ''' </summary>
    Sub LEPTIRASTI_ZATVARAC()
        Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        ' The block geometry is drawn around this point, and every reference is first placed here
        ' before dragging.
        Dim centar As New Point3d(0, 0, 0)
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim bt As BlockTable
            bt = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            ' The table is opened for read and only upgraded when a new definition has to be
            ' added, so repeated insertions leave it untouched.
            If bt.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                bt.UpgradeOpen()
                Dim btr As New BlockTableRecord
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA
                btr.Explodable = False
                bt.Add(btr)
                tr.AddNewlyCreatedDBObject(btr, True)
                ' Half-arc of radius 0.15 about the centre, running from KUT90 to KUT270.
                Dim arc = New Arc(centar, 0.15, KUT90, KUT270)
                arc.SetDatabaseDefaults(db)
                arc.Layer = IME_LEJERA
                btr.AppendEntity(arc)
                tr.AddNewlyCreatedDBObject(arc, True)
                ' p1 and p6 sit 0.3 either side of the centre along KUT0 and KUT180; from each,
                ' points at 0.2 and 0.24 are taken along KUT270 and KUT90, so the 0.2 points are
                ' diagonal ends and the 0.24 points are bar ends.
                Dim p1 As Point3d = PolarPoint(centar, KUT0, 0.3)
                Dim p2 As Point3d = PolarPoint(p1, KUT270, 0.2)
                Dim p3 As Point3d = PolarPoint(p1, KUT270, 0.24)
                Dim p4 As Point3d = PolarPoint(p1, KUT90, 0.2)
                Dim p5 As Point3d = PolarPoint(p1, KUT90, 0.24)
                Dim p6 As Point3d = PolarPoint(centar, KUT180, 0.3)
                Dim p7 As Point3d = PolarPoint(p6, KUT270, 0.2)
                Dim p8 As Point3d = PolarPoint(p6, KUT270, 0.24)
                Dim p9 As Point3d = PolarPoint(p6, KUT90, 0.2)
                Dim p10 As Point3d = PolarPoint(p6, KUT90, 0.24)
                ' p2 to p9 and p4 to p7 cross over the centre, joining the 0.2 offsets on opposite
                ' sides; the later p3 to p5 and p8 to p10 lines are bars of length 0.48 at each
                ' end.
                Dim lin = New Line(p2, p9)
                lin.SetDatabaseDefaults(db)
                lin.Layer = IME_LEJERA
                btr.AppendEntity(lin)
                tr.AddNewlyCreatedDBObject(lin, True)
                lin = New Line(p4, p7)
                lin.SetDatabaseDefaults(db)
                lin.Layer = IME_LEJERA
                btr.AppendEntity(lin)
                tr.AddNewlyCreatedDBObject(lin, True)
                lin = New Line(p3, p5)
                lin.SetDatabaseDefaults(db)
                lin.Layer = IME_LEJERA
                btr.AppendEntity(lin)
                tr.AddNewlyCreatedDBObject(lin, True)
                lin = New Line(p8, p10)
                lin.SetDatabaseDefaults(db)
                lin.Layer = IME_LEJERA
                btr.AppendEntity(lin)
                tr.AddNewlyCreatedDBObject(lin, True)
                ' A segment of length 0.3 through the centre, matching the arc's diameter so it
                ' closes the half-arc.
                Dim p11 As Point3d = PolarPoint(centar, KUT90, 0.15)
                Dim p12 As Point3d = PolarPoint(centar, KUT270, 0.15)
                lin = New Line(p11, p12)
                lin.SetDatabaseDefaults(db)
                lin.Layer = IME_LEJERA
                btr.AppendEntity(lin)
                tr.AddNewlyCreatedDBObject(lin, True)

                Dim izbor As ObjectId = bt(btr.Name)
                Dim br_ref As New BlockReference(centar, izbor)
                ' Reset before dragging; the value is read back after Drag, and only 1 leads to
                ' insertion.
                identifikator = 0
                br_ref.Rotation = ROTACIJA_OBJEKTA
                Dim jig As New Class_jig(br_ref)
                Dim ed As Editor = doc.Editor
                ed.Drag(jig)
                If identifikator = 1 Then
                    Dim rat As RegAppTable = tr.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    ' An XData application name has to be registered in the RegAppTable before
                    ' XData using it is assigned, so it is added once on first need.
                    If rat.Has("VcadShema") = False Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If
                    ' Eleven slots, indexes 0 to 10: the 1001 application name, then 1000 strings
                    ' for IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK, and seven "0" placeholders.
                    ' The other branch builds the same layout, so both must stay in step.
                    Dim ent(10) As TypedValue
                    ent.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    ent.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    ent.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    ent.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    ent.SetValue(New TypedValue(1000, "0"), 4)
                    ent.SetValue(New TypedValue(1000, "0"), 5)
                    ent.SetValue(New TypedValue(1000, "0"), 6)
                    ent.SetValue(New TypedValue(1000, "0"), 7)
                    ent.SetValue(New TypedValue(1000, "0"), 8)
                    ent.SetValue(New TypedValue(1000, "0"), 9)
                    ent.SetValue(New TypedValue(1000, "0"), 10)
                    Dim rb_ent As New ResultBuffer(ent)
                    br_ref.XData = rb_ent

                    ' Whatever Z the drag produced is dropped, keeping the inserted symbol on the
                    ' Z = 0 plane.
                    br_ref.Position = New Point3d(br_ref.Position.X, br_ref.Position.Y, 0)

                    ' SetDatabaseDefaults assigns the current layer, so Layer is set after it.
                    br_ref.SetDatabaseDefaults(db)
                    br_ref.Layer = IME_LEJERA
                    Dim btr_modl As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Only this first-definition branch sets the model-space origin to the centre
                    ' point.
                    btr_modl.Origin = centar
                    btr_modl.AppendEntity(br_ref)
                    tr.AddNewlyCreatedDBObject(br_ref, True)
                    tr.Commit()
                    rat.Dispose()
                    tr.Dispose()
                Else
                    ' Nothing is committed here, so when the Using block disposes the transaction,
                    ' the block definition created above is rolled back with it.
                    br_ref.Dispose()
                End If
            Else
                ' Block already defined: the same drag, XData and insertion steps run against the
                ' existing definition.
                Dim izabrani_element As String
                izabrani_element = "Vcad" & NAREDBA & IME_LEJERA
                Dim izbor As ObjectId = bt(izabrani_element)
                Dim br_ref As New BlockReference(centar, izbor)
                identifikator = 0
                br_ref.Rotation = ROTACIJA_OBJEKTA
                Dim jig As New Class_jig(br_ref)
                Dim ed As Editor = doc.Editor
                ed.Drag(jig)
                If identifikator = 1 Then
                    Dim rat As RegAppTable = tr.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If rat.Has("VcadShema") = False Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If
                    Dim ent(10) As TypedValue
                    ent.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    ent.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    ent.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    ent.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    ent.SetValue(New TypedValue(1000, "0"), 4)
                    ent.SetValue(New TypedValue(1000, "0"), 5)
                    ent.SetValue(New TypedValue(1000, "0"), 6)
                    ent.SetValue(New TypedValue(1000, "0"), 7)
                    ent.SetValue(New TypedValue(1000, "0"), 8)
                    ent.SetValue(New TypedValue(1000, "0"), 9)
                    ent.SetValue(New TypedValue(1000, "0"), 10)
                    Dim rb_ent As New ResultBuffer(ent)
                    br_ref.XData = rb_ent

                    br_ref.Position = New Point3d(br_ref.Position.X, br_ref.Position.Y, 0)
                    br_ref.SetDatabaseDefaults(db)
                    br_ref.Layer = IME_LEJERA
                    Dim btr_modl As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    btr_modl.AppendEntity(br_ref)
                    tr.AddNewlyCreatedDBObject(br_ref, True)
                    tr.Commit()
                    rat.Dispose()
                    tr.Dispose()
                Else
                    ' Without a commit the transaction is disposed by the Using block and nothing
                    ' is added to the drawing.
                    br_ref.Dispose()
                End If
            End If
        End Using
    End Sub

End Module
