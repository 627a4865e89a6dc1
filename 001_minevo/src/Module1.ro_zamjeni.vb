' Inserts a block reference for a round or rectangular outline into model space of the active
' drawing and tags it with extended data. The block definition is named from parameters 11, 12 and
' 18. It is built only when the drawing lacks a definition of that name; otherwise the existing
' one is reused. Outline sizes come from parameter 11 (diameter or width) and parameter 12
' (height), divided by 100 and multiplied by a scale chosen by parameter 18. Each inserted
' reference gets two XData groups: thirty-one strings under the application named by parameter 0,
' and one group named by ponovo_timedate that holds ponovo_timedate. All work runs in one
' transaction, committed at the end of whichever branch runs.
Imports Bricscad.ApplicationServices
Imports Bricscad.Runtime
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha.Colors
Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Module Module1


    ''' <summary>
    ''' tocka and rotacija only place the reference, and the block geometry is always drawn around
    ''' the origin. Parameter 11, and parameter 12 for rectangles, go through CDec, so they must
    ''' hold decimal text in the current culture. ponovo_timedate is also registered as an
    ''' application name, so it must be a valid symbol table name.
    ''' </summary>
    Public Sub ro_zamjeni(ByVal tocka As Point3d, ByVal rotacija As Double, ByVal ponovo_timedate As String, ByVal G_PODATAK_0 As String, ByVal G_PODATAK_1 As String, ByVal G_PODATAK_2 As String, ByVal G_PODATAK_3 As String, ByVal G_PODATAK_4 As String, ByVal G_PODATAK_5 As String, ByVal G_PODATAK_6 As String, ByVal G_PODATAK_7 As String, ByVal G_PODATAK_8 As String, ByVal G_PODATAK_9 As String, ByVal G_PODATAK_10 As String, ByVal G_PODATAK_11 As String, ByVal G_PODATAK_12 As String, ByVal G_PODATAK_13 As String, ByVal G_PODATAK_14 As String, ByVal G_PODATAK_15 As String, ByVal G_PODATAK_16 As String, ByVal G_PODATAK_17 As String, ByVal G_PODATAK_18 As String, ByVal G_PODATAK_19 As String, ByVal G_PODATAK_20 As String, ByVal G_PODATAK_21 As String, ByVal G_PODATAK_22 As String, ByVal G_PODATAK_23 As String, ByVal G_PODATAK_24 As String, ByVal G_PODATAK_25 As String, ByVal G_PODATAK_26 As String, ByVal G_PODATAK_27 As String, ByVal G_PODATAK_28 As String, ByVal G_PODATAK_29 As String, ByVal G_PODATAK_30 As String)

        ' These helpers run before the transaction starts. Entities below are put on ESS_RO and
        ' LEJER_GL_OBJEKTA by name.
        provjera_GL_lejera()
        kreiraj_lejer("ESS_RO")
        provjera_SP_lejera("ESS_RO")

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        ' The origin is the block base point and the centre of every shape in the definition.
        Dim cord1 As New Point3d(0, 0, 0)
        ' "m" gives a scale of 1 and anything else gives 100. With parameter 11 = "40", the
        ' outline width is 40 / 100 * 1 = 0.4 in the first case and 40 / 100 * 100 = 40 in the
        ' second.
        Dim sfaktor As Integer
        If G_PODATAK_18 = "m" Then
            sfaktor = 1
        Else
            sfaktor = 100
        End If

        ' "#" marks a missing second dimension. Clearing it drops the dimension from the block
        ' name, so a size of 40 with unit "m" gives the name ESSOro_40xm.
        If G_PODATAK_12 = "#" Then G_PODATAK_12 = ""
        Using tr As Transaction = db.TransactionManager.StartTransaction()

            Dim acBlkTbl As BlockTable

            acBlkTbl = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            ' The name uses only parameters 11, 12 and 18, not the shape flag in parameter 17. A
            ' round and a rectangular outline with the same values therefore share one name, and
            ' the first definition created is the one reused later.
            If Not acBlkTbl.Has("ESSOro_" + G_PODATAK_11 + "x" + G_PODATAK_12 + G_PODATAK_18) Then
                '############### kreiranje novog BLOKA ########################
                acBlkTbl.UpgradeOpen()
                Dim acBlkTblRec As New BlockTableRecord

                acBlkTblRec.Name = "ESSOro_" + G_PODATAK_11 + "x" + G_PODATAK_12 + G_PODATAK_18

                acBlkTblRec.Explodable = True

                ' The record is added to the table and registered with the transaction before any
                ' entity is appended, so every entity goes into a database-resident definition.
                acBlkTbl.Add(acBlkTblRec)
                tr.AddNewlyCreatedDBObject(acBlkTblRec, True)

                If G_PODATAK_17 = "OKRUGLO" Then
                    Dim acCirOne As New Circle

                    acCirOne.SetDatabaseDefaults(db)
                    acCirOne.Center = cord1
                    ' The radius is half the scaled size. For example, 40 at scale 100 gives 40 /
                    ' 100 * 100 / 2 = 20.
                    acCirOne.Radius = (CDec(G_PODATAK_11) / 100) * sfaktor / 2
                    acCirOne.Layer = "ESS_RO"

                    acBlkTblRec.AppendEntity(acCirOne)
                    tr.AddNewlyCreatedDBObject(acCirOne, True)

                    ' A second concentric circle is drawn only when the size is above 10, offset
                    ' outward by 0.06 * sfaktor. For example, 40 at scale 100 gives radii 20 and
                    ' 26, and with unit "m" it gives 0.2 and 0.26.
                    If CDec(G_PODATAK_11) > 10 Then
                        Dim acCirTwo As New Circle

                        acCirTwo.SetDatabaseDefaults(db)
                        acCirTwo.Center = cord1
                        acCirTwo.Radius = (CDec(G_PODATAK_11) / 100) * sfaktor / 2 + (0.06 * sfaktor)
                        acCirTwo.Layer = "ESS_RO"
                        acBlkTblRec.AppendEntity(acCirTwo)
                        tr.AddNewlyCreatedDBObject(acCirTwo, True)
                    End If

                Else

                    ' The walk steps out from the origin using angles that approximate pi/2, pi, 0
                    ' and 3pi/2 radians. cord2 is the top middle, cord3 the top-left corner, cord4
                    ' top-right, cord5 bottom-right and cord6 bottom-left. With 11 = 40, 12 = 20
                    ' and scale 100, the corners lie at (plus or minus 20, plus or minus 10).
                    Dim cord2 As Point3d = PolarPoint(cord1, 1.57079633, ((CDec(G_PODATAK_12) / 100) * sfaktor / 2))
                    Dim cord3 As Point3d = PolarPoint(cord2, 3.14159265, ((CDec(G_PODATAK_11) / 100) * sfaktor / 2))
                    Dim cord4 As Point3d = PolarPoint(cord3, 0, (CDec(G_PODATAK_11) / 100) * sfaktor)
                    Dim cord5 As Point3d = PolarPoint(cord4, 4.71238898, (CDec(G_PODATAK_12) / 100) * sfaktor)
                    Dim cord6 As Point3d = PolarPoint(cord5, 3.14159265, (CDec(G_PODATAK_11) / 100) * sfaktor)

                    ' Four separate lines close the rectangle: top, right, bottom, then left. The
                    ' acLin variable is reused for each new Line.
                    Dim acLin As New Line(cord3, cord4)
                    acLin.SetDatabaseDefaults(db)
                    acLin.Layer = "ESS_RO"
                    acBlkTblRec.AppendEntity(acLin)
                    tr.AddNewlyCreatedDBObject(acLin, True)
                    acLin = New Line(cord4, cord5)
                    acLin.SetDatabaseDefaults(db)
                    acLin.Layer = "ESS_RO"
                    acBlkTblRec.AppendEntity(acLin)
                    tr.AddNewlyCreatedDBObject(acLin, True)
                    acLin = New Line(cord5, cord6)
                    acLin.SetDatabaseDefaults(db)
                    acLin.Layer = "ESS_RO"
                    acBlkTblRec.AppendEntity(acLin)
                    tr.AddNewlyCreatedDBObject(acLin, True)
                    acLin = New Line(cord6, cord3)
                    acLin.SetDatabaseDefaults(db)
                    acLin.Layer = "ESS_RO"
                    acBlkTblRec.AppendEntity(acLin)
                    tr.AddNewlyCreatedDBObject(acLin, True)


                    ' The same walk builds an outer rectangle enlarged by 0.1 * sfaktor on every
                    ' side. For the example above it spans (plus or minus 30, plus or minus 20).
                    ' These points are computed even when the size check below skips drawing them.
                    Dim cord11 As Point3d = PolarPoint(cord1, 1.57079633, ((CDec(G_PODATAK_12) / 100) * sfaktor / 2) + (0.1 * sfaktor))
                    Dim cord21 As Point3d = PolarPoint(cord11, 3.14159265, ((CDec(G_PODATAK_11) / 100) * sfaktor / 2) + (0.1 * sfaktor))
                    Dim cord31 As Point3d = PolarPoint(cord21, 0, (CDec(G_PODATAK_11) / 100) * sfaktor + (0.2 * sfaktor))
                    Dim cord41 As Point3d = PolarPoint(cord31, 4.71238898, (CDec(G_PODATAK_12) / 100) * sfaktor + (0.2 * sfaktor))
                    Dim cord51 As Point3d = PolarPoint(cord41, 3.14159265, (CDec(G_PODATAK_11) / 100) * sfaktor + (0.2 * sfaktor))

                    If CDec(G_PODATAK_11) > 10 Then
                        acLin = New Line(cord21, cord31)
                        acLin.SetDatabaseDefaults(db)
                        acLin.Layer = "ESS_RO"
                        acBlkTblRec.AppendEntity(acLin)
                        tr.AddNewlyCreatedDBObject(acLin, True)
                        acLin = New Line(cord31, cord41)
                        acLin.SetDatabaseDefaults(db)
                        acLin.Layer = "ESS_RO"
                        acBlkTblRec.AppendEntity(acLin)
                        tr.AddNewlyCreatedDBObject(acLin, True)
                        acLin = New Line(cord41, cord51)
                        acLin.SetDatabaseDefaults(db)
                        acLin.Layer = "ESS_RO"
                        acBlkTblRec.AppendEntity(acLin)
                        tr.AddNewlyCreatedDBObject(acLin, True)
                        acLin = New Line(cord51, cord21)
                        acLin.SetDatabaseDefaults(db)
                        acLin.Layer = "ESS_RO"
                        acBlkTblRec.AppendEntity(acLin)
                        tr.AddNewlyCreatedDBObject(acLin, True)
                    End If

                End If

                ' This lookup by the name just added yields the id of the new definition.
                Dim acBlkTblRecId As ObjectId = acBlkTbl(acBlkTblRec.Name)
                ' The reference is created at the origin. Position and Rotation, set after it is
                ' appended, move it to tocka.
                Dim objAcadBlockRef As New BlockReference(cord1, acBlkTblRecId)

                Dim acRegAppTbl As RegAppTable
                acRegAppTbl = tr.GetObject(db.RegAppTableId, OpenMode.ForRead)

                ' An application name must be registered before XData that names it can be stored.
                If Not acRegAppTbl.Has("ESScad") Then
                    acRegAppTbl.UpgradeOpen()

                    Dim acRegAppTblRec As New RegAppTableRecord
                    acRegAppTblRec.Name = "ESScad"
                    acRegAppTbl.Add(acRegAppTblRec)
                    tr.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                End If

                ' The array has 31 slots, indexes 0 to 30. Slot 0 is the application name taken
                ' from parameter 0, and slot 1 carries ponovo_timedate instead of parameter 1.
                ' Slots 2 to 30 carry parameters 2 to 30 as strings, in order.
                Dim kdpodaci(30) As TypedValue
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, G_PODATAK_0), 0)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ponovo_timedate), 1)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_2), 2)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_3), 3)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_4), 4)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_5), 5)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_6), 6)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_7), 7)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_8), 8)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_9), 9)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_10), 10)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_11), 11)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_12), 12)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_13), 13)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_14), 14)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_15), 15)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_16), 16)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_17), 17)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_18), 18)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_19), 19)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_20), 20)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_21), 21)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_22), 22)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_23), 23)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_24), 24)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_25), 25)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_26), 26)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_27), 27)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_28), 28)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_29), 29)
                kdpodaci.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_30), 30)


                Dim rb = New ResultBuffer(kdpodaci)

                objAcadBlockRef.XData = rb 'upis ixteded data - ElneVo

                ' SetDatabaseDefaults sets the current layer on the entity, so the layer has to be
                ' assigned after this call or it would be overwritten.
                objAcadBlockRef.SetDatabaseDefaults(db)
                objAcadBlockRef.Layer = LEJER_GL_OBJEKTA

                Dim acRegAppTblt As RegAppTable
                acRegAppTblt = CType(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)

                ' ponovo_timedate is also used as an application name and is registered the first
                ' time it appears.
                If Not acRegAppTblt.Has(ponovo_timedate) Then
                    acRegAppTblt.UpgradeOpen()

                    Dim acRegAppTbltR1 As New RegAppTableRecord
                    acRegAppTbltR1.Name = ponovo_timedate
                    acRegAppTblt.Add(acRegAppTbltR1)
                    tr.AddNewlyCreatedDBObject(acRegAppTbltR1, True)

                End If

                Dim rf = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, ponovo_timedate), _
                            New TypedValue(DxfCode.ExtendedDataAsciiString, ponovo_timedate))

                ' Entity XData is stored per application name. Assigning a group under a different
                ' name adds it beside the first group instead of replacing it, so the reference
                ' keeps both.
                objAcadBlockRef.XData = rf

                Dim acBlkTbltr As BlockTableRecord 'ulaz u model space

                ' Model space is opened for write because the new reference is appended to it.
                acBlkTbltr = CType(tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

                acBlkTbltr.AppendEntity(objAcadBlockRef)

                ' Rotation is in radians and is applied about the insertion point. Position
                ' replaces the origin the reference was created at.
                objAcadBlockRef.Rotation = rotacija
                objAcadBlockRef.Position = tocka
                tr.AddNewlyCreatedDBObject(objAcadBlockRef, True)


                acRegAppTbl.Dispose()

                ' Commit happens only here. If an exception is thrown earlier, the Using block
                ' disposes the uncommitted transaction, which discards the new definition, the
                ' registered names and the reference.
                tr.Commit()
                tr.Dispose()


            Else 'SVEĆ POSTOJI TAJ BLOK
                ' The existing definition is reused unchanged, whatever shape and sizes the
                ' current parameters would build.
                Dim ssname As String = "ESSOro_" + G_PODATAK_11 + "x" + G_PODATAK_12 + G_PODATAK_18
                Dim acBlkTblRecId As ObjectId = acBlkTbl(ssname)
                Dim objAcadBlockRef As New BlockReference(cord1, acBlkTblRecId)

                Dim acRegAppTbl As RegAppTable
                acRegAppTbl = tr.GetObject(db.RegAppTableId, OpenMode.ForRead)

                If Not acRegAppTbl.Has("ESScad") Then
                    acRegAppTbl.UpgradeOpen()

                    Dim acRegAppTbltR As New RegAppTableRecord
                    acRegAppTbltR.Name = "ESScad"
                    acRegAppTbl.Add(acRegAppTbltR)
                    tr.AddNewlyCreatedDBObject(acRegAppTbltR, True)

                End If

                ' This uses the same 31-slot layout as the branch that builds a new block.
                ' Anything reading this data depends on that order, so both branches must change
                ' together.
                Dim kdpodaci1(30) As TypedValue
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, G_PODATAK_0), 0)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ponovo_timedate), 1)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_2), 2)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_3), 3)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_4), 4)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_5), 5)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_6), 6)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_7), 7)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_8), 8)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_9), 9)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_10), 10)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_11), 11)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_12), 12)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_13), 13)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_14), 14)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_15), 15)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_16), 16)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_17), 17)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_18), 18)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_19), 19)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_20), 20)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_21), 21)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_22), 22)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_23), 23)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_24), 24)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_25), 25)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_26), 26)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_27), 27)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_28), 28)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_29), 29)
                kdpodaci1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, G_PODATAK_30), 30)

                Dim rb = New ResultBuffer(kdpodaci1)

                objAcadBlockRef.XData = rb 'upis ixteded data - ElneVo

                objAcadBlockRef.SetDatabaseDefaults(db)
                ' As in the other branch, the layer is set after SetDatabaseDefaults so that it is
                ' not reset to the current layer.
                objAcadBlockRef.Layer = LEJER_GL_OBJEKTA

                Dim acRegAppTbli As RegAppTable
                acRegAppTbli = CType(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)

                If Not acRegAppTbli.Has(ponovo_timedate) Then
                    acRegAppTbli.UpgradeOpen()

                    Dim acRegAppTblRec As New RegAppTableRecord
                    acRegAppTblRec.Name = ponovo_timedate
                    acRegAppTbli.Add(acRegAppTblRec)
                    tr.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                End If

                ' This is the second XData group, named by ponovo_timedate. It sits alongside the
                ' group from parameter 0 rather than replacing it.
                Dim ri = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, ponovo_timedate), _
                            New TypedValue(DxfCode.ExtendedDataAsciiString, ponovo_timedate))

                objAcadBlockRef.XData = ri


                Dim acBlkTblr As BlockTableRecord 'ulaz u model space

                acBlkTblr = CType(tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

                acBlkTblr.AppendEntity(objAcadBlockRef)

                ' The reference is placed and rotated exactly as in the new-block branch, before
                ' it is registered with the transaction.
                objAcadBlockRef.Rotation = rotacija
                objAcadBlockRef.Position = tocka
                tr.AddNewlyCreatedDBObject(objAcadBlockRef, True)


                acRegAppTbl.Dispose()

                ' This is the only commit on this path. Until this point, the reference and any
                ' newly registered application names exist only inside the open transaction.
                tr.Commit()
                tr.Dispose()

            End If
        End Using

    End Sub


End Module
