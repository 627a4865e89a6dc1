' Inserts one symbol into model space. The first time a block name is used, it builds a block
' definition of eight lines around the origin. Every call then creates a reference to that
' definition and lets the user place it interactively. The block name joins "Vcad", NAREDBA and
' IME_LEJERA, so each combination of those shared values gets its own definition, and later calls
' take the Else branch and reuse it. Placement is accepted only when the module-level
' identifikator equals 1 after the drag; then the reference gets VcadShema XData and the
' transaction commits.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports Teigha.Runtime
Partial Module FM_Module1

    Public Sub PLOSNATI_ZASUN()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim dwg As Database = doc.Database
        ' pStart stays at the origin. It is both the base around which the block geometry is built
        ' and the starting position of every reference, which the drag then moves.
        Dim pStart As New Point3d(0, 0, 0)
        Dim pStartGore As New Point3d
        Dim pStartDolje As New Point3d


        Using tr As Transaction = dwg.TransactionManager.StartTransaction()

            Dim bt As BlockTable = tr.GetObject(dwg.BlockTableId,
                                                OpenMode.ForRead)

            ' The block table is opened ForRead and upgraded only when the definition is missing
            ' and must be added.
            If bt.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                bt.UpgradeOpen()
                Dim bltrec As New BlockTableRecord()
                bltrec.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' Explodable False keeps users from exploding the inserted copies of this block.
                bltrec.Explodable = False
                bt.Add(bltrec)
                ' The new definition is registered with the transaction. If the drag is later
                ' cancelled, no Commit happens, so this definition is rolled back with everything
                ' else and the next call builds it again.
                tr.AddNewlyCreatedDBObject(bltrec, True)

                ' pt3 and pt4 lie 0.3 from pStart along KUT0 and KUT180. pt6 to pt13 sit 0.2 and
                ' 0.24 from those two points along KUT270 and KUT90, giving the endpoint pairs of
                ' the four lines below.
                Dim pt3 = PolarPoint(pStart, KUT0, 0.3)
                pStartGore = pt3
                Dim pt8 As Point3d = PolarPoint(pStartGore, KUT270, 0.2)
                Dim pt9 As Point3d = PolarPoint(pStartGore, KUT270, 0.24)
                Dim pt12 As Point3d = PolarPoint(pStartGore, KUT90, 0.2)
                Dim pt13 As Point3d = PolarPoint(pStartGore, KUT90, 0.24)

                Dim pt4 = PolarPoint(pStart, KUT180, 0.3)
                pStartDolje = pt4
                Dim pt6 As Point3d = PolarPoint(pStartDolje, KUT270, 0.2)
                Dim pt7 As Point3d = PolarPoint(pStartDolje, KUT270, 0.24)
                Dim pt10 As Point3d = PolarPoint(pStartDolje, KUT90, 0.2)
                Dim pt11 As Point3d = PolarPoint(pStartDolje, KUT90, 0.24)


                ' Each line gets database defaults first and its layer second, so the defaults
                ' cannot overwrite the IME_LEJERA layer assignment.
                Dim DrawLinie = New Line(pt8, pt10)
                DrawLinie.SetDatabaseDefaults(dwg)
                DrawLinie.Layer = IME_LEJERA
                bltrec.AppendEntity(DrawLinie)
                tr.AddNewlyCreatedDBObject(DrawLinie, True)


                DrawLinie = New Line(pt12, pt6)
                DrawLinie.SetDatabaseDefaults(dwg)
                DrawLinie.Layer = IME_LEJERA
                bltrec.AppendEntity(DrawLinie)
                tr.AddNewlyCreatedDBObject(DrawLinie, True)

                DrawLinie = New Line(pt9, pt13)
                DrawLinie.SetDatabaseDefaults(dwg)
                DrawLinie.Layer = IME_LEJERA
                bltrec.AppendEntity(DrawLinie)
                tr.AddNewlyCreatedDBObject(DrawLinie, True)

                DrawLinie = New Line(pt7, pt11)
                DrawLinie.SetDatabaseDefaults(dwg)
                DrawLinie.Layer = IME_LEJERA
                bltrec.AppendEntity(DrawLinie)
                tr.AddNewlyCreatedDBObject(DrawLinie, True)

                ' pt9------pt13

                ' pt6------pt12

                ' pt7------pt11

                ' pt8------pt10

                Dim pt1 As Point3d = PolarPoint(pStart, KUT0, 0.15)
                Dim pt2 As Point3d = PolarPoint(pStart, KUT180, 0.15)
                Dim pt14 As Point3d = PolarPoint(pStart, KUT90, 0.15)
                Dim pt15 As Point3d = PolarPoint(pStart, KUT270, 0.15)

                ' pt1, pt2, pt14 and pt15 lie 0.15 from pStart along the four KUT directions. The
                ' four lines join them as pt1–pt14–pt2–pt15–pt1, closing a four-sided outline.
                DrawLinie = New Line(pt1, pt14)
                DrawLinie.SetDatabaseDefaults(dwg)
                DrawLinie.Layer = IME_LEJERA
                bltrec.AppendEntity(DrawLinie)
                tr.AddNewlyCreatedDBObject(DrawLinie, True)

                DrawLinie = New Line(pt2, pt14)
                DrawLinie.SetDatabaseDefaults(dwg)
                DrawLinie.Layer = IME_LEJERA
                bltrec.AppendEntity(DrawLinie)
                tr.AddNewlyCreatedDBObject(DrawLinie, True)

                DrawLinie = New Line(pt2, pt15)
                DrawLinie.SetDatabaseDefaults(dwg)
                DrawLinie.Layer = IME_LEJERA
                bltrec.AppendEntity(DrawLinie)
                tr.AddNewlyCreatedDBObject(DrawLinie, True)

                DrawLinie = New Line(pt1, pt15)
                DrawLinie.SetDatabaseDefaults(dwg)
                DrawLinie.Layer = IME_LEJERA
                bltrec.AppendEntity(DrawLinie)
                tr.AddNewlyCreatedDBObject(DrawLinie, True)
                ' pt1, pt2,pt14, pt15

                Dim objID As ObjectId = bt(bltrec.Name) 'definira ime objekta
                ' The reference starts at pStart with rotation ROTACIJA_OBJEKTA. identifikator is
                ' cleared before the drag so that a 1 left from an earlier call cannot count as
                ' acceptance of this one.
                Dim acBlkRef As New BlockReference(pStart, objID)
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim myJig As New Class_jig(acBlkRef)
                Dim ed As Editor = doc.Editor
                ed.Drag(myJig)
                ' Only identifikator = 1 inserts the reference. Any other value leads to the Else
                ' branch, which disposes the reference because it was never added to the database
                ' and the transaction does not own it.
                If identifikator = 1 Then
                    ' VcadShema must be registered in the RegAppTable before XData naming it is
                    ' assigned to an entity; otherwise setting XData fails.
                    Dim regAppTable As RegAppTable =
                    tr.GetObject(dwg.RegAppTableId, OpenMode.ForRead)
                    If regAppTable.Has("VcadShema") = False Then
                        regAppTable.UpgradeOpen()
                        Dim AppTableRecord As New RegAppTableRecord()
                        AppTableRecord.Name = "VcadShema"
                        regAppTable.Add(AppTableRecord)
                        tr.AddNewlyCreatedDBObject(AppTableRecord, True)
                    End If
                    ' rbBox(10) holds 11 entries. Index 0 is group code 1001 naming the
                    ' application, indices 1 to 3 carry IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK
                    ' as 1000 strings, and indices 4 to 10 are fixed "0" strings, so every
                    ' inserted reference gets the same 11-entry layout.
                    Dim rbBox(10) As TypedValue

                    rbBox.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    rbBox.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    rbBox.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    rbBox.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    rbBox.SetValue(New TypedValue(1000, "0"), 4)
                    rbBox.SetValue(New TypedValue(1000, "0"), 5)
                    rbBox.SetValue(New TypedValue(1000, "0"), 6)
                    rbBox.SetValue(New TypedValue(1000, "0"), 7)
                    rbBox.SetValue(New TypedValue(1000, "0"), 8)
                    rbBox.SetValue(New TypedValue(1000, "0"), 9)
                    rbBox.SetValue(New TypedValue(1000, "0"), 10)

                    Dim rb As ResultBuffer = New ResultBuffer(rbBox)
                    acBlkRef.XData = rb
                    ' The Z that the drag produced is replaced by 0, so a placement at (5, 3, 2)
                    ' is inserted at (5, 3, 0).
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    ' SetDatabaseDefaults runs before the layer is set, so the reference ends up
                    ' on IME_LEJERA rather than the current layer.
                    acBlkRef.SetDatabaseDefaults(dwg)
                    acBlkRef.Layer = IME_LEJERA

                    ' Model space is opened ForWrite only after acceptance. Commit then makes the
                    ' new definition, the regapp record and the reference permanent together.
                    Dim ObjektMS As BlockTableRecord = tr.GetObject(bt(
                                 BlockTableRecord.ModelSpace),
                                 OpenMode.ForWrite)
                    ObjektMS.Origin = pStart
                    ObjektMS.AppendEntity(acBlkRef)
                    tr.AddNewlyCreatedDBObject(acBlkRef, True)

                    tr.Commit()
                    regAppTable.Dispose()
                    tr.Dispose()
                Else
                    acBlkRef.Dispose()
                End If
            Else 'ako blok već postoji

                ' The definition already exists here, so its geometry is not rebuilt; only a new
                ' reference to it is created and dragged.
                Dim Ime_BlokStole As String = ("Vcad" & NAREDBA & IME_LEJERA)
                Dim objID As ObjectId = bt(Ime_BlokStole) 'definira ime objekta
                Dim acBlkRef As New BlockReference(pStart, objID)
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim myJig As New Class_jig(acBlkRef)
                Dim ed As Editor = doc.Editor
                ed.Drag(myJig)
                If identifikator = 1 Then

                    Dim regAppTable As RegAppTable =
                    tr.GetObject(dwg.RegAppTableId, OpenMode.ForRead)
                    If regAppTable.Has("VcadShema") = False Then
                        regAppTable.UpgradeOpen()
                        Dim AppTableRecord As New RegAppTableRecord()
                        AppTableRecord.Name = "VcadShema"
                        regAppTable.Add(AppTableRecord)
                        tr.AddNewlyCreatedDBObject(AppTableRecord, True)
                    End If
                    Dim rbBox(10) As TypedValue

                    rbBox.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    rbBox.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    rbBox.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    rbBox.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    rbBox.SetValue(New TypedValue(1000, "0"), 4)
                    rbBox.SetValue(New TypedValue(1000, "0"), 5)
                    rbBox.SetValue(New TypedValue(1000, "0"), 6)
                    rbBox.SetValue(New TypedValue(1000, "0"), 7)
                    rbBox.SetValue(New TypedValue(1000, "0"), 8)
                    rbBox.SetValue(New TypedValue(1000, "0"), 9)
                    rbBox.SetValue(New TypedValue(1000, "0"), 10)

                    Dim rb As ResultBuffer = New ResultBuffer(rbBox)
                    acBlkRef.XData = rb
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    acBlkRef.SetDatabaseDefaults(dwg)
                    acBlkRef.Layer = IME_LEJERA

                    Dim Objekt_ModelSpace As BlockTableRecord = tr.GetObject(bt(
                             BlockTableRecord.ModelSpace),
                             OpenMode.ForWrite)

                    Objekt_ModelSpace.AppendEntity(acBlkRef)
                    tr.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Commit is reached only on acceptance. On cancel, the Using block ends the
                    ' transaction without committing, so nothing from this call stays in the
                    ' drawing.
                    tr.Commit()
                    regAppTable.Dispose()
                    tr.Dispose()
                Else
                    acBlkRef.Dispose()
                End If

            End If
        End Using


    End Sub

End Module
