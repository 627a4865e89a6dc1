Imports System.Math
Imports Bricscad
Imports Teigha
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Bricscad.ApplicationServices

Partial Module FM_Module1

    ''' <summary>
    ''' Builds the symbol definition once per command and layer: two arcs joined by horizontal
    ''' lines. It then lets the user drag a tagged reference into model space.
    ''' </summary>
    Sub U_KOMAD()

        ' All work goes through the active document; its database receives the block definition,
        ' the registered application name and the new reference.
        Dim dwg As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = dwg.Database
        ' The origin serves both as the base point the symbol is drawn around and as the first
        ' position of the reference before the drag moves it.
        Dim startPt As Point3d = New Point3d(0, 0, 0)

        ' All changes below happen in this one transaction. Anything not followed by Commit is
        ' rolled back when the Using block disposes it.
        Using tr As Transaction = db.TransactionManager.StartTransaction()

            ' The table is opened for read and raised to write only in the branch that adds a
            ' definition, so placing another reference of an existing block never writes to it.
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)

            ' The name combines command and layer because the lines inside carry IME_LEJERA, so
            ' each layer needs its own definition. An existing definition is reused as is, so
            ' geometry edits below reach only drawings that lack the block.
            If bt.Has("Vcad" + NAREDBA + IME_LEJERA) = False Then

                ' Adding a record needs write access. UpgradeOpen switches the already opened
                ' table instead of fetching it a second time.
                bt.UpgradeOpen()

                Dim btr As BlockTableRecord = New BlockTableRecord()
                btr.Name = "Vcad" + NAREDBA + IME_LEJERA
                ' Only set when the definition is created; references to an existing definition
                ' keep the flag it was made with.
                btr.Explodable = False

                ' Adding the record to the table gives it its ObjectId. The bt.Item lookup by name
                ' further down relies on that, so the Add must stay before the lookup.
                bt.Add(btr)
                tr.AddNewlyCreatedDBObject(btr, True)

                ' The arc centres sit 0.3 left and right of the insertion point, with radius 0.15.
                Dim lnTE2S As Point3d = PolarPoint(startPt, KUT180, (300 / 1000))
                ' The Arc constructor takes the centre, the radius, and start and end angles, and
                ' sweeps counterclockwise from start to end.
                Dim ar1 As New Arc(lnTE2S, (150 / 1000), KUT270, KUT90)
                ' SetDatabaseDefaults puts the arcs on the drawing's current layer. Unlike the
                ' lines, they are given no explicit layer afterwards.
                ar1.SetDatabaseDefaults(db)
                btr.AppendEntity(ar1)
                ' Each new entity is first appended to its owner and then registered with the
                ' transaction, so that Commit keeps it and a rollback removes it.
                tr.AddNewlyCreatedDBObject(ar1, True)

                Dim lnTE2N As Point3d = PolarPoint(startPt, KUT0, (300 / 1000))
                Dim ar2 As New Arc(lnTE2N, (150 / 1000), KUT90, KUT270)
                ar2.SetDatabaseDefaults(db)
                btr.AppendEntity(ar2)
                tr.AddNewlyCreatedDBObject(ar2, True)

                ' 0.1882 = 0.3 - sqrt(0.15² - 0.1²) = 0.3 - 0.1118, so the line ends at y = ±0.1
                ' land on the arc circles.
                Dim lnSV As Point3d = PolarPoint(startPt, KUT0, 0.1882)
                ' The end points sit 0.1 below and above, so the two horizontal lines are 0.2
                ' apart.
                Dim lnSVV As Point3d = PolarPoint(lnSV, KUT270, (100 / 1000))
                Dim lnSVN As Point3d = PolarPoint(lnSV, KUT90, (100 / 1000))

                ' This mirrors lnSV to the left of the origin, giving the left ends of the two
                ' horizontal lines at x = -0.1882, y = ±0.1.
                Dim lnTW As Point3d = PolarPoint(startPt, KUT180, 0.1882)
                Dim lnTWS As Point3d = PolarPoint(lnTW, KUT270, (100 / 1000))
                Dim lnTWN As Point3d = PolarPoint(lnTW, KUT90, (100 / 1000))

                ' ln5 runs from (0.1882, -0.1) to (-0.1882, -0.1), and ln6 runs from (0.1882, 0.1)
                ' to (-0.1882, 0.1).
                Dim ln5 As New Line(lnSVV, lnTWS)
                ln5.SetDatabaseDefaults(db)
                ln5.Layer = IME_LEJERA
                btr.AppendEntity(ln5)
                tr.AddNewlyCreatedDBObject(ln5, True)

                Dim ln6 As New Line(lnSVN, lnTWN)
                ln6.SetDatabaseDefaults(db)
                ln6.Layer = IME_LEJERA
                btr.AppendEntity(ln6)
                tr.AddNewlyCreatedDBObject(ln6, True)

                ' ln7 and ln8 join the same point pairs as ln5 and ln6, in the opposite direction,
                ' so each horizontal segment is present twice in the definition.
                Dim ln7 As New Line(lnTWS, lnSVV)
                ln7.SetDatabaseDefaults(db)
                ln7.Layer = IME_LEJERA
                btr.AppendEntity(ln7)
                tr.AddNewlyCreatedDBObject(ln7, True)

                Dim ln8 As New Line(lnTWN, lnSVN)
                ln8.SetDatabaseDefaults(db)
                ln8.Layer = IME_LEJERA
                btr.AppendEntity(ln8)
                tr.AddNewlyCreatedDBObject(ln8, True)

                Dim btrid As New ObjectId
                ' The name lookup returns the ObjectId the record received at bt.Add, which the
                ' BlockReference constructor needs.
                btrid = bt.Item(btr.Name)
                Dim br As BlockReference = New BlockReference(startPt, btrid)
                ' identifikator is reset before every drag, so a 1 left from an earlier run cannot
                ' make an unconfirmed drag count as confirmed. Only a 1 seen after Drag returns
                ' lets the reference be added.
                identifikator = 0
                ' The rotation is set before the jig is built, so the user drags a symbol that is
                ' already turned to ROTACIJA_OBJEKTA.
                br.Rotation = ROTACIJA_OBJEKTA
                ' The jig receives this very reference object, so whatever position it has when
                ' Drag returns is what is written to model space.
                Dim jig As Class_jig = New Class_jig(br)
                Dim ed As Editor = dwg.Editor()
                ' The user positions the reference here, before anything is written to model
                ' space.
                ed.Drag(jig)

                ' If the drag is not confirmed, the transaction is disposed without Commit. That
                ' also discards the block definition created above, so nothing is left behind.
                If identifikator = 1 Then
                    ' The table is opened for read and upgraded only when the name is missing, so
                    ' repeated runs do not open it for write.
                    Dim rat As RegAppTable = DirectCast(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    ' The application name must be registered before XData naming it is assigned
                    ' to an entity.
                    If Not rat.Has("VcadShema") Then
                        rat.UpgradeOpen()
                        Dim ratr As RegAppTableRecord = New RegAppTableRecord()
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    ' Upper bound 10 gives 11 slots: 0 app name, 1 object name, 2 profile, 3
                    ' working pressure, 4 to 10 filled with "0". The values are identified only by
                    ' position, so keep this order.
                    Dim xdata() As TypedValue = New TypedValue(10) {}

                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)

                    Dim rb As New ResultBuffer(xdata)
                    ' The buffer is attached while the reference is not yet in the database. Its
                    ' first value names the application registered just above in this same
                    ' transaction.
                    br.XData = rb

                    ' Drops the elevation, so the symbol always lies at Z = 0 whatever point the
                    ' drag returned.
                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0)
                    ' SetDatabaseDefaults resets layer, colour and linetype to the drawing's
                    ' current ones, so the layer must be assigned after it.
                    br.SetDatabaseDefaults(db)
                    br.Layer = IME_LEJERA
                    ' Model space is opened for write only now, after a confirmed drag, because
                    ' appending the reference is the only change made to it.
                    Dim btr1 As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Only this branch sets the model space Origin to (0, 0, 0); the branch that
                    ' reuses an existing definition leaves Origin as it is.
                    btr1.Origin = startPt
                    btr1.AppendEntity(br)
                    tr.AddNewlyCreatedDBObject(br, True)
                    ' The definition, the application record and the reference all become
                    ' permanent together at this Commit. Before it, none of them is stored.
                    tr.Commit()
                    rat.Dispose()
                    tr.Dispose()
                Else
                    ' The reference was never added to the database or the transaction, so the
                    ' transaction's rollback does not cover it and it has to be disposed here.
                    br.Dispose()
                End If

            Else

                ' The definition already exists, so only a new reference is placed, with the same
                ' drag and tagging as above.
                Dim blocName As String = "Vcad" + NAREDBA + IME_LEJERA
                ' The existing definition keeps whatever geometry and layer it was created with. A
                ' new reference takes nothing from the drawing code in the other branch.
                Dim btrid As New ObjectId
                btrid = bt.Item(blocName)
                Dim br As BlockReference = New BlockReference(startPt, btrid)
                identifikator = 0
                br.Rotation = ROTACIJA_OBJEKTA
                Dim jig As Class_jig = New Class_jig(br)
                Dim ed As Editor = dwg.Editor()
                ' As in the creating branch, the position comes from the jig and Z is flattened to
                ' 0 after a confirmed drag.
                ed.Drag(jig)

                ' A cancelled drag here leaves the drawing unchanged, since the existing
                ' definition is not touched.
                If identifikator = 1 Then
                    Dim rat As RegAppTable = DirectCast(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    If Not rat.Has("VcadShema") Then
                        rat.UpgradeOpen()
                        Dim ratr As RegAppTableRecord = New RegAppTableRecord()
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    Dim xdata() As TypedValue = New TypedValue(10) {}

                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)

                    Dim rb As New ResultBuffer(xdata)
                    br.XData = rb

                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0)
                    br.SetDatabaseDefaults(db)
                    br.Layer = IME_LEJERA
                    ' Unlike the creating branch, this path does not set the model space Origin
                    ' before appending.
                    Dim btr1 As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    btr1.AppendEntity(br)
                    tr.AddNewlyCreatedDBObject(br, True)
                    tr.Commit()
                    rat.Dispose()
                    tr.Dispose()
                Else
                    ' The unplaced reference is disposed, and the uncommitted transaction leaves
                    ' the drawing exactly as it was.
                    br.Dispose()
                End If

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Same flow as U_KOMAD with a different symbol. It is a vertical line through a point 0.075
    ''' right of the insertion point, with two arcs meeting on that line.
    ''' </summary>
    Sub UEM_KOMAD()

        ' The definition name is built from the same parts as in U_KOMAD. If that name already
        ' exists, the stored geometry is reused whichever command created it.
        Dim dwg As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = dwg.Database
        Dim startPt As Point3d = New Point3d(0, 0, 0)

        Using tr As Transaction = db.TransactionManager.StartTransaction()

            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)

            ' Only when the name is missing is the geometry below built; otherwise the else branch
            ' just places a reference to the existing definition.
            If bt.Has("Vcad" + NAREDBA + IME_LEJERA) = False Then

                bt.UpgradeOpen()

                Dim btr As BlockTableRecord = New BlockTableRecord()
                btr.Name = "Vcad" + NAREDBA + IME_LEJERA
                ' This holds only for a new definition; an existing one keeps its own flag.
                btr.Explodable = False

                bt.Add(btr)
                tr.AddNewlyCreatedDBObject(btr, True)

                ' dodirna_tocka = (0.075, 0). The arc centres are at (0.075, -0.15) and (0.075, 0.15) with
                ' radius 0.15, so both circles pass through dodirna_tocka.
                Dim dodirna_tocka As Point3d = PolarPoint(startPt, KUT0, (75 / 1000))
                ' centar_donjeg_luka = (0.075, -0.15), the centre of the lower circle, 0.15 below
                ' dodirna_tocka.
                Dim centar_donjeg_luka As Point3d = PolarPoint(dodirna_tocka, KUT270, (150 / 1000))

                Dim ar1 As New Arc(centar_donjeg_luka, (150 / 1000), KUT90, KUT180)
                ar1.SetDatabaseDefaults(db)
                btr.AppendEntity(ar1)
                tr.AddNewlyCreatedDBObject(ar1, True)

                ' The upper centre, (0.075, 0.15), is computed inline and lies 0.15 above
                ' dodirna_tocka. With radius 0.15, this circle meets the lower one only at
                ' dodirna_tocka.
                Dim ar2 As New Arc((PolarPoint(dodirna_tocka, KUT90, (150 / 1000))), (150 / 1000), KUT180, KUT270)
                ar2.SetDatabaseDefaults(db)
                btr.AppendEntity(ar2)
                tr.AddNewlyCreatedDBObject(ar2, True)

                ' The vertical line ends 0.24 above and below dodirna_tocka, at (0.075, 0.24) and
                ' (0.075, -0.24), so it is 0.48 long and passes through the point where the
                ' circles touch.
                Dim lnUVV1 As Point3d = PolarPoint(dodirna_tocka, KUT90, (240 / 1000))
                Dim lnUVV2 As Point3d = PolarPoint(dodirna_tocka, KUT270, (240 / 1000))

                Dim ln5 As New Line(lnUVV1, lnUVV2)
                ' Only this line is moved to IME_LEJERA. The two arcs stay on the layer that
                ' SetDatabaseDefaults gave them.
                ln5.SetDatabaseDefaults(db)
                ln5.Layer = IME_LEJERA
                btr.AppendEntity(ln5)
                tr.AddNewlyCreatedDBObject(ln5, True)

                Dim btrid As New ObjectId
                ' This lookup works because bt.Add above has already given the new record its
                ' ObjectId.
                btrid = bt.Item(btr.Name)
                Dim br As BlockReference = New BlockReference(startPt, btrid)
                ' This reset is needed here too: only a 1 seen after the drag adds the reference,
                ' so a stale 1 must not carry over.
                identifikator = 0
                br.Rotation = ROTACIJA_OBJEKTA
                Dim jig As Class_jig = New Class_jig(br)
                Dim ed As Editor = dwg.Editor()
                ed.Drag(jig)

                ' Without confirmation, the transaction ends without Commit, which also discards
                ' the definition just built.
                If identifikator = 1 Then
                    Dim rat As RegAppTable = DirectCast(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    If Not rat.Has("VcadShema") Then
                        rat.UpgradeOpen()
                        Dim ratr As RegAppTableRecord = New RegAppTableRecord()
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    Dim xdata() As TypedValue = New TypedValue(10) {}

                    ' The XData layout matches U_KOMAD slot for slot: app name, IME_OBJEKTA,
                    ' PROFIL_OBJEKTA, RADNI_TLAK, then seven "0" strings. Code reading these tags
                    ' by position relies on the two commands agreeing.
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)

                    Dim rb As New ResultBuffer(xdata)
                    br.XData = rb

                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0)
                    br.SetDatabaseDefaults(db)
                    ' The layer is assigned after SetDatabaseDefaults, because that call would
                    ' otherwise overwrite it with the current layer.
                    br.Layer = IME_LEJERA
                    Dim btr1 As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' The model space Origin is set only in this creating branch, as in U_KOMAD.
                    btr1.Origin = startPt
                    btr1.AppendEntity(br)
                    tr.AddNewlyCreatedDBObject(br, True)
                    tr.Commit()
                    rat.Dispose()
                    tr.Dispose()
                Else
                    ' The unused reference is disposed because it was never handed to the
                    ' transaction.
                    br.Dispose()
                End If

            Else

                ' The existing definition is reused as it stands, with no check that it holds this
                ' command's geometry.
                Dim blocName As String = "Vcad" + NAREDBA + IME_LEJERA
                Dim btrid As New ObjectId
                btrid = bt.Item(blocName)
                Dim br As BlockReference = New BlockReference(startPt, btrid)
                identifikator = 0
                br.Rotation = ROTACIJA_OBJEKTA
                Dim jig As Class_jig = New Class_jig(br)
                Dim ed As Editor = dwg.Editor()
                ' The same jig and identifikator handshake as in the creating branch decides
                ' whether anything is written.
                ed.Drag(jig)

                If identifikator = 1 Then
                    Dim rat As RegAppTable = DirectCast(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    If Not rat.Has("VcadShema") Then
                        rat.UpgradeOpen()
                        Dim ratr As RegAppTableRecord = New RegAppTableRecord()
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    Dim xdata() As TypedValue = New TypedValue(10) {}

                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)

                    Dim rb As New ResultBuffer(xdata)
                    br.XData = rb

                    ' Z is forced to 0 so that the reference lies in the XY plane whatever point
                    ' the drag returned.
                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0)
                    br.SetDatabaseDefaults(db)
                    br.Layer = IME_LEJERA
                    Dim btr1 As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' No Origin is set on this path; the reference is appended straight to model
                    ' space.
                    btr1.AppendEntity(br)
                    tr.AddNewlyCreatedDBObject(br, True)
                    ' Only the new reference and, if needed, the application record are committed
                    ' here, since the definition already existed.
                    tr.Commit()
                    rat.Dispose()
                    tr.Dispose()
                Else
                    ' Disposing the unplaced reference releases it; the rolled-back transaction
                    ' leaves the drawing untouched.
                    br.Dispose()
                End If

            End If

        End Using

    End Sub

End Module
