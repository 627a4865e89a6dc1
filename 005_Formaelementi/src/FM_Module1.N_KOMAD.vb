' Places a fixed symbol in the active drawing's model space, building its block definition on
' first use and letting the user position it with a drag jig. N_KOMAD looks up a block named from
' "Vcad", NAREDBA and IME_LEJERA. When that block is missing, it draws an arc and seven lines on
' layer IME_LEJERA into a new definition that cannot be exploded. Either way, a reference rotated
' by ROTACIJA_OBJEKTA is dragged through Class_jig, and the module-level identifikator decides the
' outcome. Only a value of 1 tags the reference with VcadShema XData and commits it; any other
' value discards it, and the transaction ends uncommitted.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Runtime
Imports Teigha.DatabaseServices
Imports Bricscad.Windows
Imports Teigha.Geometry
Imports System.Windows.Forms
Imports System.Math

Partial Module FM_Module1

    Public Sub N_KOMAD()
        Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim O As Point3d = New Point3d(0, 0, 0)

        Using tr As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)

            ' The name combines NAREDBA and IME_LEJERA, so each combination gets its own
            ' definition, created once here and reused by the Else branch on later calls.
            If bt.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                ' The table was opened for read, so it must be upgraded before a record can be
                ' added to it.
                bt.UpgradeOpen()
                Dim btr As New BlockTableRecord()
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA
                btr.Explodable = False
                bt.Add(btr)
                tr.AddNewlyCreatedDBObject(btr, True)

                'Linije lejera od formira LEJER
                Dim p1 As Point3d = PolarPoint(O, KUT90 + KUT45, 0.1414)
                ' The arc radius of 0.1 matches the 0.1 offsets of p3i and p3j below, where the
                ' two straight arms begin, so the arc fills the corner left open between their
                ' inner ends.
                Dim K As New Arc(p1, 0.1, KUT270, KUT0)
                K.SetDatabaseDefaults(db)
                ' Layer is set after SetDatabaseDefaults, which would otherwise reset it to the
                ' current layer; every entity below keeps this order.
                K.Layer = IME_LEJERA
                btr.AppendEntity(K)
                tr.AddNewlyCreatedDBObject(K, True)

                ' The two arms run from 0.1 to 0.3 out from the origin along KUT90 and KUT180,
                ' ending at p2 and p3.
                Dim p2 As Point3d = PolarPoint(O, KUT90, 0.3)
                Dim p3 As Point3d = PolarPoint(O, KUT180, 0.3)
                Dim p3i As Point3d = PolarPoint(O, KUT90, 0.1)
                Dim p3j As Point3d = PolarPoint(O, KUT180, 0.1)
                Dim l As New Line(p3i, p2)
                l.SetDatabaseDefaults(db)
                l.Layer = IME_LEJERA
                btr.AppendEntity(l)
                tr.AddNewlyCreatedDBObject(l, True)
                l = New Line(p3, p3j)
                l.SetDatabaseDefaults(db)
                l.Layer = IME_LEJERA
                btr.AppendEntity(l)
                tr.AddNewlyCreatedDBObject(l, True)

                ' This is a cross bar at the outer end p3, reaching 0.24 to each side for a length
                ' of 0.48.
                Dim p5 As Point3d = PolarPoint(p3, KUT270, 0.24)
                Dim p7 As Point3d = PolarPoint(p3, KUT90, 0.24)
                l = New Line(p5, p7)
                l.SetDatabaseDefaults(db)
                l.Layer = IME_LEJERA
                btr.AppendEntity(l)
                tr.AddNewlyCreatedDBObject(l, True)

                ' This is the same 0.48 bar across the other outer end p2, built from the
                ' directions KUT90 + KUT90 and KUT90 - KUT90.
                Dim p11 As Point3d = PolarPoint(p2, KUT90 + KUT90, 0.24)
                Dim p12 As Point3d = PolarPoint(p2, KUT90 - KUT90, 0.24)
                l = New Line(p11, p12)
                l.SetDatabaseDefaults(db)
                l.Layer = IME_LEJERA
                btr.AppendEntity(l)
                tr.AddNewlyCreatedDBObject(l, True)

                'Linije posude od formira srafiranu posudu
                Dim p8 As Point3d = PolarPoint(O, KUT270, 0.3)
                ' The vessel has a 0.48 base through p8, which lies 0.3 out along KUT270. Two
                ' sides run from p2 to points 0.1 either side of p8, so they spread from the point
                ' p2 to a foot 0.2 wide.
                Dim p9 As Point3d = PolarPoint(p8, KUT0, 0.24)
                Dim p10 As Point3d = PolarPoint(p8, KUT180, 0.24)
                Dim p9a As Point3d = PolarPoint(p8, KUT0, 0.1)
                Dim p10a As Point3d = PolarPoint(p8, KUT180, 0.1)
                l = New Line(p9, p10)
                l.SetDatabaseDefaults(db)
                l.Layer = IME_LEJERA
                btr.AppendEntity(l)
                tr.AddNewlyCreatedDBObject(l, True)
                l = New Line(p2, p9a)
                l.SetDatabaseDefaults(db)
                l.Layer = IME_LEJERA
                btr.AppendEntity(l)
                tr.AddNewlyCreatedDBObject(l, True)
                l = New Line(p2, p10a)
                l.SetDatabaseDefaults(db)
                l.Layer = IME_LEJERA
                btr.AppendEntity(l)
                tr.AddNewlyCreatedDBObject(l, True)

                'Umetanje bloka lejera u prostor crteza
                Dim objectId1 As ObjectId = bt(btr.Name)
                Dim br As BlockReference = New BlockReference(O, objectId1)
                ' identifikator is reset before the drag so that a value left by an earlier call
                ' cannot pass the check after it. Rotation is set first so the dragged preview
                ' already shows the turned symbol.
                identifikator = 0
                br.Rotation = ROTACIJA_OBJEKTA
                Dim j = New Class_jig(br) : Dim ed As Editor = doc.Editor : ed.Drag(j)
                If identifikator = 1 Then  'Ako je kliknut veliki krug na Jigu

                    'Dodavanje vlasnih podataka
                    Dim regAppTbl As RegAppTable = tr.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If Not regAppTbl.Has("VcadShema") Then
                        regAppTbl.UpgradeOpen()
                        Dim regAppTblRec As New RegAppTableRecord()
                        regAppTblRec.Name = "VcadShema"
                        regAppTbl.Add(regAppTblRec)
                        tr.AddNewlyCreatedDBObject(regAppTblRec, True)
                    End If
                    ' The buffer holds one 1001 application name, then ten 1000 strings, the last
                    ' seven fixed at "0"; each field is known only by its position.
                    Dim rb As New ResultBuffer(
                            New TypedValue(1001, "VcadShema"),
                            New TypedValue(1000, IME_OBJEKTA), 'vrsta objekta
                            New TypedValue(1000, PROFIL_OBJEKTA), 'profil objekta
                            New TypedValue(1000, RADNI_TLAK), 'radni tlak
                            New TypedValue(1000, "0"), 'subtype
                            New TypedValue(1000, "0"), 'subtype
                            New TypedValue(1000, "0"), 'subtype
                            New TypedValue(1000, "0"), 'subtype
                            New TypedValue(1000, "0"), 'subtype
                            New TypedValue(1000, "0"), 'subtype
                            New TypedValue(1000, "0") 'tok-centralni tok,natpis
                           )
                    br.XData = rb


                    ' Whatever Z the drag left is forced to 0, keeping the symbol in the XY plane.
                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0)
                    ' Defaults come before Layer here too, so the layer choice is not overwritten.
                    br.SetDatabaseDefaults(db)
                    br.Layer = IME_LEJERA
                    Dim btrec As BlockTableRecord
                    btrec = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    btrec.Origin = O
                    btrec.AppendEntity(br)
                    tr.AddNewlyCreatedDBObject(br, True)
                    ' Committing makes the new block definition, the registered application and
                    ' the reference permanent together.
                    tr.Commit()
                    regAppTbl.Dispose()
                    tr.Dispose()
                    Return
                Else
                    ' No commit happens on this path, so disposing the transaction aborts it. The
                    ' block definition created above is rolled back as well, and the next call
                    ' builds it again.
                    br.Dispose()
                End If
            Else
                ' The definition already exists, so no geometry is drawn; the drag, XData and
                ' model-space insertion below repeat the steps above.
                Dim objectid1 As ObjectId = bt("Vcad" & NAREDBA & IME_LEJERA)
                Dim br As BlockReference = New BlockReference(O, objectid1)
                identifikator = 0
                br.Rotation = ROTACIJA_OBJEKTA
                Dim j = New Class_jig(br)
                Dim ed As Editor = doc.Editor
                ed.Drag(j)


                If identifikator = 1 Then  'Ako je kliknut veliki krug na Jigu

                    'Dodavanje vlasnih podataka
                    Dim regAppTbl As RegAppTable = tr.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If Not regAppTbl.Has("VcadShema") Then
                        regAppTbl.UpgradeOpen()
                        Dim regAppTblRec As New RegAppTableRecord()
                        regAppTblRec.Name = "VcadShema"
                        regAppTbl.Add(regAppTblRec)
                        tr.AddNewlyCreatedDBObject(regAppTblRec, True)
                    End If
                    Dim rb As New ResultBuffer(
                        New TypedValue(1001, "VcadShema"),
                        New TypedValue(1000, IME_OBJEKTA), 'vrsta objekta
                        New TypedValue(1000, PROFIL_OBJEKTA), 'profil objekta
                        New TypedValue(1000, RADNI_TLAK), 'radni tlak
                        New TypedValue(1000, "0"), 'subtype
                        New TypedValue(1000, "0"), 'subtype
                        New TypedValue(1000, "0"), 'subtype
                        New TypedValue(1000, "0"), 'subtype
                        New TypedValue(1000, "0"), 'subtype
                        New TypedValue(1000, "0"), 'subtype
                        New TypedValue(1000, "0") 'tok-centralni tok,natpis
                       )
                    br.XData = rb


                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0)
                    br.SetDatabaseDefaults(db)
                    br.Layer = IME_LEJERA
                    Dim btrec As BlockTableRecord
                    btrec = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    btrec.AppendEntity(br)
                    tr.AddNewlyCreatedDBObject(br, True)
                    tr.Commit()
                    regAppTbl.Dispose()
                    tr.Dispose()
                Else
                    br.Dispose()
                End If

            End If


        End Using

    End Sub


End Module
