' Two commands each place a small line symbol in the drawing as a block reference. The first time
' a block name is needed, the command builds the block definition from lines; after that it reuses
' the existing definition. The user places the reference by dragging it with Class_jig. If the
' drag is accepted, the reference gets XData and is appended to model space. Each call runs in one
' transaction that is committed only on that accepted path, so a cancelled drag also discards a
' definition created in the same call. Both subs read the shared module values NAREDBA,
' IME_LEJERA, ROTACIJA_OBJEKTA, IME_OBJEKTA, PROFIL_OBJEKTA, RADNI_TLAK and identifikator, which
' must be set before they run.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports BrxDb = Teigha.DatabaseServices
Imports BrxGe = Teigha.Geometry
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Bricscad.DatabaseServices
Imports Bricscad.ApplicationServices
Imports OdCmColor = Teigha.Colors.EntityColor
Imports Teigha.Runtime

Partial Module FM_Module1

    ''' <summary>
    ''' Inserts a three-line symbol. One line runs from the base point out to p1, and two lines run
    ''' from the base point to p3 and p4, all on layer IME_LEJERA.
    ''' </summary>
    Public Sub PE_REDUKCIJA()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Dim tacka0 As New Point3d(0.0, 0.0, 0.0)

        ' The name joins fixed text with NAREDBA and the layer name: NAREDBA "A" and IME_LEJERA
        ' "B" give "VcadAB". If a block with this name is already defined, its stored geometry is
        ' used, so edits to the geometry below do not reach drawings that already hold the block.
        Dim txDefStr As String = "Vcad" & NAREDBA & IME_LEJERA

        Using t As Transaction = db.TransactionManager.StartTransaction()
            ' transakcija

            Dim bt As BlockTable = _
                   t.GetObject(db.BlockTableId, OpenMode.ForRead)
            ' dobivanje tabele

            If Not bt.Has(txDefStr) Then 'Provjera da li blok postoji ili se mora kreirati
                ' The table was opened for read, so it must be upgraded to write before Add can
                ' register the new record.
                bt.UpgradeOpen()
                ' prelazak na open stanje da bi se blok dodao

                ' dodavanje novog bloka

                Dim blrec As New BlockTableRecord()
                blrec.Name = txDefStr
                blrec.Explodable = False   'blok se ne moze explodirati
                bt.Add(blrec)
                ' The record goes to the transaction right after Add, so it is committed or rolled
                ' back together with the rest of this call.
                t.AddNewlyCreatedDBObject(blrec, True)

                ' The origin becomes the block's base point. Only p1, p3 and p4 end lines; p2
                ' serves just as the base for the two 0.1 offsets, so no line reaches p2 itself.
                Dim p1 As Point3d = PolarPoint(tacka0, KUT0, 0.3)
                Dim p2 As Point3d = PolarPoint(tacka0, KUT180, 0.3)
                Dim p3 As Point3d = PolarPoint(p2, KUT90, 0.1)
                Dim p4 As Point3d = PolarPoint(p2, KUT270, 0.1)
                Dim l0 As Line = New Line(tacka0, p1)

                ' SetDatabaseDefaults assigns the current layer among other properties. That is
                ' why Layer is set after it; calling it again later would undo the assignment.
                l0.SetDatabaseDefaults(db)
                l0.Layer = IME_LEJERA
                ' dodavanje linija u blok definiciju

                blrec.AppendEntity(l0)
                t.AddNewlyCreatedDBObject(l0, True)

                ' l0 is reused for every line. Each instance is appended and handed to the
                ' transaction before the variable is overwritten, so no earlier line is lost.
                l0 = New Line(tacka0, p3)

                l0.SetDatabaseDefaults(db)
                l0.Layer = IME_LEJERA

                blrec.AppendEntity(l0)
                t.AddNewlyCreatedDBObject(l0, True)

                l0 = New Line(tacka0, p4)

                l0.SetDatabaseDefaults(db)
                l0.Layer = IME_LEJERA

                blrec.AppendEntity(l0)
                t.AddNewlyCreatedDBObject(l0, True)

                ' dobivanje reference bloka iz tabele
                Dim btrId As ObjectId = bt.Item(blrec.Name)

                ' kreiranje ref. bloka

                Dim br1 As BlockReference = New BlockReference(tacka0, btrId)

                ' identifikator is cleared before the drag. Only a value of 1 after Drag returns
                ' leads to insertion, so a 1 left from an earlier run cannot trigger an insert.
                identifikator = 0

                ' Rotation is set before the jig receives the reference, so the preview and the
                ' inserted entity share the same angle.
                br1.Rotation = ROTACIJA_OBJEKTA
                Dim jig_bloka As Class_jig = New Class_jig(br1)

                Dim ed As Editor = doc.Editor

                ' Drag returns only when the user finishes. Until then the reference exists only
                ' in memory and is not yet in the database.
                ed.Drag(jig_bloka)

                If identifikator = 1 Then

                    ' XData can only be attached under an application name registered in the
                    ' RegApp table, so "VcadShema" is added once per drawing if it is missing.
                    Dim rat As RegAppTable = t.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If Not rat.Has("VcadShema") Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        t.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    ' The XData has eleven items: the application name, three strings from module
                    ' values, then seven "0" strings, giving a fixed layout at indices 0 to 10.
                    Dim rb(10) As TypedValue
                    rb(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema")
                    rb(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA)
                    rb(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA)
                    rb(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK)
                    rb(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    Dim rb1 As New ResultBuffer(rb)

                    br1.XData = rb1
                    ' Only Z is reset: the picked X and Y are kept, and the insertion point is
                    ' flattened to elevation 0.
                    br1.Position = New Point3d(br1.Position.X, br1.Position.Y, 0.0)
                    ' Defaults are applied after the XData and before Layer, for the same reason
                    ' as with the lines: so the layer assignment is not overwritten.
                    br1.SetDatabaseDefaults(db)
                    br1.Layer = IME_LEJERA
                    ' dodavanje u ms bloka

                    Dim msbt As BlockTableRecord = t.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    msbt.Origin = tacka0

                    ' Appending to model space and registering with the transaction makes the
                    ' reference part of the drawing; from here the transaction owns it.
                    msbt.AppendEntity(br1)
                    t.AddNewlyCreatedDBObject(br1, True)
                    ' potpis transakcije

                    t.Commit()


                    rat.Dispose()
                    t.Dispose()


                Else
                    ' A cancelled reference was never added to the database, so nothing else
                    ' disposes it. Leaving the Using block without Commit then aborts the
                    ' transaction, which also drops the block definition and lines created above.
                    br1.Dispose()
                End If

            Else

                Dim ime_bloka As String = "Vcad" & NAREDBA & IME_LEJERA

                ' This branch looks up the existing definition under the same name as txDefStr and
                ' creates only the reference. The drag, XData and insertion steps that follow
                ' match the branch above.
                Dim btrId As ObjectId = bt.Item(ime_bloka)
                ' kreiranje ref. bloka

                Dim br1 As BlockReference = New BlockReference(tacka0, btrId)

                identifikator = 0

                br1.Rotation = ROTACIJA_OBJEKTA

                Dim jig_bloka As Class_jig = New Class_jig(br1)

                Dim ed As Editor = doc.Editor

                ed.Drag(jig_bloka)

                ' Nothing is written unless identifikator is 1 after the drag; the RegApp entry is
                ' also registered only on this path.
                If identifikator = 1 Then

                    Dim rat As RegAppTable = t.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If Not rat.Has("VcadShema") Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        t.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    Dim rb(10) As TypedValue
                    rb(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema")
                    rb(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA)
                    rb(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA)
                    rb(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK)
                    rb(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    Dim rb1 As New ResultBuffer(rb)

                    br1.XData = rb1
                    ' The reference keeps the dragged X and Y, but its elevation is forced to 0
                    ' here as well.
                    br1.Position = New Point3d(br1.Position.X, br1.Position.Y, 0.0)
                    br1.SetDatabaseDefaults(db)
                    br1.Layer = IME_LEJERA
                    ' dodavanje u ms bloka

                    Dim msbt As BlockTableRecord = t.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    msbt.AppendEntity(br1)
                    t.AddNewlyCreatedDBObject(br1, True)
                    ' potpis transakcije

                    t.Commit()


                    rat.Dispose()
                    t.Dispose()


                Else
                    ' Only the reference is discarded on cancel. The transaction ends uncommitted,
                    ' so the drawing is unchanged.
                    br1.Dispose()
                End If
            End If



        End Using

    End Sub


    ''' <summary>
    ''' Inserts a two-line symbol: one line between p1 and p3, and one from the base point to p2.
    ''' The naming, drag, XData and commit flow match PE_REDUKCIJA.
    ''' </summary>
    Public Sub PE_T_KOMAD()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Dim tacka0 As New Point3d(0.0, 0.0, 0.0)

        ' The name pattern is the same as in PE_REDUKCIJA, so with equal NAREDBA and IME_LEJERA
        ' both subs resolve to one definition. Only a different NAREDBA or layer name keeps their
        ' geometries apart.
        Dim txDefStr As String = "Vcad" & NAREDBA & IME_LEJERA

        Using t As Transaction = db.TransactionManager.StartTransaction()
            ' transakcija

            Dim bt As BlockTable = _
                   t.GetObject(db.BlockTableId, OpenMode.ForRead)
            ' dobivanje tabele

            If Not bt.Has(txDefStr) Then 'Provjera da li blok postoji ili se mora kreirati
                ' Write access is needed here for the same reason as in PE_REDUKCIJA: Add fails on
                ' a table opened for read.
                bt.UpgradeOpen()
                ' prelazak na open stanje da bi se blok dodao

                ' dodavanje novog bloka

                Dim blrec As New BlockTableRecord()
                blrec.Name = txDefStr
                blrec.Explodable = False   'blok se ne moze explodirati
                bt.Add(blrec)
                t.AddNewlyCreatedDBObject(blrec, True)

                ' Unlike PE_REDUKCIJA, the first line joins the two 0.3 points and does not start
                ' at the base point. The second line starts at the base point.
                Dim p3 As Point3d = PolarPoint(tacka0, KUT0, 0.3)
                Dim p1 As Point3d = PolarPoint(tacka0, KUT180, 0.3)
                Dim p2 As Point3d = PolarPoint(tacka0, KUT90, 0.3)
                Dim l0 As Line = New Line(p1, p3)

                l0.SetDatabaseDefaults(db)
                l0.Layer = IME_LEJERA
                ' dodavanje linija u blok definiciju

                blrec.AppendEntity(l0)
                t.AddNewlyCreatedDBObject(l0, True)

                ' Each line is appended to the definition and registered before l0 is reassigned.
                l0 = New Line(tacka0, p2)

                l0.SetDatabaseDefaults(db)
                l0.Layer = IME_LEJERA

                blrec.AppendEntity(l0)
                t.AddNewlyCreatedDBObject(l0, True)

                ' dobivanje reference bloka iz tabele
                Dim btrId As ObjectId = bt.Item(blrec.Name)

                ' kreiranje ref. bloka

                Dim br1 As BlockReference = New BlockReference(tacka0, btrId)

                ' The acceptance flag is reset here too, so only this drag's outcome decides the
                ' insert.
                identifikator = 0

                br1.Rotation = ROTACIJA_OBJEKTA
                Dim jig_bloka As Class_jig = New Class_jig(br1)

                Dim ed As Editor = doc.Editor

                ed.Drag(jig_bloka)

                If identifikator = 1 Then

                    ' Registering the application name is a precondition for setting XData below.
                    Dim rat As RegAppTable = t.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If Not rat.Has("VcadShema") Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        t.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    Dim rb(10) As TypedValue
                    rb(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema")
                    rb(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA)
                    rb(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA)
                    rb(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK)
                    rb(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    ' The XData layout is identical to PE_REDUKCIJA's, so the two kinds of
                    ' reference differ only in block name and geometry, not in their tags.
                    Dim rb1 As New ResultBuffer(rb)

                    br1.XData = rb1
                    ' Only Z is cleared; the picked X and Y stay.
                    br1.Position = New Point3d(br1.Position.X, br1.Position.Y, 0.0)
                    br1.SetDatabaseDefaults(db)
                    br1.Layer = IME_LEJERA
                    ' dodavanje u ms bloka

                    Dim msbt As BlockTableRecord = t.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    msbt.Origin = tacka0

                    ' The reference enters the database here, so it must not be disposed by hand
                    ' after this point.
                    msbt.AppendEntity(br1)
                    t.AddNewlyCreatedDBObject(br1, True)
                    ' potpis transakcije

                    t.Commit()


                    rat.Dispose()
                    t.Dispose()


                Else
                    ' Cancelling disposes the unattached reference. The uncommitted transaction
                    ' also removes the block definition created in this call, so the next call
                    ' builds it again.
                    br1.Dispose()
                End If

            Else

                Dim ime_bloka As String = "Vcad" & NAREDBA & IME_LEJERA

                ' The existing definition is reused with no check of its contents; whatever
                ' geometry it holds is what gets inserted.
                Dim btrId As ObjectId = bt.Item(ime_bloka)
                ' kreiranje ref. bloka

                Dim br1 As BlockReference = New BlockReference(tacka0, btrId)

                identifikator = 0

                br1.Rotation = ROTACIJA_OBJEKTA

                Dim jig_bloka As Class_jig = New Class_jig(br1)

                Dim ed As Editor = doc.Editor

                ed.Drag(jig_bloka)

                ' The same acceptance test applies here: only 1 after the drag leads to writing.
                If identifikator = 1 Then

                    Dim rat As RegAppTable = t.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If Not rat.Has("VcadShema") Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        t.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    Dim rb(10) As TypedValue
                    rb(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema")
                    rb(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA)
                    rb(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA)
                    rb(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK)
                    rb(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    rb(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "0")
                    Dim rb1 As New ResultBuffer(rb)

                    br1.XData = rb1
                    ' The insertion point is flattened to elevation 0, keeping the dragged X and
                    ' Y.
                    br1.Position = New Point3d(br1.Position.X, br1.Position.Y, 0.0)
                    br1.SetDatabaseDefaults(db)
                    br1.Layer = IME_LEJERA
                    ' dodavanje u ms bloka

                    Dim msbt As BlockTableRecord = t.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    ' Only the reference is added on this path, since the definition already
                    ' exists.
                    msbt.AppendEntity(br1)
                    t.AddNewlyCreatedDBObject(br1, True)
                    ' potpis transakcije

                    t.Commit()


                    rat.Dispose()
                    t.Dispose()


                Else
                    ' On cancel, the reference is disposed and the transaction closes without
                    ' Commit, leaving the drawing as it was.
                    br1.Dispose()
                End If
            End If



        End Using

    End Sub

End Module
