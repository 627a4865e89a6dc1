' Two commands place a symbol block into model space. Each builds the block definition on first
' use, reuses it afterwards, and lets the user position a reference with Class_jig. When the
' placement is accepted, the reference is tagged with "VcadShema" extended data and committed
' inside one transaction. Both commands name the block "Vcad" & NAREDBA & IME_LEJERA and read the
' shared module values identifikator, ROTACIJA_OBJEKTA, IME_OBJEKTA, PROFIL_OBJEKTA and
' RADNI_TLAK, which must be set before either command is called.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports System.Windows.Forms

Imports BrxDb = Teigha.DatabaseServices
Imports BrxGe = Teigha.Geometry
Imports BrxApp = Bricscad.ApplicationServices.Application
Imports BrEd = Bricscad.EditorInput
Imports Bricscad.Runtime

Partial Module FM_Module1

    ''' <summary>
    ''' Builds a definition of three arcs and two centre lines, then runs the shared drag-and-tag
    ''' sequence; a cancelled drag leaves the drawing unchanged.
    ''' </summary>
    Public Sub MMB_KOMAD()

        Dim doc As Bricscad.ApplicationServices.Document = BrxApp.DocumentManager.MdiActiveDocument
        Dim db = doc.Database
        Using tr = db.TransactionManager.StartTransaction

            ' The block table is opened for read and upgraded only when a new definition has to be
            ' added, so a repeated call with an existing name never writes to it.
            Dim btTab As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim nulaTacka As New Point3d(0.0, 0.0, 0.0)


            ' The block name depends only on NAREDBA and IME_LEJERA. Once either command has
            ' created a definition under a given name, both commands reuse it, whatever geometry
            ' it holds.
            If btTab.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then


                btTab.UpgradeOpen()
                Dim btrTabRec As New BlockTableRecord
                btrTabRec.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' Explodable = False stops users from exploding references into loose arcs and
                ' lines.
                btrTabRec.Explodable = False
                btTab.Add(btrTabRec)
                tr.AddNewlyCreatedDBObject(btrTabRec, True)


                ' The arcs have radius 0.15 with centres from PolarPoint at distance 0.3, and
                ' their angles are in radians counter-clockwise. They are not given a layer, so
                ' SetDatabaseDefaults leaves them on the layer that is current when the definition
                ' is first built.
                Dim myArc1 = New Arc(PolarPoint(nulaTacka, KUT180, 0.3), 0.15, KUT270, KUT90)
                myArc1.SetDatabaseDefaults(db)
                btrTabRec.AppendEntity(myArc1)
                tr.AddNewlyCreatedDBObject(myArc1, True)


                Dim myArc2 = New Arc(PolarPoint(nulaTacka, KUT0, 0.3), 0.15, KUT90, KUT270)
                myArc2.SetDatabaseDefaults(db)
                btrTabRec.AppendEntity(myArc2)
                tr.AddNewlyCreatedDBObject(myArc2, True)


                Dim myArc3 = New Arc(PolarPoint(nulaTacka, KUT90, 0.3), 0.15, KUT180, KUT0)
                myArc3.SetDatabaseDefaults(db)
                btrTabRec.AppendEntity(myArc3)
                tr.AddNewlyCreatedDBObject(myArc3, True)


                ' These end points use distance 0.15, the same value as the arc radius.
                Dim point1 = PolarPoint(nulaTacka, KUT0, 0.15)
                Dim point2 = PolarPoint(nulaTacka, KUT180, 0.15)
                Dim point3 = PolarPoint(nulaTacka, KUT90, 0.15)


                Dim osaLine1 = New Line(point2, point1)
                osaLine1.SetDatabaseDefaults(db)
                ' Layer is assigned after SetDatabaseDefaults, because that call would otherwise
                ' reset the line to the current layer.
                osaLine1.Layer = IME_LEJERA
                btrTabRec.AppendEntity(osaLine1)
                tr.AddNewlyCreatedDBObject(osaLine1, True)


                Dim osaLine2 = New Line(nulaTacka, point3)
                osaLine2.SetDatabaseDefaults(db)
                osaLine2.Layer = IME_LEJERA
                btrTabRec.AppendEntity(osaLine2)
                tr.AddNewlyCreatedDBObject(osaLine2, True)


                ' Looking the name up again after Add returns the ObjectId of the record that was
                ' just added.
                Dim btrObjectId As ObjectId = btTab(btrTabRec.Name)
                Dim myBlockRef = New BlockReference(nulaTacka, btrObjectId)
                ' identifikator is cleared before the drag, so a 1 left over from an earlier
                ' placement cannot be read as acceptance of this one.
                identifikator = 0
                ' Rotation is set before the jig is built so that the preview already shows
                ' ROTACIJA_OBJEKTA.
                myBlockRef.Rotation = ROTACIJA_OBJEKTA
                Dim jig1 As Class_jig = New Class_jig(myBlockRef)
                Dim ed As Editor = doc.Editor
                ' Drag blocks until the user finishes. Only identifikator, checked afterwards,
                ' decides whether the reference is kept.
                ed.Drag(jig1)
                If identifikator = 1 Then

                    ' An XData application name must be registered in the RegAppTable before XData
                    ' that uses it is set on an entity, so the name is added here on first use.
                    Dim regTab As RegAppTable = tr.GetObject(doc.Database.RegAppTableId, OpenMode.ForRead)
                    If regTab.Has("VcadShema") = False Then
                        regTab.UpgradeOpen()
                        Dim regApp As New RegAppTableRecord()
                        regApp.Name = "VcadShema"
                        regTab.Add(regApp)
                        tr.AddNewlyCreatedDBObject(regApp, True)
                    End If

                    Dim rb As ResultBuffer
                    Dim parametri(10) As TypedValue

                    ' Code 1001 opens the "VcadShema" group, and code 1000 stores each value as a
                    ' string. The layout always has eleven slots: the name, three object values,
                    ' then seven "0" placeholders.
                    parametri.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    parametri.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    parametri.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    parametri.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    parametri.SetValue(New TypedValue(1000, "0"), 4)
                    parametri.SetValue(New TypedValue(1000, "0"), 5)
                    parametri.SetValue(New TypedValue(1000, "0"), 6)
                    parametri.SetValue(New TypedValue(1000, "0"), 7)
                    parametri.SetValue(New TypedValue(1000, "0"), 8)
                    parametri.SetValue(New TypedValue(1000, "0"), 9)
                    parametri.SetValue(New TypedValue(1000, "0"), 10)

                    ' Slot order is fixed, so any code that reads this XData back depends on
                    ' indices 1 to 3 holding IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK.
                    rb = New ResultBuffer(parametri)
                    myBlockRef.XData = rb

                    ' Only X and Y from the drag are kept. Z is forced to 0.0, so the reference
                    ' always lies at zero elevation.
                    myBlockRef.Position = New Point3d(myBlockRef.Position.X, myBlockRef.Position.Y, 0.0)

                    ' As with the lines, Layer is assigned after SetDatabaseDefaults, which puts
                    ' the reference itself on IME_LEJERA.
                    myBlockRef.SetDatabaseDefaults(db)
                    myBlockRef.Layer = IME_LEJERA

                    ' Model space is opened for write only on the accepted path.
                    Dim btr As BlockTableRecord = tr.GetObject(btTab(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    btr.Origin = nulaTacka
                    btr.AppendEntity(myBlockRef)
                    tr.AddNewlyCreatedDBObject(myBlockRef, True)
                    ' Commit is the only point where the new definition, the registered
                    ' application and the reference become permanent.
                    tr.Commit()
                    regTab.Dispose()
                    tr.Dispose()
                    Exit Sub
                Else
                    ' Disposing the unappended reference and leaving the transaction uncommitted
                    ' makes the Using block abort it. That also rolls back the block definition
                    ' created above, so the next call builds it again.
                    myBlockRef.Dispose()
                End If
            Else

                ' The definition already exists, so no geometry is created here. The reference
                ' points at whatever the stored record holds.
                Dim btrNam As String = "Vcad" & NAREDBA & IME_LEJERA
                Dim btrObjectId As ObjectId = btTab(btrNam)
                Dim myBlockRef = New BlockReference(nulaTacka, btrObjectId)
                identifikator = 0
                myBlockRef.Rotation = ROTACIJA_OBJEKTA
                Dim jig1 As Class_jig = New Class_jig(myBlockRef)
                Dim ed As Editor = doc.Editor
                ed.Drag(jig1)

                ' This follows the same acceptance test, registration and XData layout as the
                ' new-definition path. Any change to the tag must be made in all four copies in
                ' these two commands.
                If identifikator = 1 Then
                    Dim regTab As RegAppTable = tr.GetObject(doc.Database.RegAppTableId, OpenMode.ForRead)
                    If regTab.Has("VcadShema") = False Then
                        regTab.UpgradeOpen()
                        Dim regApp As New RegAppTableRecord()
                        regApp.Name = "VcadShema"
                        regTab.Add(regApp)
                        tr.AddNewlyCreatedDBObject(regApp, True)
                    End If

                    Dim rb As ResultBuffer
                    Dim parametri(10) As TypedValue

                    parametri.SetValue(New TypedValue(1001, "VcadShema"), 0)

                    parametri.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    parametri.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    parametri.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    parametri.SetValue(New TypedValue(1000, "0"), 4)
                    parametri.SetValue(New TypedValue(1000, "0"), 5)
                    parametri.SetValue(New TypedValue(1000, "0"), 6)
                    parametri.SetValue(New TypedValue(1000, "0"), 7)
                    parametri.SetValue(New TypedValue(1000, "0"), 8)
                    parametri.SetValue(New TypedValue(1000, "0"), 9)
                    parametri.SetValue(New TypedValue(1000, "0"), 10)

                    rb = New ResultBuffer(parametri)
                    myBlockRef.XData = rb

                    myBlockRef.Position = New Point3d(myBlockRef.Position.X, myBlockRef.Position.Y, 0.0)

                    myBlockRef.SetDatabaseDefaults(db)
                    myBlockRef.Layer = IME_LEJERA


                    Dim btr As BlockTableRecord = tr.GetObject(btTab(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    btr.AppendEntity(myBlockRef)
                    tr.AddNewlyCreatedDBObject(myBlockRef, True)
                    tr.Commit()
                    regTab.Dispose()
                    tr.Dispose()

                Else
                    myBlockRef.Dispose()
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' This follows the same sequence as MMB_KOMAD but with a different definition: two arcs and
    ''' two lines, where one end is turned by KUT11 instead of pointing along KUT0.
    ''' </summary>
    Public Sub MMK_11_KOMAD()

        Dim doc As Bricscad.ApplicationServices.Document = BrxApp.DocumentManager.MdiActiveDocument
        Dim db = doc.Database
        Using tr = db.TransactionManager.StartTransaction

            Dim btTab As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim nulaTacka As New Point3d(0.0, 0.0, 0.0)


            ' The name formula matches MMB_KOMAD. If NAREDBA and IME_LEJERA are unchanged between
            ' the two commands, whichever runs first decides the geometry both will insert.
            If btTab.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then


                btTab.UpgradeOpen()
                Dim btrTabRec As New BlockTableRecord
                btrTabRec.Name = "Vcad" & NAREDBA & IME_LEJERA
                btrTabRec.Explodable = False
                btTab.Add(btrTabRec)
                tr.AddNewlyCreatedDBObject(btrTabRec, True)


                Dim myArc1 = New Arc(PolarPoint(nulaTacka, KUT180, 0.3), 0.15, KUT270, KUT90)
                myArc1.SetDatabaseDefaults(db)
                btrTabRec.AppendEntity(myArc1)
                tr.AddNewlyCreatedDBObject(myArc1, True)


                ' The centre sits at angle KUT11, and both arc angles are offset by the same
                ' KUT11. This turns the arc together with its centre, compared with the KUT0 arc
                ' in MMB_KOMAD (KUT90 to KUT270).
                Dim myArc2 = New Arc(PolarPoint(nulaTacka, KUT11, 0.3), 0.15, KUT90 + KUT11, KUT270 + KUT11)
                myArc2.SetDatabaseDefaults(db)
                btrTabRec.AppendEntity(myArc2)
                tr.AddNewlyCreatedDBObject(myArc2, True)


                ' point1 lies along KUT11 at distance 0.15, so the first line follows the turned
                ' arc's direction.
                Dim point1 = PolarPoint(nulaTacka, KUT11, 0.15)
                Dim point2 = PolarPoint(nulaTacka, KUT180, 0.15)


                Dim osaLine1 = New Line(nulaTacka, point1)
                osaLine1.SetDatabaseDefaults(db)
                osaLine1.Layer = IME_LEJERA
                btrTabRec.AppendEntity(osaLine1)
                tr.AddNewlyCreatedDBObject(osaLine1, True)


                ' The same variable is reused for the second line. The first line was already
                ' appended, so the new Line object does not replace it in the block.
                osaLine1 = New Line(point2, nulaTacka)
                osaLine1.SetDatabaseDefaults(db)
                osaLine1.Layer = IME_LEJERA
                btrTabRec.AppendEntity(osaLine1)
                tr.AddNewlyCreatedDBObject(osaLine1, True)


                Dim btrObjectId As ObjectId = btTab(btrTabRec.Name)
                Dim myBlockRef = New BlockReference(nulaTacka, btrObjectId)
                ' identifikator is reset before the drag here as well, so only this drag can
                ' produce acceptance.
                identifikator = 0
                myBlockRef.Rotation = ROTACIJA_OBJEKTA
                Dim jig1 As Class_jig = New Class_jig(myBlockRef)
                Dim ed As Editor = doc.Editor
                ed.Drag(jig1)
                If identifikator = 1 Then
                    ' The application name is registered before XData is assigned, for the same
                    ' reason as in MMB_KOMAD.
                    Dim regTab As RegAppTable = tr.GetObject(doc.Database.RegAppTableId, OpenMode.ForRead)
                    If regTab.Has("VcadShema") = False Then
                        regTab.UpgradeOpen()
                        Dim regApp As New RegAppTableRecord()
                        regApp.Name = "VcadShema"
                        regTab.Add(regApp)
                        tr.AddNewlyCreatedDBObject(regApp, True)
                    End If

                    Dim rb As ResultBuffer
                    Dim parametri(10) As TypedValue

                    ' The XData layout is identical to MMB_KOMAD, so readers cannot tell the two
                    ' symbols apart from their tags alone.
                    parametri.SetValue(New TypedValue(1001, "VcadShema"), 0)

                    parametri.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    parametri.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    parametri.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    parametri.SetValue(New TypedValue(1000, "0"), 4)
                    parametri.SetValue(New TypedValue(1000, "0"), 5)
                    parametri.SetValue(New TypedValue(1000, "0"), 6)
                    parametri.SetValue(New TypedValue(1000, "0"), 7)
                    parametri.SetValue(New TypedValue(1000, "0"), 8)
                    parametri.SetValue(New TypedValue(1000, "0"), 9)
                    parametri.SetValue(New TypedValue(1000, "0"), 10)

                    rb = New ResultBuffer(parametri)
                    myBlockRef.XData = rb

                    ' Elevation is discarded in the same way, keeping the reference at Z = 0.0.
                    myBlockRef.Position = New Point3d(myBlockRef.Position.X, myBlockRef.Position.Y, 0.0)

                    myBlockRef.SetDatabaseDefaults(db)
                    myBlockRef.Layer = IME_LEJERA

                    Dim btr As BlockTableRecord = tr.GetObject(btTab(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    btr.Origin = nulaTacka
                    btr.AppendEntity(myBlockRef)
                    tr.AddNewlyCreatedDBObject(myBlockRef, True)
                    ' Committing here keeps the new definition together with the placed reference.
                    tr.Commit()
                    regTab.Dispose()
                    tr.Dispose()
                    Exit Sub
                Else
                    ' A rejected drag aborts the transaction, which discards the just-created
                    ' definition.
                    myBlockRef.Dispose()
                End If
            Else

                ' This reuses an existing definition, which may have been created by MMB_KOMAD if
                ' the names coincide.
                Dim btrNam As String = "Vcad" & NAREDBA & IME_LEJERA
                Dim btrObjectId As ObjectId = btTab(btrNam)
                Dim myBlockRef = New BlockReference(nulaTacka, btrObjectId)
                identifikator = 0
                myBlockRef.Rotation = ROTACIJA_OBJEKTA
                Dim jig1 As Class_jig = New Class_jig(myBlockRef)
                Dim ed As Editor = doc.Editor
                ed.Drag(jig1)

                ' On acceptance, the steps match the new-definition branch, except that
                ' model-space Origin is not touched.
                If identifikator = 1 Then
                    Dim regTab As RegAppTable = tr.GetObject(doc.Database.RegAppTableId, OpenMode.ForRead)
                    If regTab.Has("VcadShema") = False Then
                        regTab.UpgradeOpen()
                        Dim regApp As New RegAppTableRecord()
                        regApp.Name = "VcadShema"
                        regTab.Add(regApp)
                        tr.AddNewlyCreatedDBObject(regApp, True)
                    End If

                    Dim rb As ResultBuffer
                    Dim parametri(10) As TypedValue

                    parametri.SetValue(New TypedValue(1001, "VcadShema"), 0)

                    parametri.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    parametri.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    parametri.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    parametri.SetValue(New TypedValue(1000, "0"), 4)
                    parametri.SetValue(New TypedValue(1000, "0"), 5)
                    parametri.SetValue(New TypedValue(1000, "0"), 6)
                    parametri.SetValue(New TypedValue(1000, "0"), 7)
                    parametri.SetValue(New TypedValue(1000, "0"), 8)
                    parametri.SetValue(New TypedValue(1000, "0"), 9)
                    parametri.SetValue(New TypedValue(1000, "0"), 10)

                    rb = New ResultBuffer(parametri)
                    myBlockRef.XData = rb

                    myBlockRef.Position = New Point3d(myBlockRef.Position.X, myBlockRef.Position.Y, 0.0)

                    myBlockRef.SetDatabaseDefaults(db)
                    myBlockRef.Layer = IME_LEJERA


                    Dim btr As BlockTableRecord = tr.GetObject(btTab(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    btr.AppendEntity(myBlockRef)
                    tr.AddNewlyCreatedDBObject(myBlockRef, True)
                    tr.Commit()
                    regTab.Dispose()
                    tr.Dispose()

                Else
                    ' Nothing was appended, so disposing the reference and letting Using abort the
                    ' transaction leaves the drawing unchanged.
                    myBlockRef.Dispose()
                End If
            End If
        End Using
    End Sub
End Module
