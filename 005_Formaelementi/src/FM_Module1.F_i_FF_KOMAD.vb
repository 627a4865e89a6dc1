' Two commands each place a non-explodable block reference, built from lines on layer IME_LEJERA,
' into model space after the user drags it with Class_jig. Each command looks for a block
' definition named "Vcad" & NAREDBA & IME_LEJERA. If none exists, it draws the definition's lines
' first; otherwise it reuses whatever is stored under that name. Both commands set identifikator
' to 0 before Editor.Drag, and only if it reads 1 afterwards do they attach VcadShema extended
' data, append the reference and commit. F_KOMAD's new definition holds three lines and FF_KOMAD's
' holds four, and each command does all its work inside one transaction.
Imports System.Math
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime

Partial Module FM_Module1

    ''' <summary>
    ''' Draws the three-line definition if needed, then drags and places one reference to it. If the
    ''' drag does not leave identifikator at 1, nothing is committed. Disposing the transaction at
    ''' End Using then rolls back the definition created in this run as well.
    ''' </summary>
    Public Sub F_KOMAD()
        Dim Dwg = Application.DocumentManager.MdiActiveDocument
        Dim dBase As Database = Dwg.Database
        ' Used as the base point of the definition's geometry and as the reference's initial
        ' position before the jig moves it.
        Dim noviUmetak As New Point3d(0, 0, 0)

        Dim desni_kraj, lijevi_kraj As Point3d

        ' One transaction covers the definition, the registered application, the reference and the
        ' model space append, so they are saved together or not at all.
        Using Gl1_2d As Transaction = dBase.TransactionManager.StartTransaction
            Dim Gl1_Tbl As BlockTable = CType(Gl1_2d.GetObject(dBase.BlockTableId, OpenMode.ForRead), BlockTable)

            ' The name depends only on NAREDBA and IME_LEJERA. A definition already stored under
            ' that name is reused as is, whichever command drew it.
            If Not Gl1_Tbl.Has("Vcad" & NAREDBA & IME_LEJERA) Then
                ' The table was opened ForRead, and it must be upgraded before Add can insert the
                ' new record.
                Gl1_Tbl.UpgradeOpen()

                Dim Gl1_TblRecblor As New BlockTableRecord
                Gl1_TblRecblor.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' References to this block cannot be exploded into their separate lines.
                Gl1_TblRecblor.Explodable = False

                Gl1_Tbl.Add(Gl1_TblRecblor)

                ' The record must be registered with the transaction before entities are appended,
                ' so that it is committed or rolled back with the rest.
                Gl1_2d.AddNewlyCreatedDBObject(Gl1_TblRecblor, True)


                Dim zavara As Point3d
                Dim zero As Point3d = noviUmetak
                ' PolarPoint is called from the origin with distance 0.3 along KUT0 and along
                ' KUT180, which gives the two ends of the main line.
                zavara = PolarPoint(zero, KUT0, 0.3)
                desni_kraj = zavara
                Dim zavaraM As Point3d
                zavaraM = PolarPoint(zero, KUT180, 0.3)
                lijevi_kraj = zavaraM

                Dim potz1, potz2 As Point3d
                ' Both short lines start at lijevi_kraj and run 0.24 along KUT90 and KUT270, so
                ' only the left end gets a marker.
                potz1 = PolarPoint(lijevi_kraj, KUT90, 0.24)
                potz2 = PolarPoint(lijevi_kraj, KUT270, 0.24)

                ' Each line gets database defaults first and then an explicit layer. Reversing the
                ' order would let SetDatabaseDefaults replace IME_LEJERA with the current layer.
                Dim Gl1_Line As Line = New Line(lijevi_kraj, desni_kraj)
                Gl1_Line.SetDatabaseDefaults(dBase)
                Gl1_Line.Layer = IME_LEJERA
                Gl1_TblRecblor.AppendEntity(Gl1_Line)
                Gl1_2d.AddNewlyCreatedDBObject(Gl1_Line, True)

                Gl1_Line = New Line(lijevi_kraj, potz1)
                Gl1_Line.SetDatabaseDefaults(dBase)
                Gl1_Line.Layer = IME_LEJERA
                Gl1_TblRecblor.AppendEntity(Gl1_Line)
                Gl1_2d.AddNewlyCreatedDBObject(Gl1_Line, True)

                Gl1_Line = New Line(lijevi_kraj, potz2)
                Gl1_Line.SetDatabaseDefaults(dBase)
                Gl1_Line.Layer = IME_LEJERA
                Gl1_TblRecblor.AppendEntity(Gl1_Line)
                Gl1_2d.AddNewlyCreatedDBObject(Gl1_Line, True)

                Dim Gl1_ObjId As ObjectId
                ' Reads the new definition's ObjectId back by the name just added, which gives the
                ' same id the else branch obtains for an existing definition.
                Gl1_ObjId = Gl1_Tbl.Item(Gl1_TblRecblor.Name)

                Dim Gl1_Ref As BlockReference = New BlockReference(noviUmetak, Gl1_ObjId)
                ' Reset before the drag so that a 1 left over from an earlier placement cannot
                ' make this run commit.
                identifikator = 0
                Gl1_Ref.Rotation = ROTACIJA_OBJEKTA
                ' Set the jig going!
                Dim Gl1_Jig As New Class_jig(Gl1_Ref)
                Dim Gl1_Ed As Editor = Dwg.Editor
                ' Drag blocks until the jig finishes, and the reference's position and state after
                ' this call are what get stored.
                Gl1_Ed.Drag(Gl1_Jig)
                ' Only this value decides whether the placement is kept. The result object
                ' returned by Drag is not checked.
                If identifikator = 1 Then
                    '-------------------------------------------------------------

                    Dim Gl1_Reg As RegAppTable = CType(Gl1_2d.GetObject(dBase.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    ' An application name must be registered in the RegAppTable before XData that
                    ' names it in group 1001 can be assigned. The table is upgraded for write only
                    ' when the name is missing.
                    If Not Gl1_Reg.Has("VcadShema") Then
                        Gl1_Reg.UpgradeOpen()
                        Dim Gl1_RegApp As New RegAppTableRecord
                        Gl1_RegApp.Name = "VcadShema"
                        Gl1_Reg.Add(Gl1_RegApp)
                        Gl1_2d.AddNewlyCreatedDBObject(Gl1_RegApp, True)
                    End If
                    ' Set the extended data whether we created a new reg app or not
                    Dim Gl1_ResBuff As ResultBuffer
                    ' Eleven slots: index 0 is the 1001 application name, and indexes 1 to 3 hold
                    ' IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK as 1000 strings.
                    Dim Gl1_TvArray(0 To 10) As TypedValue
                    Gl1_TvArray.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    Gl1_TvArray.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    Gl1_TvArray.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    Gl1_TvArray.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    ' Indexes 4 to 10 are all written as the string "0", so every reference starts
                    ' with the same seven trailing values.
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 4)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 5)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 6)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 7)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 8)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 9)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 10)
                    Gl1_ResBuff = New ResultBuffer(Gl1_TvArray)
                    ' Replaces any VcadShema data on the reference with this buffer. The position
                    ' line below then keeps the dragged X and Y but forces Z to 0.
                    Gl1_Ref.XData = Gl1_ResBuff
                    '-----------------------------------------------------
                    Gl1_Ref.Position = New Point3d(Gl1_Ref.Position.X, Gl1_Ref.Position.Y, 0)
                    ' Defaults are applied after the drag and before the layer is set, so the
                    ' reference also ends up on IME_LEJERA rather than the current layer.
                    Gl1_Ref.SetDatabaseDefaults(dBase)
                    Gl1_Ref.Layer = IME_LEJERA

                    ' Model space is opened ForWrite inside the same transaction, because
                    ' appending needs write access.
                    Dim Gl1_Recblor As BlockTableRecord = CType(Gl1_2d.GetObject(Gl1_Tbl.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                    ' Sets model space's Origin to the zero point. Only the branch that creates a
                    ' new definition does this.
                    Gl1_Recblor.Origin = noviUmetak
                    Gl1_Recblor.AppendEntity(Gl1_Ref)
                    Gl1_2d.AddNewlyCreatedDBObject(Gl1_Ref, True)

                    ' Commit is reached only on this path. Every other path leaves the transaction
                    ' to abort at End Using.
                    Gl1_2d.Commit()
                    Gl1_Reg.Dispose()
                Else
                    ' The reference was never appended to the database, so the transaction does
                    ' not own it and it is disposed here directly.
                    Gl1_Ref.Dispose()
                End If
            Else
                ' An existing definition is reused without redrawing, so changes to the line code
                ' above only affect drawings where this block name is not yet defined.
                Dim Gl1_Blok As String
                Gl1_Blok = "Vcad" & NAREDBA & IME_LEJERA
                Dim Gl1_ObjId As ObjectId
                ' Has returned True for this name, so Item finds the definition's ObjectId.
                Gl1_ObjId = Gl1_Tbl.Item(Gl1_Blok)

                ' From here the steps match the new-definition branch, except that model space's
                ' Origin is not set.
                Dim Gl1_Ref As BlockReference = New BlockReference(noviUmetak, Gl1_ObjId)
                identifikator = 0
                Gl1_Ref.Rotation = ROTACIJA_OBJEKTA
                ' Set the jig going!
                Dim Gl1_Jig As New Class_jig(Gl1_Ref)
                Dim Gl1_Ed As Editor = Dwg.Editor
                Gl1_Ed.Drag(Gl1_Jig)
                ' Identical keep-or-discard rule: nothing has been created in this branch before
                ' the drag, so an aborted transaction loses only the reference object.
                If identifikator = 1 Then
                    '-------------------------------------------------------------

                    Dim Gl1_Reg As RegAppTable = CType(Gl1_2d.GetObject(dBase.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    If Not Gl1_Reg.Has("VcadShema") Then
                        Gl1_Reg.UpgradeOpen()
                        Dim Gl1_RegApp As New RegAppTableRecord
                        Gl1_RegApp.Name = "VcadShema"
                        Gl1_Reg.Add(Gl1_RegApp)
                        Gl1_2d.AddNewlyCreatedDBObject(Gl1_RegApp, True)
                    End If
                    ' Set the extended data whether we created a new reg app or not
                    Dim Gl1_ResBuff As ResultBuffer
                    Dim Gl1_TvArray(0 To 10) As TypedValue
                    Gl1_TvArray.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    Gl1_TvArray.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    Gl1_TvArray.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    Gl1_TvArray.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 4)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 5)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 6)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 7)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 8)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 9)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 10)
                    Gl1_ResBuff = New ResultBuffer(Gl1_TvArray)
                    Gl1_Ref.XData = Gl1_ResBuff
                    '-----------------------------------------------------
                    Gl1_Ref.Position = New Point3d(Gl1_Ref.Position.X, Gl1_Ref.Position.Y, 0)
                    Gl1_Ref.SetDatabaseDefaults(dBase)
                    Gl1_Ref.Layer = IME_LEJERA

                    ' Appends to model space without touching its Origin, unlike the branch above.
                    Dim Gl1_Recblor As BlockTableRecord = CType(Gl1_2d.GetObject(Gl1_Tbl.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                    Gl1_Recblor.AppendEntity(Gl1_Ref)
                    Gl1_2d.AddNewlyCreatedDBObject(Gl1_Ref, True)

                    ' Commits the optional VcadShema registration and the new reference together.
                    Gl1_2d.Commit()
                    Gl1_Reg.Dispose()
                Else
                    ' Discards the unplaced reference, and the uncommitted transaction ends at End
                    ' Using.
                    Gl1_Ref.Dispose()
                End If
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Follows the same flow as F_KOMAD under the same block name rule, but a new definition gets a
    ''' fourth line at the right end.
    ''' </summary>
    Public Sub FF_KOMAD()
        Dim Dwg = Application.DocumentManager.MdiActiveDocument
        Dim dBase As Database = Dwg.Database
        Dim noviUmetak As New Point3d(0, 0, 0)

        Dim desni_kraj, zavaraM, lijevi_kraj As Point3d

        Using Gl1_2d As Transaction = dBase.TransactionManager.StartTransaction
            Dim Gl1_Tbl As BlockTable = CType(Gl1_2d.GetObject(dBase.BlockTableId, OpenMode.ForRead), BlockTable)

            ' Because the name lacks any part that tells the two commands apart, FF_KOMAD reuses a
            ' three-line definition if F_KOMAD created it first with the same NAREDBA and
            ' IME_LEJERA, and F_KOMAD likewise reuses a four-line one.
            If Not Gl1_Tbl.Has("Vcad" & NAREDBA & IME_LEJERA) Then
                Gl1_Tbl.UpgradeOpen()

                Dim Gl1_TblRecblor As New BlockTableRecord
                Gl1_TblRecblor.Name = "Vcad" & NAREDBA & IME_LEJERA
                Gl1_TblRecblor.Explodable = False

                Gl1_Tbl.Add(Gl1_TblRecblor)

                Gl1_2d.AddNewlyCreatedDBObject(Gl1_TblRecblor, True)

                Dim zavara As Point3d
                Dim zero As Point3d = noviUmetak
                zavara = PolarPoint(zero, KUT0, 0.3)
                desni_kraj = zavara
                zavaraM = PolarPoint(zero, KUT180, 0.3)
                lijevi_kraj = zavaraM

                ' potz1 and potz2 are offset 0.24 from lijevi_kraj, and potz3 and potz4 by the
                ' same distance from desni_kraj, along KUT90 and KUT270.
                Dim potz1, potz2, potz3, potz4 As Point3d
                potz1 = PolarPoint(lijevi_kraj, KUT90, 0.24)
                potz2 = PolarPoint(lijevi_kraj, KUT270, 0.24)
                potz3 = PolarPoint(desni_kraj, KUT90, 0.24)
                potz4 = PolarPoint(desni_kraj, KUT270, 0.24)

                Dim Gl1_Line As Line = New Line(lijevi_kraj, desni_kraj)
                Gl1_Line.SetDatabaseDefaults(dBase)
                Gl1_Line.Layer = IME_LEJERA
                Gl1_TblRecblor.AppendEntity(Gl1_Line)
                Gl1_2d.AddNewlyCreatedDBObject(Gl1_Line, True)

                Gl1_Line = New Line(lijevi_kraj, potz1)
                Gl1_Line.SetDatabaseDefaults(dBase)
                Gl1_Line.Layer = IME_LEJERA
                Gl1_TblRecblor.AppendEntity(Gl1_Line)
                Gl1_2d.AddNewlyCreatedDBObject(Gl1_Line, True)

                Gl1_Line = New Line(lijevi_kraj, potz2)
                Gl1_Line.SetDatabaseDefaults(dBase)
                Gl1_Line.Layer = IME_LEJERA
                Gl1_TblRecblor.AppendEntity(Gl1_Line)
                Gl1_2d.AddNewlyCreatedDBObject(Gl1_Line, True)

                ' The left end is drawn as two lines from lijevi_kraj, while the right end is one
                ' line directly between potz3 and potz4.
                Gl1_Line = New Line(potz3, potz4)
                Gl1_Line.SetDatabaseDefaults(dBase)
                Gl1_Line.Layer = IME_LEJERA
                Gl1_TblRecblor.AppendEntity(Gl1_Line)
                Gl1_2d.AddNewlyCreatedDBObject(Gl1_Line, True)

                Dim Gl1_ObjId As ObjectId
                Gl1_ObjId = Gl1_Tbl.Item(Gl1_TblRecblor.Name)

                Dim Gl1_Ref As BlockReference = New BlockReference(noviUmetak, Gl1_ObjId)
                identifikator = 0
                Gl1_Ref.Rotation = ROTACIJA_OBJEKTA
                ' Set the jig going!
                Dim Gl1_Jig As New Class_jig(Gl1_Ref)
                Dim Gl1_Ed As Editor = Dwg.Editor
                Gl1_Ed.Drag(Gl1_Jig)
                ' Same rule as in F_KOMAD: only identifikator equal to 1 after the drag leads to
                ' XData, the append and Commit.
                If identifikator = 1 Then
                    '-------------------------------------------------------------

                    Dim Gl1_Reg As RegAppTable = CType(Gl1_2d.GetObject(dBase.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    If Not Gl1_Reg.Has("VcadShema") Then
                        Gl1_Reg.UpgradeOpen()
                        Dim Gl1_RegApp As New RegAppTableRecord
                        Gl1_RegApp.Name = "VcadShema"
                        Gl1_Reg.Add(Gl1_RegApp)
                        Gl1_2d.AddNewlyCreatedDBObject(Gl1_RegApp, True)
                    End If
                    ' Set the extended data whether we created a new reg app or not
                    Dim Gl1_ResBuff As ResultBuffer
                    ' Same eleven-entry XData layout as F_KOMAD, so code reading VcadShema data
                    ' sees both commands' references the same way.
                    Dim Gl1_TvArray(0 To 10) As TypedValue
                    Gl1_TvArray.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    Gl1_TvArray.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    Gl1_TvArray.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    Gl1_TvArray.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 4)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 5)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 6)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 7)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 8)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 9)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 10)
                    Gl1_ResBuff = New ResultBuffer(Gl1_TvArray)
                    Gl1_Ref.XData = Gl1_ResBuff
                    '-----------------------------------------------------
                    Gl1_Ref.Position = New Point3d(Gl1_Ref.Position.X, Gl1_Ref.Position.Y, 0)
                    ' Defaults come before Layer for the same reason as the lines, and the
                    ' flattened Z from the line above is kept.
                    Gl1_Ref.SetDatabaseDefaults(dBase)
                    Gl1_Ref.Layer = IME_LEJERA

                    Dim Gl1_Recblor As BlockTableRecord = CType(Gl1_2d.GetObject(Gl1_Tbl.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                    ' As in F_KOMAD, only the new-definition branch resets model space's Origin.
                    Gl1_Recblor.Origin = noviUmetak
                    Gl1_Recblor.AppendEntity(Gl1_Ref)
                    Gl1_2d.AddNewlyCreatedDBObject(Gl1_Ref, True)

                    ' The new four-line definition and the reference are saved together by this
                    ' single commit.
                    Gl1_2d.Commit()
                    Gl1_Reg.Dispose()
                Else
                    ' On a cancelled placement the reference is disposed, and the definition
                    ' created earlier in this run is rolled back with the transaction.
                    Gl1_Ref.Dispose()
                End If
            Else
                ' Reuses the stored definition without redrawing any lines.
                Dim Gl1_Blok As String
                Gl1_Blok = "Vcad" & NAREDBA & IME_LEJERA
                Dim Gl1_ObjId As ObjectId
                Gl1_ObjId = Gl1_Tbl.Item(Gl1_Blok)

                Dim Gl1_Ref As BlockReference = New BlockReference(noviUmetak, Gl1_ObjId)
                identifikator = 0
                Gl1_Ref.Rotation = ROTACIJA_OBJEKTA
                ' Set the jig going!
                Dim Gl1_Jig As New Class_jig(Gl1_Ref)
                Dim Gl1_Ed As Editor = Dwg.Editor
                Gl1_Ed.Drag(Gl1_Jig)

                ' Reached after the drag with the definition unchanged, and the same
                ' keep-or-discard test applies.
                If identifikator = 1 Then
                    '-------------------------------------------------------------

                    Dim Gl1_Reg As RegAppTable = CType(Gl1_2d.GetObject(dBase.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    If Not Gl1_Reg.Has("VcadShema") Then
                        Gl1_Reg.UpgradeOpen()
                        Dim Gl1_RegApp As New RegAppTableRecord
                        Gl1_RegApp.Name = "VcadShema"
                        Gl1_Reg.Add(Gl1_RegApp)
                        Gl1_2d.AddNewlyCreatedDBObject(Gl1_RegApp, True)
                    End If
                    ' Set the extended data whether we created a new reg app or not
                    Dim Gl1_ResBuff As ResultBuffer
                    Dim Gl1_TvArray(0 To 10) As TypedValue
                    Gl1_TvArray.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    Gl1_TvArray.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    Gl1_TvArray.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    Gl1_TvArray.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 4)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 5)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 6)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 7)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 8)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 9)
                    Gl1_TvArray.SetValue(New TypedValue(1000, "0"), 10)
                    Gl1_ResBuff = New ResultBuffer(Gl1_TvArray)
                    Gl1_Ref.XData = Gl1_ResBuff
                    '-----------------------------------------------------
                    Gl1_Ref.Position = New Point3d(Gl1_Ref.Position.X, Gl1_Ref.Position.Y, 0)
                    Gl1_Ref.SetDatabaseDefaults(dBase)
                    Gl1_Ref.Layer = IME_LEJERA

                    Dim Gl1_Recblor As BlockTableRecord = CType(Gl1_2d.GetObject(Gl1_Tbl.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                    ' Appends without setting model space's Origin, matching F_KOMAD's reuse
                    ' branch.
                    Gl1_Recblor.AppendEntity(Gl1_Ref)
                    Gl1_2d.AddNewlyCreatedDBObject(Gl1_Ref, True)

                    ' Saves the reference and, if it was missing, the VcadShema application name.
                    Gl1_2d.Commit()
                    Gl1_Reg.Dispose()
                Else
                    ' The reference was never added to the database, so it is disposed here, and
                    ' End Using aborts the uncommitted transaction.
                    Gl1_Ref.Dispose()
                End If
            End If
        End Using

    End Sub
End Module
