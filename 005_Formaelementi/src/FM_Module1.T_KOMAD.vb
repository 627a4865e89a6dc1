' The command T_KOMAD builds a small line-drawn block on the layer named by IME_LEJERA, lets the
' user place one insert of it with a drag, and stores it in model space with attached extended
' data. The definition is created only when a block named "Vcad" & NAREDBA & IME_LEJERA is
' missing; otherwise the stored one is reused. Everything runs in one transaction that commits
' only after an accepted drag. A cancelled drag leaves that transaction uncommitted, so a
' definition created in the same call is rolled back as well.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Partial Module FM_Module1

    ''' <summary>
    ''' Reads the module-level values NAREDBA, IME_LEJERA, ROTACIJA_OBJEKTA, IME_OBJEKTA,
    ''' PROFIL_OBJEKTA and RADNI_TLAK, and treats identifikator = 1 after Drag as acceptance.
    ''' </summary>
    Public Sub T_KOMAD()
        Dim dok As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = dok.Database
        ' Base point of the block geometry and starting position of the dragged insert.
        Dim teziste As New Point3d(0, 0, 0)
        Using t As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable
            Dim btr As BlockTableRecord
            Dim jig As Class_jig
            Dim bref As BlockReference
            Dim ed As Editor
            Dim id As ObjectId
            Dim linija As Line
            Dim desno, lijevo, vrh, desnoGore, lijevoGore, vrhGore, desnoDole, lijevoDole, vrhDole As Point3d
            Dim prostor_modela As BlockTableRecord
            bt = t.GetObject(db.BlockTableId, OpenMode.ForRead)
            ' The block name is built from both NAREDBA and IME_LEJERA, so each combination gets
            ' its own definition, created once and reused by later calls.
            If bt.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                bt.UpgradeOpen()
                btr = New BlockTableRecord
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' Inserts of this block cannot be exploded into their separate lines.
                btr.Explodable = False
                bt.Add(btr)
                t.AddNewlyCreatedDBObject(btr, True)

                ' Each arm end lies 0.3 from teziste via PolarPoint. Two points 0.24 either side
                ' of it, at the arm's angle plus and minus KUT90, bound a cross segment.
                desno = PolarPoint(teziste, KUT0, 0.3)
                desnoGore = PolarPoint(desno, KUT0 + KUT90, 0.24)
                desnoDole = PolarPoint(desno, KUT0 - KUT90, 0.24)
                linija = New Line(desnoGore, desnoDole)
                ' SetDatabaseDefaults comes first, because it would otherwise replace the layer
                ' assigned on the next line with the current layer.
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                t.AddNewlyCreatedDBObject(linija, True)

                lijevo = PolarPoint(teziste, KUT180, 0.3)
                lijevoGore = PolarPoint(lijevo, KUT180 + KUT90, 0.24)
                lijevoDole = PolarPoint(lijevo, KUT180 - KUT90, 0.24)
                linija = New Line(lijevoGore, lijevoDole)
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                t.AddNewlyCreatedDBObject(linija, True)

                vrh = PolarPoint(teziste, KUT90, 0.3)
                vrhGore = PolarPoint(vrh, KUT90 + KUT90, 0.24)
                ' KUT90 - KUT90 is zero, so this cross segment uses the same angle arguments as
                ' the right arm, KUT0 with KUT90 added or subtracted.
                vrhDole = PolarPoint(vrh, KUT90 - KUT90, 0.24)
                linija = New Line(vrhGore, vrhDole)
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                t.AddNewlyCreatedDBObject(linija, True)

                ' The two spine lines join the left and right arm ends, and teziste to the top arm
                ' end.
                linija = New Line(lijevo, desno)
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                t.AddNewlyCreatedDBObject(linija, True)
                linija = New Line(teziste, vrh)
                linija.SetDatabaseDefaults(db)
                linija.Layer = IME_LEJERA
                btr.AppendEntity(linija)
                t.AddNewlyCreatedDBObject(linija, True)
                ' zavrsen blok , slijedi unos parametra
                id = bt(btr.Name)
                ' The reference is not added to the database during the drag. It is only appended
                ' once the placement is accepted.
                bref = New BlockReference(teziste, id)
                ' Reset before dragging, so a 1 left over from an earlier call cannot count as
                ' acceptance.
                identifikator = 0
                bref.Rotation = ROTACIJA_OBJEKTA
                jig = New Class_jig(bref)
                ed = dok.Editor
                ed.Drag(jig)
                If identifikator = 1 Then
                    Dim rat As RegAppTable
                    Dim rabtr As RegAppTableRecord
                    rat = t.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    ' The application name must exist in the RegAppTable before extended data
                    ' tagged with it can be assigned, so it is registered on first use.
                    If rat.Has("VcadShema") = False Then
                        rat.UpgradeOpen()
                        rabtr = New RegAppTableRecord
                        rabtr.Name = "VcadShema"
                        rat.Add(rabtr)
                        t.AddNewlyCreatedDBObject(rabtr, True)
                    End If
                    ' The array holds eleven entries (indices 0 to 10). The 1001 application-name
                    ' entry must come first, followed by three object strings and seven "0"
                    ' placeholders.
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
                    bref.XData = rb
                    ' Forces Z to 0, so the accepted insert lies in the XY plane whatever
                    ' elevation the drag produced.
                    bref.Position = New Point3d(bref.Position.X, bref.Position.Y, 0)
                    ' Defaults are applied before the layer, for the same reason as with the
                    ' block's lines.
                    bref.SetDatabaseDefaults(db)
                    bref.Layer = IME_LEJERA
                    prostor_modela = t.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Only this branch, where the block was just defined, sets the model-space
                    ' record's Origin to teziste.
                    prostor_modela.Origin = teziste
                    prostor_modela.AppendEntity(bref)
                    t.AddNewlyCreatedDBObject(bref, True)
                    t.Commit()
                    rat.Dispose()
                    t.Dispose()
                    Exit Sub
                Else
                    ' A rejected reference was never added to the database, so it is disposed
                    ' here. Leaving the Using block without Commit discards the new block
                    ' definition too.
                    bref.Dispose()
                End If
            Else
                Dim naziv As String
                naziv = "Vcad" & NAREDBA & IME_LEJERA
                ' Reuses the existing definition. From here on, placement follows the same steps
                ' as the creation branch, apart from the Origin assignment.
                id = bt(naziv)
                bref = New BlockReference(teziste, id)
                identifikator = 0
                bref.Rotation = ROTACIJA_OBJEKTA
                jig = New Class_jig(bref)
                ed = dok.Editor
                ed.Drag(jig)

                ' The extended data matches the creation branch entry for entry, so inserts placed
                ' either way carry the same eleven values.
                If identifikator = 1 Then
                    Dim rat As RegAppTable
                    Dim rabtr As RegAppTableRecord
                    rat = t.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If rat.Has("VcadShema") = False Then
                        rat.UpgradeOpen()
                        rabtr = New RegAppTableRecord
                        rabtr.Name = "VcadShema"
                        rat.Add(rabtr)
                        t.AddNewlyCreatedDBObject(rabtr, True)
                    End If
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
                    bref.XData = rb
                    bref.Position = New Point3d(bref.Position.X, bref.Position.Y, 0)
                    bref.SetDatabaseDefaults(db)
                    bref.Layer = IME_LEJERA
                    prostor_modela = t.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    prostor_modela.AppendEntity(bref)
                    t.AddNewlyCreatedDBObject(bref, True)
                    t.Commit()
                    rat.Dispose()
                    t.Dispose()
                Else
                    ' Without a commit, the transaction ends unapplied when the Using block
                    ' disposes it, so nothing is added to the drawing.
                    bref.Dispose()
                End If
            End If
        End Using
    End Sub

End Module
