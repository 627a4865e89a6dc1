' Two commands that each draw a small symbol as a named, non-explodable block, let the user drag
' it into place and, if the placement is accepted, store it in model space with attached VcadShema
' extended data. Both follow one flow inside a single transaction. They build the block definition
' only when no block named "Vcad" & NAREDBA & IME_LEJERA exists, and otherwise reuse the existing
' one. They then create a reference at the origin rotated by ROTACIJA_OBJEKTA, run Class_jig
' through Editor.Drag, and test the module-level identifikator. Order matters: identifikator is
' reset to 0 before dragging, the VcadShema application is registered before XData naming it is
' attached, and Commit runs only on the accepted path, so a rejected placement leaves the database
' unchanged.
Imports Teigha.Runtime
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices


Partial Module FM_Module1



    ''' <summary>
    ''' Draws two arms leaving p1 toward KUT45 and KUT180, each 0.3 long, with a cross tick at each
    ''' outer end and an arc of radius 0.1 whose centre is 0.1082 from p1. The straight arms begin
    ''' 0.0414 from p1 rather than at p1.
    ''' </summary>
    Public Sub FFK_45_KOMAD()

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        ' p1 (0,0,0) is the base of every point in the block and the reference's position before
        ' dragging. On the new-block path it is also the value given to model space's Origin.
        Dim p1 As Point3d = New Point3d(0, 0, 0)


        ' Scratch points; OldPnt5 and OldPnt6 are reassigned for each tick, so each line must be
        ' built before the next pair overwrites them.
        Dim oldPnt0, OldPnt1, OldPnt2, OldPnt3, OldPnt4, OldPnt5, OldPnt6 As Point3d

        ' Ovisno o dijalogu, start pozivne naredbe je tjeme ffk 

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction

            Dim acBlkTbl As BlockTable
            ' Opened for read and upgraded to write only on the path that adds a definition; read
            ' access is enough for the name lookups on the other path.
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

            ' AKO ne postoji blok onda ga kreiraj 

            If Not acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) Then


                Dim acBlkTblRec As BlockTableRecord

                ' The Add call below requires the block table to be open for write.
                acBlkTbl.UpgradeOpen()

                ' Definiraj ime bloka 

                acBlkTblRec = New BlockTableRecord()

                ' Set the block name, and insertion point of the nested table record 

                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA


                ' Set properties of the nested block 

                acBlkTblRec.Explodable = False

                ' Add the new nested block to the block table 

                acBlkTbl.Add(acBlkTblRec)

                ' Crtanje objekata u bloku 

                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)


                ' Definirane tocke temeljnog sklopa u bloku 

                OldPnt0 = PolarPoint(p1, KUT112, 0.1082)

                ' CRTANJE OBJEKATA U BLOKU 


                ' DEFINIRANJE KRUZNOG LUKA 

                Dim acArc As Arc

                ' The Arc constructor takes centre, radius, start angle and end angle: here the
                ' centre OldPnt0 lies 0.1082 from p1 toward KUT112, and the arc runs from KUT270
                ' to KUT315.
                acArc = New Arc(OldPnt0, 0.1, KUT270, KUT315)
                ' SetDatabaseDefaults assigns the current layer among other properties, so the
                ' Layer assignment must come after it or IME_LEJERA would be overwritten.
                acArc.SetDatabaseDefaults(acCurDb)
                acArc.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acArc)
                ' Registering each new entity with the transaction means an uncommitted exit
                ' discards it together with the block definition.
                acTrans.AddNewlyCreatedDBObject(acArc, True)


                ' CRTANJE LIJEVE STRANE 

                OldPnt1 = PolarPoint(p1, KUT45, 0.3)
                ' Both arms use the same length 0.3, so the outer ends OldPnt1 and OldPnt2 are
                ' equally far from p1.
                OldPnt2 = PolarPoint(p1, KUT180, 0.3)

                ' Inner ends of the main lines, taken 0.0414 from p1 on the same two angles. With
                ' the outer ends at 0.3, each main line covers 0.3 - 0.0414 = 0.2586 of its arm.
                OldPnt3 = PolarPoint(p1, KUT45, 0.0414)
                OldPnt4 = PolarPoint(p1, KUT180, 0.0414)

                Dim acLine As Line


                ' Vodoravna crta lijeve strane 


                OldPnt5 = PolarPoint(OldPnt2, KUT270, (24) / 100)
                ' Tick at the KUT180 arm's end: points (24)/100 = 0.24 from OldPnt2 toward KUT270
                ' and toward KUT90 are joined into one line.
                OldPnt6 = PolarPoint(OldPnt2, KUT90, (24) / 100)

                acLine = New Line(OldPnt5, OldPnt6)
                acLine.SetDatabaseDefaults(acCurDb)

                acLine.Layer = IME_LEJERA

                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)


                ' CRTANJE DESNE STRANE 

                ' CRTA MANJEG KUTA 

                OldPnt5 = PolarPoint(OldPnt1, KUT45 + KUT90, (24) / 100)
                ' Tick at the KUT45 arm's end. The offsets are taken at KUT90 on either side of
                ' the arm's own angle, so the tick follows the arm if KUT45 changes.
                OldPnt6 = PolarPoint(OldPnt1, KUT45 - KUT90, (24) / 100)


                acLine = New Line(OldPnt5, OldPnt6)
                acLine.SetDatabaseDefaults(acCurDb)

                acLine.Layer = IME_LEJERA

                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)


                ' GLAVNE VODORAVNE CRTE 

                acLine = New Line(OldPnt3, OldPnt1)
                ' Main line of the KUT45 arm, from its inner point to its outer end.
                acLine.SetDatabaseDefaults(acCurDb)

                acLine.Layer = IME_LEJERA

                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                ' Main line of the KUT180 arm, written outer end first; the direction of a Line
                ' does not change its shape.
                acLine = New Line(OldPnt2, OldPnt4)
                acLine.SetDatabaseDefaults(acCurDb)

                acLine.Layer = IME_LEJERA

                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                ' Postavljanje definiranog bloka u crtez 

                ' Get the block table record id 

                Dim bTrId As ObjectId
                ' Looks the record's id up by name in the table it was just added to.
                bTrId = acBlkTbl(acBlkTblRec.Name)


                ' pRINT Insert point of blockreference is at center of block 

                Dim acBlkRef As BlockReference

                ' The reference starts at p1; the drag supplies its final position.
                acBlkRef = New BlockReference(p1, bTrId)


                ' SAMO AKO JE IT 1 CRTA SE LIJEVI OBJEKT 
                identifikator = 0
                ' identifikator was just reset to 0, so the test after Drag cannot see a 1 left
                ' over from an earlier insertion. The rotation is set before the jig is built, so
                ' the jig works on an already rotated reference.
                acBlkRef.Rotation = ROTACIJA_OBJEKTA

                ' Pisanje kodova 

                Dim Jig As Class_jig
                Jig = New Class_jig(acBlkRef)


                ' POZIV DRAG NAREDBE 
                Dim acDocEditor As Editor = acDoc.Editor
                ' Drag returns once the jig interaction ends. Its return value is not examined;
                ' acceptance is read from identifikator instead.
                acDocEditor.Drag(Jig)


                ' Only the value 1 keeps the reference. Any other value takes the Else path, which
                ' disposes it and leaves the transaction uncommitted.
                If identifikator = 1 Then

                    ' Pišemo VcadShema podatke iz aplikacije u cad. 
                    Dim acRegAppTbl As RegAppTable

                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    Dim acRegAppTblRec As RegAppTableRecord

                    ' XData can only be attached under an application name already in the
                    ' RegAppTable, so VcadShema is registered here, in the same transaction, the
                    ' first time it is needed.
                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()

                        acRegAppTblRec = New RegAppTableRecord()

                        acRegAppTblRec.Name = "VcadShema"

                        acRegAppTbl.Add(acRegAppTblRec)

                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                    End If

                    ' Prihvati prozivac i XData 

                    Dim acXDataForReg(10) As TypedValue

                    ' acXDataForReg(10) holds 11 entries, indexes 0 to 10. The application name
                    ' comes first, then three object values and seven "0" strings, all as ASCII
                    ' strings.
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "VcadShema"), 0)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), IME_OBJEKTA), 1)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), PROFIL_OBJEKTA), 2)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), RADNI_TLAK), 3)

                    ' Indexes 4 to 10 are fixed "0" strings, so the XData always has 11 entries
                    ' whatever the object values are.
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 4)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 5)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 6)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 7)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 8)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 9)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 10)

                    Dim acXDataRb As ResultBuffer

                    ' The buffer keeps the array's index order, so entry 1 is always IME_OBJEKTA
                    ' and entry 3 RADNI_TLAK.
                    acXDataRb = New ResultBuffer(acXDataForReg)

                    acBlkRef.XData = acXDataRb


                    ' Keeps the X and Y reached by the drag but forces Z to 0, so the insertion
                    ' point always lies in the XY plane.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)

                    ' As with the block's entities, defaults go first so the following Layer line
                    ' is not overwritten.
                    acBlkRef.SetDatabaseDefaults(acCurDb)

                    acBlkRef.Layer = IME_LEJERA

                    Dim acBlkTblRecL As BlockTableRecord

                    ' Model space is opened for write because the reference is appended to it.
                    acBlkTblRecL = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    ' ORIGIN TOCKA NOVOG BLOKA 

                    acBlkTblRecL.Origin = p1

                    ' On this path only, model space's Origin was just set to p1; the
                    ' existing-block path appends without touching it.
                    acBlkTblRecL.AppendEntity(acBlkRef)

                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' One Commit makes the new definition, its entities, the registered
                    ' application and the reference permanent together.
                    acTrans.Commit()

                    acRegAppTbl.Dispose()

                    acTrans.Dispose()

                Else

                    ' Nothing is committed on this path, so the transaction is rolled back when
                    ' the Using block ends. That also discards the block definition created above,
                    ' and the next call builds it again.
                    acBlkRef.Dispose()

                End If

            Else

                ' AKO POSTOJI ONDA SAMO UMETANJE U CRTEZ, BEZ VRACANJA NA POLOZAJ 0,0 

                Dim Ime_bloka As String = "Vcad" & NAREDBA & IME_LEJERA

                Dim bTrId As ObjectId
                ' The existing definition is reused as it stands, with no geometry redrawn.
                ' Changes to the drawing code above therefore affect only drawings that do not yet
                ' contain a block of this name.
                bTrId = acBlkTbl(Ime_bloka)


                ' pRINT Insert point of blockreference is at center of block 

                Dim acBlkRef As BlockReference

                ' Same placement flow as the new-block path, starting from p1.
                acBlkRef = New BlockReference(p1, bTrId)


                ' SAMO AKO JE IT 1 CRTA SE LIJEVI OBJEKT 
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA

                ' Pisanje kodova 

                Dim Jig As Class_jig
                Jig = New Class_jig(acBlkRef)


                ' POZIV DRAG NAREDBE 
                Dim acDocEditor As Editor = acDoc.Editor
                acDocEditor.Drag(Jig)

                ' Same acceptance test. On this path a rejection discards only the reference,
                ' because nothing else was created.
                If identifikator = 1 Then

                    ' Pišemo VcadShema podatke iz aplikacije u cad. 
                    Dim acRegAppTbl As RegAppTable

                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    Dim acRegAppTblRec As RegAppTableRecord

                    ' Registration as on the other path; the XData below needs the application
                    ' name to exist.
                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()

                        acRegAppTblRec = New RegAppTableRecord()

                        acRegAppTblRec.Name = "VcadShema"

                        acRegAppTbl.Add(acRegAppTblRec)

                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                    End If

                    ' Prihvati prozivac i XData 

                    Dim acXDataForReg(10) As TypedValue

                    ' Same 11-entry layout as the new-block path, so both paths produce identical
                    ' XData.
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "VcadShema"), 0)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), IME_OBJEKTA), 1)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), PROFIL_OBJEKTA), 2)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), RADNI_TLAK), 3)

                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 4)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 5)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 6)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 7)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 8)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 9)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 10)

                    Dim acXDataRb As ResultBuffer

                    acXDataRb = New ResultBuffer(acXDataForReg)

                    acBlkRef.XData = acXDataRb

                    ' Z is forced to 0 here as well.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)

                    acBlkRef.SetDatabaseDefaults(acCurDb)

                    acBlkRef.Layer = IME_LEJERA

                    Dim acBlkTblRec As BlockTableRecord

                    ' Unlike the new-block path, model space's Origin is not set before appending.
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    acBlkTblRec.AppendEntity(acBlkRef)

                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Commits the reference and any newly registered application together.
                    acTrans.Commit()

                    acRegAppTbl.Dispose()

                    acTrans.Dispose()

                Else

                    ' The reference never entered the database, so it is disposed directly.
                    acBlkRef.Dispose()

                End If

            End If

        End Using


    End Sub


    ''' <summary>
    ''' Draws one arm toward KUT11 and one toward KUT180, both 0.3 long from p1, each with a
    ''' 0.24-per-side cross tick at its outer end. Unlike FFK_45_KOMAD, it has no arc and both main
    ''' lines meet at p1. Because the block name is built only from NAREDBA and IME_LEJERA,
    ''' whichever sub first creates a definition under a given name fixes its geometry, and the
    ''' other reuses it if those values match.
    ''' </summary>
    Public Sub FFK_11_KOMAD()

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim p1 As Point3d = New Point3d(0, 0, 0)


        ' OldPnt3 and OldPnt4 are reused for both ticks, so each tick line is built before the
        ' pair is reassigned.
        Dim oldPnt0, OldPnt1, OldPnt2, OldPnt3, OldPnt4 As Point3d

        ' Ovisno o dijalogu, start pozivne naredbe je tjeme ffk 

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction

            Dim acBlkTbl As BlockTable
            ' Opened for read; upgraded only when a definition must be added.
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

            ' AKO ne postoji blok onda ga kreiraj 

            If Not acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) Then


                Dim acBlkTblRec As BlockTableRecord

                acBlkTbl.UpgradeOpen()

                ' Definiraj ime bloka 

                acBlkTblRec = New BlockTableRecord()

                ' Set the block name, and insertion point of the nested table record 

                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA


                ' Set properties of the nested block 

                acBlkTblRec.Explodable = False

                ' Add the new nested block to the block table 

                acBlkTbl.Add(acBlkTblRec)

                ' Crtanje objekata u bloku 

                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)


                ' Definirane tocke temeljnog sklopa u bloku 

                OldPnt1 = PolarPoint(p1, KUT11, (30) / 100)
                ' Outer ends of both arms, each (30)/100 = 0.3 from p1.
                OldPnt2 = PolarPoint(p1, KUT180, (30) / 100)

                OldPnt3 = PolarPoint(OldPnt2, KUT270, (24) / 100)
                ' First tick at OldPnt2: 0.24 toward KUT270 and 0.24 toward KUT90.
                OldPnt4 = PolarPoint(OldPnt2, KUT90, (24) / 100)

                ' VODORAVNA CRTA LIJEVE STRANE 

                Dim acLine As Line

                acLine = New Line(OldPnt3, OldPnt4)
                acLine.SetDatabaseDefaults(acCurDb)

                acLine.Layer = IME_LEJERA

                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                ' CRTANJE DESNE STRANE 

                ' CRTA MANJEG KUTA 

                OldPnt3 = PolarPoint(OldPnt1, KUT11 + KUT90, (24) / 100)
                ' Tick at the KUT11 arm's end, offset KUT90 either side of that arm's angle so it
                ' follows the arm.
                OldPnt4 = PolarPoint(OldPnt1, KUT11 - KUT90, (24) / 100)


                acLine = New Line(OldPnt3, OldPnt4)
                acLine.SetDatabaseDefaults(acCurDb)

                acLine.Layer = IME_LEJERA

                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)


                ' GLAVNE VODORAVNE CRTE 

                acLine = New Line(p1, OldPnt1)
                acLine.SetDatabaseDefaults(acCurDb)

                acLine.Layer = IME_LEJERA

                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                ' Together with the previous line, this forms a continuous path from OldPnt2
                ' through p1 to OldPnt1.
                acLine = New Line(OldPnt2, p1)
                acLine.SetDatabaseDefaults(acCurDb)

                acLine.Layer = IME_LEJERA

                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                ' Postavljanje definiranog bloka u crtez 

                ' Get the block table record id 

                Dim bTrId As ObjectId

                ' Fetches the id of the definition just added.
                bTrId = acBlkTbl(acBlkTblRec.Name)


                ' pRINT Insert point of blockreference is at center of block 

                Dim acBlkRef As BlockReference

                acBlkRef = New BlockReference(p1, bTrId)


                ' SAMO AKO JE IT 1 CRTA SE LIJEVI OBJEKT 
                identifikator = 0
                ' Reset before the drag, so only a 1 set during this drag makes the reference
                ' persist.
                acBlkRef.Rotation = ROTACIJA_OBJEKTA

                ' Pisanje kodova 

                Dim Jig As Class_jig
                Jig = New Class_jig(acBlkRef)

                ' POZIV DRAG NAREDBE 
                Dim acDocEditor As Editor = acDoc.Editor
                ' Acceptance is read from identifikator afterwards, not from Drag's return value.
                acDocEditor.Drag(Jig)

                If identifikator = 1 Then

                    ' Pišemo VcadShema podatke iz aplikacije u cad. 
                    Dim acRegAppTbl As RegAppTable

                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    Dim acRegAppTblRec As RegAppTableRecord

                    ' VcadShema must be registered before XData naming it can be attached.
                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()

                        acRegAppTblRec = New RegAppTableRecord()

                        acRegAppTblRec.Name = "VcadShema"

                        acRegAppTbl.Add(acRegAppTblRec)

                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                    End If

                    ' Prihvati prozivac i XData 

                    Dim acXDataForReg(10) As TypedValue

                    ' Same 11-entry layout: application name, three object values, seven "0"
                    ' strings.
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "VcadShema"), 0)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), IME_OBJEKTA), 1)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), PROFIL_OBJEKTA), 2)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), RADNI_TLAK), 3)

                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 4)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 5)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 6)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 7)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 8)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 9)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 10)

                    Dim acXDataRb As ResultBuffer

                    acXDataRb = New ResultBuffer(acXDataForReg)

                    acBlkRef.XData = acXDataRb


                    ' Keeps the dragged X and Y and forces Z to 0.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)

                    acBlkRef.SetDatabaseDefaults(acCurDb)

                    acBlkRef.Layer = IME_LEJERA

                    Dim acBlkTblRecL As BlockTableRecord

                    ' Model space is opened for write; on this path its Origin is set to p1 before
                    ' the append.
                    acBlkTblRecL = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    ' ORIGIN TOCKA NOVOG BLOKA 

                    acBlkTblRecL.Origin = p1

                    acBlkTblRecL.AppendEntity(acBlkRef)

                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Commits the definition, its lines, the application and the reference at
                    ' once.
                    acTrans.Commit()

                    acRegAppTbl.Dispose()

                    acTrans.Dispose()

                Else
                    ' No commit follows, so the rollback also removes the block definition created
                    ' on this path.
                    acBlkRef.Dispose()
                End If

            Else

                ' AKO POSTOJI ONDA SAMO UMETANJE U CRTEZ, BEZ VRACANJA NA POLOZAJ 0,0 

                Dim Ime_bloka As String = "Vcad" & NAREDBA & IME_LEJERA

                Dim bTrId As ObjectId
                ' The existing definition is reused without redrawing its lines.
                bTrId = acBlkTbl(Ime_bloka)


                ' pRINT Insert point of blockreference is at center of block 

                Dim acBlkRef As BlockReference

                acBlkRef = New BlockReference(p1, bTrId)


                ' SAMO AKO JE IT 1 CRTA SE LIJEVI OBJEKT 
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA

                ' Pisanje kodova 

                Dim Jig As Class_jig
                Jig = New Class_jig(acBlkRef)


                ' POZIV DRAG NAREDBE 
                Dim acDocEditor As Editor = acDoc.Editor
                ' Same drag and acceptance flow as above.
                acDocEditor.Drag(Jig)

                If identifikator = 1 Then

                    ' Pišemo VcadShema podatke iz aplikacije u cad. 
                    Dim acRegAppTbl As RegAppTable

                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    Dim acRegAppTblRec As RegAppTableRecord

                    ' Registration happens only the first time VcadShema is needed in this
                    ' drawing.
                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()

                        acRegAppTblRec = New RegAppTableRecord()

                        acRegAppTblRec.Name = "VcadShema"

                        acRegAppTbl.Add(acRegAppTblRec)

                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                    End If

                    ' Prihvati prozivac i XData 

                    Dim acXDataForReg(10) As TypedValue

                    ' Identical XData to every other path, keeping stored values uniform.
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "VcadShema"), 0)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), IME_OBJEKTA), 1)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), PROFIL_OBJEKTA), 2)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), RADNI_TLAK), 3)

                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 4)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 5)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 6)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 7)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 8)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 9)
                    acXDataForReg.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "0"), 10)

                    Dim acXDataRb As ResultBuffer

                    acXDataRb = New ResultBuffer(acXDataForReg)

                    acBlkRef.XData = acXDataRb

                    ' Z is forced to 0 here as well.
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)

                    acBlkRef.SetDatabaseDefaults(acCurDb)

                    acBlkRef.Layer = IME_LEJERA

                    Dim acBlkTblRec As BlockTableRecord

                    ' Model space's Origin is left unchanged on this path.
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    acBlkTblRec.AppendEntity(acBlkRef)

                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Commits the reference and any newly registered application.
                    acTrans.Commit()

                    acRegAppTbl.Dispose()

                    acTrans.Dispose()

                Else
                    ' A rejection here discards only the reference.
                    acBlkRef.Dispose()
                End If

            End If

        End Using


    End Sub


End Module
