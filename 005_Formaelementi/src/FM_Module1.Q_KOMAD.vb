' Places a schematic symbol in model space and attaches descriptive extended data to it. It first
' builds, or reuses, a non-explodable block definition named "Vcad" & NAREDBA & IME_LEJERA, made
' of one arc and four lines. A block reference to it is handed to Class_jig and dragged through
' the editor. Only when identifikator reads 1 after the drag does the code register "VcadShema",
' write the xdata, add the reference to model space and commit. Otherwise the transaction ends
' uncommitted, so a definition created in the same call is discarded too.
Partial Module FM_Module1


Public Sub Q_KOMAD()
    ' The origin ptc serves both as the base point of the block geometry and as the initial
    ' insertion point of the reference.
    Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
    Dim db As Teigha.DatabaseServices.Database = doc.Database
    Dim ptc As Teigha.Geometry.Point3d = New Teigha.Geometry.Point3d(0, 0, 0)
    Dim pcs, psg, psd, pfg, pfd As Teigha.Geometry.Point3d

    ' All work happens in this one transaction. If Commit is never reached, disposal at End Using
    ' ends it without saving anything.
    Using trans As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()

        Dim bt As Teigha.DatabaseServices.BlockTable, btr As Teigha.DatabaseServices.BlockTableRecord
        bt = trans.GetObject(db.BlockTableId, Teigha.DatabaseServices.OpenMode.ForRead)
        ' The name combines NAREDBA and IME_LEJERA, so each pair gets its own definition. That
        ' definition is built once and reused on later calls.
        If bt.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
            Dim line As Teigha.DatabaseServices.Line
            ' The block table was opened for read, so it must be upgraded before Add can insert
            ' the new record.
            bt.UpgradeOpen()
            btr = New Teigha.DatabaseServices.BlockTableRecord
            btr.Name = "Vcad" & NAREDBA & IME_LEJERA
            btr.Explodable = False
            bt.Add(btr)
            trans.AddNewlyCreatedDBObject(btr, True)


            ' The arc centre sits on the KUT90 + KUT45 ray, 0.1414 from the origin.
            pcs = PolarPoint(ptc, KUT90 + KUT45, 0.1414)

            Dim arLsuz As Teigha.DatabaseServices.Arc

            ' The arc has radius 0.1 and runs counterclockwise from angle KUT270 to KUT0 around
            ' pcs.
            arLsuz = New Teigha.DatabaseServices.Arc(pcs, 0.1, KUT270, KUT0)

            arLsuz.SetDatabaseDefaults(db)
            btr.AppendEntity(arLsuz)
            trans.AddNewlyCreatedDBObject(arLsuz, True)

            ' These are two points on each of two rays from the origin, at 0.1 and 0.3 along KUT90
            ' and along KUT180. Each line drawn from them is 0.2 long and starts 0.1 away from the
            ' origin.
            psg = PolarPoint(ptc, KUT90, 0.3)
            psd = PolarPoint(ptc, KUT180, 0.3)
            pfg = PolarPoint(ptc, KUT90, 0.1)
            pfd = PolarPoint(ptc, KUT180, 0.1)

            line = New Teigha.DatabaseServices.Line(pfg, psg)
            line.SetDatabaseDefaults(db)
            ' Layer is assigned after SetDatabaseDefaults so the default layer does not replace
            ' it.
            line.Layer = IME_LEJERA
            btr.AppendEntity(line)
            trans.AddNewlyCreatedDBObject(line, True)

            line = New Teigha.DatabaseServices.Line(psd, pfd)
            line.SetDatabaseDefaults(db)
            line.Layer = IME_LEJERA
            btr.AppendEntity(line)
            trans.AddNewlyCreatedDBObject(line, True)

            Dim pdpls, pdmns As New Teigha.Geometry.Point3d

            ' This is a crossbar through psd with ends 0.24 away in the KUT270 and KUT90
            ' directions, so it is 0.48 long in total.
            pdpls = PolarPoint(psd, KUT270, 0.24)
            pdmns = PolarPoint(psd, KUT90, 0.24)

            line = New Teigha.DatabaseServices.Line(pdpls, pdmns)
            line.SetDatabaseDefaults(db)
            line.Layer = IME_LEJERA
            btr.AppendEntity(line)
            trans.AddNewlyCreatedDBObject(line, True)

            Dim pdpls1, pdmns1 As New Teigha.Geometry.Point3d

            ' This is the matching 0.48-long crossbar through psg, with ends along KUT90 + KUT90
            ' and KUT90 - KUT90.
            pdpls1 = PolarPoint(psg, KUT90 + KUT90, 0.24)
            pdmns1 = PolarPoint(psg, KUT90 - KUT90, 0.24)

            line = New Teigha.DatabaseServices.Line(pdpls1, pdmns1)
            line.SetDatabaseDefaults(db)
            line.Layer = IME_LEJERA
            btr.AppendEntity(line)
            trans.AddNewlyCreatedDBObject(line, True)

            Dim BlockId As Teigha.DatabaseServices.ObjectId
            ' The id is looked up by the name just added, giving the definition the reference will
            ' point to.
            BlockId = bt(btr.Name)
            Dim acBlkRef As Teigha.DatabaseServices.BlockReference

            ' Create a block reference
            acBlkRef = New Teigha.DatabaseServices.BlockReference(ptc, BlockId)

            ' identifikator is reset before the drag, so a value of 1 left over from an earlier
            ' call cannot make this placement count as accepted.
            identifikator = 0
            ' Rotation is set before the drag, so the reference starts out with ROTACIJA_OBJEKTA
            ' during dragging.
            acBlkRef.Rotation = ROTACIJA_OBJEKTA
            Dim Jg As Class_jig = New Class_jig(acBlkRef)
            Dim Ed As Bricscad.EditorInput.Editor = doc.Editor()
            Ed.Drag(Jg)

            If identifikator = 1 Then


                Dim rat As Teigha.DatabaseServices.RegAppTable
                rat = trans.GetObject(db.RegAppTableId, Teigha.DatabaseServices.OpenMode.ForRead)
                ' Xdata under a 1001 application name needs that name in the RegApp table. It is
                ' added only the first time it is missing.
                If rat.Has("VcadShema") = False Then

                    rat.UpgradeOpen()
                    Dim ratr As New Teigha.DatabaseServices.RegAppTableRecord()
                    ratr.Name = "VcadShema"

                    rat.Add(ratr)
                    trans.AddNewlyCreatedDBObject(ratr, True)

                End If

                ' The array holds 11 values, indices 0 to 10. The app name comes first, then
                ' IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK as strings, then seven "0" strings.
                Dim r(10) As Teigha.DatabaseServices.TypedValue
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1001, "VcadShema"), 0)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, IME_OBJEKTA), 1)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, PROFIL_OBJEKTA), 2)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, RADNI_TLAK), 3)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 4)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 5)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 6)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 7)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 8)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 9)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 10)

                Dim rb As New Teigha.DatabaseServices.ResultBuffer(r)
                acBlkRef.XData = rb
                ' X and Y from the drag are kept and Z is forced to 0.
                acBlkRef.Position = New Teigha.Geometry.Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)

                ' Defaults are applied before Layer, so the layer ends up as IME_LEJERA.
                acBlkRef.SetDatabaseDefaults(db)
                acBlkRef.Layer = IME_LEJERA
                Dim acCurSpace As Teigha.DatabaseServices.BlockTableRecord
                acCurSpace = trans.GetObject(bt(Teigha.DatabaseServices.BlockTableRecord.ModelSpace), Teigha.DatabaseServices.OpenMode.ForWrite)
                acCurSpace.Origin = ptc
                acCurSpace.AppendEntity(acBlkRef)
                trans.AddNewlyCreatedDBObject(acBlkRef, True)


                ' One commit saves the new definition, the RegApp record and the placed reference
                ' together.
                trans.Commit()
                rat.Dispose()
                trans.Dispose()
            Else
                ' The reference was never added to the database, so it is disposed directly.
                ' Nothing is committed on this path.
                acBlkRef.Dispose()
            End If
        Else

            ' The existing definition is reused as it is. The geometry code above does not run, so
            ' drawings that already contain the block keep their stored shape.
            Dim BlockId As Teigha.DatabaseServices.ObjectId
            Dim naziv_reza As String
            naziv_reza = "Vcad" & NAREDBA & IME_LEJERA
            BlockId = bt(naziv_reza)


            Dim acBlkRef As Teigha.DatabaseServices.BlockReference

            ' Create a block reference
            acBlkRef = New Teigha.DatabaseServices.BlockReference(ptc, BlockId)

            ' From here the drag, xdata and insertion follow the same steps as the first branch.
            identifikator = 0
            acBlkRef.Rotation = ROTACIJA_OBJEKTA
            Dim Jg As Class_jig = New Class_jig(acBlkRef)
            Dim Ed As Bricscad.EditorInput.Editor = doc.Editor()
            Ed.Drag(Jg)

            If identifikator = 1 Then


                Dim rat As Teigha.DatabaseServices.RegAppTable
                rat = trans.GetObject(db.RegAppTableId, Teigha.DatabaseServices.OpenMode.ForRead)
                If rat.Has("VcadShema") = False Then

                    rat.UpgradeOpen()
                    Dim ratr As New Teigha.DatabaseServices.RegAppTableRecord()
                    ratr.Name = "VcadShema"

                    rat.Add(ratr)
                    trans.AddNewlyCreatedDBObject(ratr, True)

                End If

                Dim r(10) As Teigha.DatabaseServices.TypedValue
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1001, "VcadShema"), 0)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, IME_OBJEKTA), 1)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, PROFIL_OBJEKTA), 2)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, RADNI_TLAK), 3)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 4)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 5)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 6)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 7)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 8)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 9)
                r.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 10)

                Dim rb As New Teigha.DatabaseServices.ResultBuffer(r)
                acBlkRef.XData = rb
                acBlkRef.Position = New Teigha.Geometry.Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)

                acBlkRef.SetDatabaseDefaults(db)
                acBlkRef.Layer = IME_LEJERA
                Dim acCurSpace As Teigha.DatabaseServices.BlockTableRecord
                acCurSpace = trans.GetObject(bt(Teigha.DatabaseServices.BlockTableRecord.ModelSpace), Teigha.DatabaseServices.OpenMode.ForWrite)

                ' Unlike the first branch, this branch does not set the model space Origin before
                ' appending.
                acCurSpace.AppendEntity(acBlkRef)
                trans.AddNewlyCreatedDBObject(acBlkRef, True)


                trans.Commit()

                rat.Dispose()
                trans.Dispose()

            Else
                acBlkRef.Dispose()
            End If


        End If

    End Using

End Sub



End Module
