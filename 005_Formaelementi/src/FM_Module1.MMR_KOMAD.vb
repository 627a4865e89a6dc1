' Builds or reuses a block definition named from "Vcad", NAREDBA and IME_LEJERA, lets the user
' place a reference to it by dragging, and then tags that reference with XData under the
' "VcadShema" application. Everything runs inside one transaction. The definition is created only
' when the name is missing. Whether anything is kept depends on the shared identifikator after the
' drag: when it is 1 the reference gets XData, layer and a zero Z and is appended to model space
' and committed. Otherwise nothing is committed.
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows

Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Colors


Imports System.Math

Imports System.Data.OleDb


Imports CadApp = Bricscad.ApplicationServices.Application


Partial Module FM_Module1


    ''' <summary>
    ''' The two branches repeat the same placement steps, so a change to the XData layout or layer
    ''' handling must be made in both.
    ''' </summary>
    Public Sub MMR_KOMAD()

        Dim doc As Document = CadApp.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = doc.Database

        ' centar is the origin. It serves both as the base point of the block geometry and as the
        ' starting position of the reference before the drag moves it.
        Dim centar As Point3d = New Point3d(0, 0, 0)

        ' If this transaction ends without Commit, disposing it aborts every change, including a
        ' block definition created in the first branch.
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

            ' Each combination of NAREDBA and IME_LEJERA gets its own definition. Once a
            ' definition exists its geometry is never rebuilt, so editing the shapes below changes
            ' only newly created definitions.
            If acBlkTbl.Has("Vcad" + NAREDBA + IME_LEJERA) = False Then
                acBlkTbl.UpgradeOpen()
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = New BlockTableRecord()
                acBlkTblRec.Name = "Vcad" + NAREDBA + IME_LEJERA
                acBlkTblRec.Explodable = False
                acBlkTbl.Add(acBlkTblRec)
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                '---------------------------------------
                Dim start1 As Point3d = PolarPoint(centar, KUT180, 0.3)

                ' Arc takes a centre, a radius and start and end angles, and sweeps
                ' counterclockwise from start to end. arc1 and arc2 use swapped angle pairs on
                ' opposite sides of centar, 0.3 away, so they mirror each other.
                Dim arc1 As Arc = New Arc(start1, 0.15, KUT270, KUT90)
                arc1.SetDatabaseDefaults(acCurDb)
                ' The arcs keep the layer that SetDatabaseDefaults gives them, while the lines
                ' below are put on IME_LEJERA explicitly.
                acBlkTblRec.AppendEntity(arc1)
                acTrans.AddNewlyCreatedDBObject(arc1, True)

                Dim start2 As Point3d = PolarPoint(centar, KUT0, 0.3)

                Dim arc2 As Arc = New Arc(start2, 0.15, KUT90, KUT270)
                arc2.SetDatabaseDefaults(acCurDb)
                acBlkTblRec.AppendEntity(arc2)
                acTrans.AddNewlyCreatedDBObject(arc2, True)
                '---------------------------------------
                '---------------------------------------
                Dim start7 As Point3d = PolarPoint(centar, KUT0, 0.1701)

                Dim start3 As Point3d = PolarPoint(start7, KUT270, 0.075)

                Dim start4 As Point3d = PolarPoint(start7, KUT90, 0.075)

                Dim start6 As Point3d = PolarPoint(centar, KUT180, 0.1882)

                Dim start5 As Point3d = PolarPoint(start6, KUT270, 0.1)

                Dim start8 As Point3d = PolarPoint(start6, KUT90, 0.1)

                Dim linija3 As Line = New Line(start3, start5)
                linija3.SetDatabaseDefaults(acCurDb)
                ' Assigning a layer name that the drawing lacks raises an error, so IME_LEJERA
                ' must already name an existing layer.
                linija3.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(linija3)
                acTrans.AddNewlyCreatedDBObject(linija3, True)

                Dim linija4 As Line = New Line(start4, start8)
                linija4.SetDatabaseDefaults(acCurDb)
                linija4.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(linija4)
                acTrans.AddNewlyCreatedDBObject(linija4, True)

                Dim linija5 As Line = New Line(start5, start3)
                linija5.SetDatabaseDefaults(acCurDb)
                linija5.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(linija5)
                acTrans.AddNewlyCreatedDBObject(linija5, True)

                Dim linija6 As Line = New Line(start8, start4)
                linija6.SetDatabaseDefaults(acCurDb)
                linija6.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(linija6)
                acTrans.AddNewlyCreatedDBObject(linija6, True)





                '---------------------------------------

                'mjesto umetanja bloka
                Dim id_bloka As ObjectId = acBlkTbl(acBlkTblRec.Name)
                Dim aRef1 As BlockReference = New BlockReference(centar, id_bloka)
                ' identifikator is shared state read after Drag instead of Drag's result. Zeroing
                ' it first keeps a 1 left over from an earlier call from committing this
                ' placement.
                identifikator = 0
                ' The rotation is set before dragging so the dragged preview and the final
                ' reference share it.
                aRef1.Rotation = ROTACIJA_OBJEKTA
                Dim myjig As Class_jig = New Class_jig(aRef1)
                Dim docEd As Bricscad.EditorInput.Editor = doc.Editor
                docEd.Drag(myjig)
                If identifikator = 1 Then
                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)


                    ' XData can only be attached under an application name registered in the
                    ' RegAppTable, so "VcadShema" is added once per drawing if missing.
                    If (acRegAppTbl.Has("VcadShema") = False) Then

                        acRegAppTbl.UpgradeOpen()

                        Dim acRegAppTblRec As RegAppTableRecord
                        acRegAppTblRec = New RegAppTableRecord()

                        acRegAppTblRec.Name = "VcadShema"

                        acRegAppTbl.Add(acRegAppTblRec)

                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                    End If

                    ' The 11-slot layout is fixed: slot 0 must be the registered application name,
                    ' slots 1 to 3 carry IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK as strings,
                    ' and slots 4 to 10 are the string "0". Code reading this XData depends on
                    ' these positions.
                    Dim xrec(10) As TypedValue
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim rbExtData As New ResultBuffer(xrec)

                    'Xdata 

                    'XData vlasitog predmeta

                    aRef1.XData = rbExtData
                    ' The dragged point keeps its X and Y, but Z is forced to 0.0.
                    aRef1.Position = New Point3d(aRef1.Position.X, aRef1.Position.Y, 0.0)
                    ' SetDatabaseDefaults runs before the Layer assignment; in the other order it
                    ' would reset the layer to the current one.
                    aRef1.SetDatabaseDefaults(acCurDb)
                    aRef1.Layer = IME_LEJERA


                    Dim acModelRec As BlockTableRecord
                    acModelRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Only this branch sets the model space origin to centar.
                    acModelRec.Origin = centar
                    acModelRec.AppendEntity(aRef1)

                    acTrans.AddNewlyCreatedDBObject(aRef1, True)

                    ' Commit keeps the new definition, the possible regapp and the reference
                    ' together. Exit Sub then skips the rest of the If.
                    acTrans.Commit()
                    acRegAppTbl.Dispose()
                    acTrans.Dispose()

                    Exit Sub

                Else
                    ' On a cancelled drag the reference was never added to the database, so it
                    ' must be disposed here. Because nothing is committed, the definition built
                    ' above is rolled back as well when the Using block ends.
                    aRef1.Dispose()
                End If

            Else

                Dim ime_bloka As String

                ' The name is rebuilt the same way as in the creation branch, so it finds the same
                ' definition.
                ime_bloka = "Vcad" + NAREDBA + IME_LEJERA

                'mjesto umetanja bloka
                Dim id_bloka As ObjectId = acBlkTbl(ime_bloka)
                Dim aRef1 As BlockReference = New BlockReference(centar, id_bloka)
                identifikator = 0
                aRef1.Rotation = ROTACIJA_OBJEKTA
                Dim myjig As Class_jig = New Class_jig(aRef1)
                Dim docEd As Bricscad.EditorInput.Editor = doc.Editor
                docEd.Drag(myjig)
                ' The same identifikator test as in the creation branch decides whether the
                ' placement is kept.
                If identifikator = 1 Then
                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)


                    If (acRegAppTbl.Has("VcadShema") = False) Then

                        acRegAppTbl.UpgradeOpen()

                        Dim acRegAppTblRec As RegAppTableRecord
                        acRegAppTblRec = New RegAppTableRecord()

                        acRegAppTblRec.Name = "VcadShema"

                        acRegAppTbl.Add(acRegAppTblRec)

                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                    End If

                    ' This must stay identical to the layout written in the creation branch.
                    Dim xrec(10) As TypedValue
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    xrec.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim rbExtData As New ResultBuffer(xrec)

                    'Xdata 
                    aRef1.XData = rbExtData
                    aRef1.Position = New Point3d(aRef1.Position.X, aRef1.Position.Y, 0.0)
                    aRef1.SetDatabaseDefaults(acCurDb)
                    aRef1.Layer = IME_LEJERA


                    Dim acBlkTblRec As BlockTableRecord
                    ' Unlike the first branch, model space is not given a new origin here.
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


                    acBlkTblRec.AppendEntity(aRef1)

                    acTrans.AddNewlyCreatedDBObject(aRef1, True)

                    acTrans.Commit()
                    acRegAppTbl.Dispose()
                    acTrans.Dispose()

                Else
                    ' A cancelled drag here only discards the unplaced reference. The existing
                    ' definition was not touched and stays in the drawing.
                    aRef1.Dispose()
                End If


            End If
            '---------------------------------------
        End Using

    End Sub

End Module
