' Draws a pipe symbol and labels pipe symbols in the active drawing, sharing data through extended
' entity data (XData) registered under the application name VcadShema. CIJEV builds or reuses a
' block definition named from NAREDBA and IME_LEJERA, lets the user drag a reference of it with
' Class_jig, and on acceptance writes eleven XData items and adds it to model space. ispis_teksta1
' reads those items back from a picked block reference and writes a DBText label, with an optional
' leader line, whose content depends on int_Ispis_Teksta. Module-level values such as IME_OBJEKTA,
' PROFIL_OBJEKTA, RADNI_TLAK, ROTACIJA_OBJEKTA and identifikator carry state between these
' routines and the jig, so they must be set before either routine runs.
Option Explicit On

Imports Teigha.Runtime
Imports Teigha.Geometry
Imports Teigha.DatabaseServices

Imports Bricscad.EditorInput
Imports Bricscad.Runtime
Imports Bricscad.ApplicationServices

Imports System

Partial Module FM_Module1

    ''' <summary>
    ''' Everything runs in one transaction; nothing reaches the drawing unless the user accepts the
    ''' drag, because only that path calls Commit, and leaving the Using block without it discards
    ''' the new block definition as well.
    ''' </summary>
    Public Sub CIJEV()
        Dim acDoc As Bricscad.ApplicationServices.Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = acDoc.Database

        Dim Ptc1 As New Teigha.Geometry.Point3d(0, 0, 0)
        Dim acLin As Line
        Dim tocka5 As New Teigha.Geometry.Point3d()
        Dim tocka6 As New Teigha.Geometry.Point3d()
        Dim tocka7 As New Teigha.Geometry.Point3d()

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

            ' The block definition is built only the first time a given name is used; later calls
            ' take the Else branch and place another reference to the stored geometry.
            If Not acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) Then

                acBlkTbl.UpgradeOpen()

                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = New BlockTableRecord()

                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' References to this block cannot be exploded, so the symbol and its XData stay on
                ' one entity.
                acBlkTblRec.Explodable = False

                acBlkTbl.Add(acBlkTblRec)
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                ' The arc centre and the line start lie on the same KUT180 ray at 0.5 and 0.35, so
                ' they are 0.5 - 0.35 = 0.15 apart, exactly the arc radius; the line therefore
                ' starts on the arc's circle and runs through the origin to 0.5 along KUT0.
                tocka5 = PolarPoint(Ptc1, KUT180, 0.5)
                Dim acCirc1 As Arc
                acCirc1 = New Arc(tocka5, 0.15, KUT270, KUT90)

                acCirc1.SetDatabaseDefaults(acCurDb)
                acBlkTblRec.AppendEntity(acCirc1)
                acTrans.AddNewlyCreatedDBObject(acCirc1, True)

                tocka6 = PolarPoint(Ptc1, KUT0, 0.5)
                tocka7 = PolarPoint(Ptc1, KUT180, 0.35)
                acLin = New Line(tocka7, tocka6)

                ' SetDatabaseDefaults assigns the current layer and other defaults, so the layer
                ' must be set after it or IME_LEJERA would be overwritten.
                acLin.SetDatabaseDefaults(acCurDb)
                acLin.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLin)
                acTrans.AddNewlyCreatedDBObject(acLin, True)

                Dim acObjIdBlk As ObjectId
                ' The block id is looked up by name after Add so the reference points at the
                ' record just stored in the table.
                acObjIdBlk = acBlkTbl.Item(acBlkTblRec.Name)

                Dim acBlkRef As BlockReference
                acBlkRef = New BlockReference(Ptc1, acObjIdBlk)

                ' identifikator is cleared before dragging so that a 1 left from an earlier call
                ' cannot count as acceptance; after Drag only a value of 1 keeps the reference.
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA

                Dim myJig As Class_jig
                myJig = New Class_jig(acBlkRef)
                Dim acDocEd As Editor
                acDocEd = acDoc.Editor
                ' Drag blocks until the user finishes or cancels; the reference is not yet in any
                ' block table record, so disposing it on rejection leaves nothing behind.
                acDocEd.Drag(myJig)

                If identifikator = 1 Then


                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    ' An XData application name must be registered in the RegAppTable before XData
                    ' using it can be attached, so it is added here when missing.
                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()

                        Dim acRegAppTblRec As RegAppTableRecord
                        acRegAppTblRec = New RegAppTableRecord

                        acRegAppTblRec.Name = "VcadShema"

                        acRegAppTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                    End If

                    ' Eleven items: index 0 is the 1001 application name, 1 to 3 hold IME_OBJEKTA,
                    ' PROFIL_OBJEKTA and RADNI_TLAK, and 4 to 10 hold the string "0";
                    ' ispis_teksta1 reads them back by position, so this order must not change.
                    Dim acRbFrom As TypedValue()
                    acRbFrom = New TypedValue(10) {}

                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1001, "VcadShema"), 0)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, IME_OBJEKTA), 1)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, PROFIL_OBJEKTA), 2)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, RADNI_TLAK), 3)

                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 4)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 5)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 6)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 7)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 8)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 9)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 10)

                    Dim acRb As ResultBuffer
                    acRb = New ResultBuffer(acRbFrom)
                    acBlkRef.XData = acRb

                    ' The Z coordinate is flattened to 0 so the placed symbol always lies in the
                    ' XY plane whatever point the drag produced.
                    acBlkRef.Position = New Teigha.Geometry.Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    ' As with the line above, defaults come first and the explicit layer
                    ' afterwards so IME_LEJERA is not replaced by the current layer.
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA

                    'Append the new block reference to the model space

                    Dim acBlkTblRec2 As BlockTableRecord
                    ' Model space is opened for write only after acceptance, so a cancelled drag
                    ' never touches it.
                    acBlkTblRec2 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acBlkTblRec2.Origin = Ptc1
                    acBlkTblRec2.AppendEntity(acBlkRef)

                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    'Save the changes and dispose of the transaction
                    acTrans.Commit()
                    acRegAppTbl.Dispose()
                    acTrans.Dispose()

                Else
                    ' A rejected reference was never added to the database, so it is disposed
                    ' directly.
                    acBlkRef.Dispose()
                End If

            Else
                ' The block already exists: this branch repeats the drag, XData and model-space
                ' steps above without rebuilding the geometry.
                Dim name As String
                name = "Vcad" & NAREDBA & IME_LEJERA
                Dim acObjIdBlk As ObjectId
                acObjIdBlk = acBlkTbl.Item(name)

                Dim acBlkRef As BlockReference
                acBlkRef = New BlockReference(Ptc1, acObjIdBlk)

                ' Same reset as in the first branch, for the same reason.
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA

                Dim myJig As Class_jig
                myJig = New Class_jig(acBlkRef)

                Dim acDocEd As Editor
                acDocEd = acDoc.Editor
                acDocEd.Drag(myJig)

                If identifikator = 1 Then

                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()

                        Dim acRegAppTblRec As RegAppTableRecord
                        acRegAppTblRec = New RegAppTableRecord

                        acRegAppTblRec.Name = "VcadShema"

                        acRegAppTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                    End If

                    Dim acRbFrom As TypedValue()
                    ' Must stay identical in layout to the array in the first branch, since the
                    ' reader relies on fixed positions.
                    acRbFrom = New TypedValue(10) {}

                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1001, "VcadShema"), 0)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, IME_OBJEKTA), 1)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, PROFIL_OBJEKTA), 2)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, RADNI_TLAK), 3)

                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 4)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 5)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 6)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 7)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 8)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 9)
                    acRbFrom.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 10)

                    Dim acRb As ResultBuffer
                    acRb = New ResultBuffer(acRbFrom)
                    acBlkRef.XData = acRb

                    acBlkRef.Position = New Teigha.Geometry.Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    acBlkRef.Layer = IME_LEJERA

                    Dim acBlkTblRec2 As BlockTableRecord
                    acBlkTblRec2 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acBlkTblRec2.AppendEntity(acBlkRef)
                    ' Only accepted references reach this point; the transaction then commits both
                    ' the reference and any newly registered application name.
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    acTrans.Commit()
                    acRegAppTbl.Dispose()
                    acTrans.Dispose()

                Else
                    acBlkRef.Dispose()
                End If
            End If
        End Using

        Exit Sub

    End Sub

    Public Sub ispis_teksta1()

        Dim acDoc As Bricscad.ApplicationServices.Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = acDoc.Database

        Dim acBlkTbl As BlockTable

        ' The leading line feed starts the prompt on a fresh command-line row.
        Dim PrEnt2 As New Bricscad.EditorInput.PromptEntityOptions("" & vbLf & "Oznacite objekat sheme:")
        Dim acDocEd As Editor = acDoc.Editor
        Dim result As Object
        Dim status11 As Bricscad.EditorInput.PromptStatus
        PrEnt2.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)

        ' Passing True allows exactly BlockReference and not derived classes; picks of other
        ' entities show the reject message and prompt again.
        PrEnt2.AddAllowedClass(GetType(Teigha.DatabaseServices.BlockReference), True)

        ' The result is held as Object, so status and objectid below are resolved late-bound at
        ' run time.
        result = acDocEd.GetEntity(PrEnt2)

        ' result choices
        status11 = result.status


        Select Case status11

            Case Bricscad.EditorInput.PromptStatus.OK
                ' Zapocni transaciju
                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

                    Dim acEnt As Entity
                    ' ObjectId.GetObject opens the entity inside the top transaction started just
                    ' above.
                    acEnt = result.objectid.getobject(OpenMode.ForRead)
                    Dim acblkpt As BlockReference
                    Dim acblkpt_Centar As New Teigha.Geometry.Point3d()


                    If TypeOf acEnt Is BlockReference Then
                        acblkpt = acEnt
                        acblkpt_Centar = acblkpt.Position

                        Dim regAppId_shema As Teigha.DatabaseServices.RegAppTable
                        regAppId_shema = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                        ' Registration is repeated here so the routine also works in drawings
                        ' where CIJEV never ran; it is committed only if a label is written.
                        If Not regAppId_shema.Has("VcadShema") Then

                            regAppId_shema.UpgradeOpen()

                            Dim regAppRecordId_shema As RegAppTableRecord
                            regAppRecordId_shema = New RegAppTableRecord()

                            regAppRecordId_shema.Name = "VcadShema"

                            regAppId_shema.Add(regAppRecordId_shema)
                            acTrans.AddNewlyCreatedDBObject(regAppRecordId_shema, True)

                        End If

                        Dim rb As ResultBuffer
                        rb = acEnt.GetXDataForApplication("VcadShema")

                        ' A block with no VcadShema XData is not a symbol this code placed; the
                        ' transaction is disposed uncommitted and nothing changes.
                        If rb Is Nothing = True Then
                            regAppId_shema.Dispose()
                            acTrans.Dispose()
                            Exit Sub
                        End If

                        Dim Shem_1 As String
                        Dim Shem_2 As String
                        Dim Shem_3 As String
                        Dim Shem_4 As String
                        Dim Shem_5 As String
                        Dim Shem_6 As String
                        Dim Shem_7 As String
                        Dim Shem_8 As String
                        Dim Shem_9 As String
                        Dim Shem_10 As String
                        Dim Shem_12 As String

                        Shem_1 = ""
                        Shem_2 = ""
                        Shem_3 = ""
                        Shem_4 = ""
                        Shem_5 = ""
                        Shem_6 = ""
                        Shem_7 = ""
                        Shem_8 = ""
                        Shem_9 = ""
                        Shem_10 = ""
                        Shem_12 = ""

                        Dim regAppId_shema_ As Teigha.DatabaseServices.RegAppTable
                        regAppId_shema_ = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                        Dim rb_ As ResultBuffer
                        rb_ = acblkpt.GetXDataForApplication("VcadShema")

                        Dim counter_shema As Integer

                        counter_shema = 0

                        ' Items are copied by position: Shem_1 gets the application name, Shem_2
                        ' to Shem_4 the object name, profile and pressure written by CIJEV, Shem_5
                        ' the first "0" slot, and index 10 lands in Shem_12; any items beyond
                        ' index 10 are ignored, and missing ones leave the empty default.
                        For Each Typed As Teigha.DatabaseServices.TypedValue In rb_
                            If counter_shema = 0 Then
                                Shem_1 = Typed.Value.ToString()
                            End If

                            If counter_shema = 1 Then
                                Shem_2 = Typed.Value.ToString()
                            End If
                            If counter_shema = 2 Then
                                Shem_3 = Typed.Value.ToString()
                            End If
                            If counter_shema = 3 Then
                                Shem_4 = Typed.Value.ToString()
                            End If
                            If counter_shema = 4 Then
                                Shem_5 = Typed.Value.ToString()
                            End If
                            If counter_shema = 5 Then
                                Shem_6 = Typed.Value.ToString()
                            End If
                            If counter_shema = 6 Then
                                Shem_7 = Typed.Value.ToString()
                            End If
                            If counter_shema = 7 Then
                                Shem_8 = Typed.Value.ToString()
                            End If
                            If counter_shema = 8 Then
                                Shem_9 = Typed.Value.ToString()
                            End If
                            If counter_shema = 9 Then
                                Shem_10 = Typed.Value.ToString()
                            End If

                            If counter_shema = 10 Then
                                Shem_12 = Typed.Value.ToString()
                            End If

                            counter_shema = counter_shema + 1

                        Next

                        ' The first item must be the application name itself; otherwise the layout
                        ' is not the expected one and the routine stops without writing.
                        If Shem_1 <> "VcadShema" Then
                            regAppId_shema_.Dispose()
                            acTrans.Dispose()
                            Exit Sub
                        End If

                        ' Ispis textova -  sva 3 prvo dobavi pocetnu tocku  ----------------------------
                        Dim point As Bricscad.EditorInput.PromptPointOptions
                        point = New Bricscad.EditorInput.PromptPointOptions("")
                        point.Message = vbLf & "Oznacite tocku ispisa teksta: "
                        ' Unless the fifth item is "NOVI", the point prompt draws a rubber-band
                        ' line from the block insertion point to the cursor.
                        If Shem_5 <> "NOVI" Then
                            point.UseBasePoint = True
                            point.BasePoint = acblkpt_Centar
                        End If

                        Dim res As Bricscad.EditorInput.PromptPointResult = acDoc.Editor.GetPoint(point)

                        ' The picked point is flattened to Z = 0 before use; the text and leader
                        ' are placed in the XY plane.
                        Dim tocka As Point3d = res.Value

                        Dim textna_tocka As Point3d = New Teigha.Geometry.Point3d(tocka.X, tocka.Y, 0)
                        ' Cancelling leaves the Using block without Commit, so the registration
                        ' done above is discarded as well.
                        If res.Status = Bricscad.EditorInput.PromptStatus.Cancel Then Exit Sub

                        Dim acBlkTblRec2 As BlockTableRecord
                        acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
                        acBlkTblRec2 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                        ' Crta pocetnu liniju------------------------------------------------
                        If Shem_5 <> "NOVI" Then
                            Dim acLin As Line
                            acLin = New Line(acblkpt_Centar, textna_tocka)
                            acLin.Visible = True
                            acLin.SetDatabaseDefaults(acCurDb)
                            acBlkTblRec2.AppendEntity(acLin)
                            acTrans.AddNewlyCreatedDBObject(acLin, True)
                        End If

                        ' 1 korak - orjentacija teksta prema mjestu

                        Dim ugao As Double
                        ugao = 0

                        If Shem_5 <> "NOVI" Then
                            Dim prva_tocka As Point2d
                            Dim druga_tocka As Point2d

                            prva_tocka = New Point2d(textna_tocka.X, textna_tocka.Y)
                            druga_tocka = New Point2d(acblkpt_Centar.X, acblkpt_Centar.Y)
                            ' ugao is the direction from the block to the picked point, measured
                            ' from the X axis; for "NOVI" items it stays 0, which gives
                            ' left-aligned text with no rotation.
                            ugao = druga_tocka.GetVectorTo(prva_tocka).Angle
                        End If

                        Dim orjentacija As String
                        Dim ugao_stvarni As Double
                        Dim string_prikaz As String

                        orjentacija = "lijeva"
                        ugao_stvarni = ugao
                        string_prikaz = Shem_2

                        ' The four ranges split the directions by comparison with the KUT values:
                        ' in the middle two, the text is right-aligned and rotated by an extra
                        ' KUT180; in the outer two, it is left-aligned at ugao. A direction
                        ' outside every range keeps the defaults set above.
                        If ugao >= KUT0 And ugao <= KUT90 Then
                            orjentacija = "lijeva"
                            ugao_stvarni = ugao
                        End If
                        If ugao > KUT90 And ugao <= KUT180 Then
                            orjentacija = "desna"
                            ugao_stvarni = ugao + KUT180
                        End If
                        If ugao > KUT180 And ugao <= KUT270 Then
                            orjentacija = "desna"
                            ugao_stvarni = ugao + KUT180
                        End If
                        If ugao > KUT270 And ugao < KUT270 + KUT90 Then
                            orjentacija = "lijeva"
                            ugao_stvarni = ugao
                        End If

                        ' Label content by int_Ispis_Teksta, e.g. with name P1, profile DN50 and
                        ' pressure 6: 0 gives "P1", 1 gives "P1 DN50", 2 gives "P1, 6 bara", 3
                        ' gives "P1 DN50, 6 bara"; any other value keeps the name alone.
                        If int_Ispis_Teksta = 0 Then
                            string_prikaz = Shem_2
                        End If
                        If int_Ispis_Teksta = 1 Then
                            string_prikaz = Shem_2 & " " & Shem_3
                        End If
                        If int_Ispis_Teksta = 2 Then
                            string_prikaz = Shem_2 & ", " & Shem_4 & " bara"
                        End If
                        If int_Ispis_Teksta = 3 Then
                            string_prikaz = Shem_2 & " " & Shem_3 & ", " & Shem_4 & " bara"
                        End If

                        ' 2 korak - ispis teksta
                        Dim dbr As New Teigha.DatabaseServices.DBText

                        dbr.SetDatabaseDefaults(acCurDb)

                        ' Left alignment makes the text start at the picked point, right alignment
                        ' makes it end there, so in both cases it extends away from the leader.
                        If orjentacija = "lijeva" Then
                            dbr.HorizontalMode = TextHorizontalMode.TextLeft
                            dbr.VerticalMode = TextVerticalMode.TextVerticalMid
                        Else
                            dbr.HorizontalMode = TextHorizontalMode.TextRight
                            dbr.VerticalMode = TextVerticalMode.TextVerticalMid
                        End If

                        ' With a justification other than left-baseline, the text is placed by
                        ' AlignmentPoint rather than Position.
                        dbr.AlignmentPoint = textna_tocka
                        dbr.Rotation = ugao_stvarni
                        ' Height scales with dbl_Vel_Ispis_Teksta; for example, a value of 2 gives
                        ' 0.18 * 2 = 0.36 drawing units.
                        dbr.Height = 0.18 * dbl_Vel_Ispis_Teksta

                        dbr.WidthFactor = 0.8

                        dbr.TextString = string_prikaz
                        acBlkTblRec2.AppendEntity(dbr)
                        acTrans.AddNewlyCreatedDBObject(dbr, True)

                        ' This single commit writes the leader, the label and any new application
                        ' registration together.
                        acTrans.Commit()
                        acTrans.Dispose()

                    End If

                End Using

            ' A cancelled or failed pick just returns; other statuses fall out of the Select and
            ' end the routine too.
            Case Bricscad.EditorInput.PromptStatus.Cancel
                Exit Sub
            Case Bricscad.EditorInput.PromptStatus.Error
                Exit Sub


        End Select
        Exit Sub
    End Sub


End Module
