Imports System
Imports Bricscad.ApplicationServices
Imports Bricscad.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Math
Imports Bricscad.Runtime

Partial Module FM_Module1

#Region "Proc. Piece from 42.5 to 45 deg. curved  "
    ''' <summary>
    ''' Places one 45° curved piece. It builds the block on first use, lets the user drag a
    ''' reference and, if it is placed, tags it with extended data and adds it to model space, all
    ''' in one transaction.
    ''' </summary>
    Public Sub PE_LUK_45()
        ' Get the current document and database        
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        '
        Dim O As New Point3d(0.0, 0.0, 0.0) ' Sred. i vstavl. tocka zapornice
        Dim CircleCenter As Point3d         ' Sredisce kruznicnog isjecka na plocici
        Dim LineDeskno_K As Point3d         ' Tocka kraja desne linije 
        Dim LineDeskno_P As Point3d         ' Tocka pocetka desne linije
        Dim LineLijevo_K As Point3d         ' Tocka kraja lijeve linije 
        Dim LineLijevo_P As Point3d         ' Tocka pocetka lijeve linije
        '
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim bt As BlockTable
            bt = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead) ' Open the block table for read 

            Dim btr As BlockTableRecord
            Dim oid As ObjectId
            '****************************************
            If Not bt.Has("Vcad" & NAREDBA & IME_LEJERA) Then
                ' Add below needs the table open for write.
                bt.UpgradeOpen() ' Open the block table for write        
                '
                btr = New BlockTableRecord() ' Create a new block table record        
                ' set properties of block        
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA
                btr.Explodable = False
                ' Add the new block to the block table and the transaction        
                bt.Add(btr)
                acTrans.AddNewlyCreatedDBObject(btr, True)
                ' ****************************
                '     KRUZNICNI, POLUMJER 30
                ' ****************************
                CircleCenter = PolarPoint(O, KUT112, 0.1082)
                Dim circle As Arc = New Arc(CircleCenter, 0.1, KUT270, KUT315) ' New circle
                circle.SetDatabaseDefaults(acCurDb) ' Set circle to datbase default
                btr.AppendEntity(circle) ' Add circle to block
                acTrans.AddNewlyCreatedDBObject(circle, True)
                '*****************************************
                '     LINIJE, UCRTU NA 6.428 - 8.692
                '*****************************************
                '** DESNA STRANA, VRH
                LineDeskno_K = PolarPoint(O, KUT45, 0.3)
                '** DESNA STRANA, DNO
                LineDeskno_P = PolarPoint(O, KUT180, 0.3)
                '** LIJEVA, VRH
                LineLijevo_K = PolarPoint(O, KUT45, 0.0414)
                '** LIJEVA, DNO
                LineLijevo_P = PolarPoint(O, KUT180, 0.0414)
                '*****************************************
                Dim LCilLuk As Line = New Line(LineLijevo_K, LineDeskno_K) ' New line
                LCilLuk.SetDatabaseDefaults(acCurDb) ' Set line to datbase default
                ' Set after SetDatabaseDefaults, which would otherwise replace it with the current
                ' layer.
                LCilLuk.Layer = IME_LEJERA
                btr.AppendEntity(LCilLuk) ' Add line to block
                acTrans.AddNewlyCreatedDBObject(LCilLuk, True)

                Dim DCilLuk As Line = New Line(LineDeskno_P, LineLijevo_P) ' New line
                DCilLuk.SetDatabaseDefaults(acCurDb) ' Set line to datbase default
                DCilLuk.Layer = IME_LEJERA
                btr.AppendEntity(DCilLuk) ' Add line to block
                acTrans.AddNewlyCreatedDBObject(DCilLuk, True)

                ' Dodaje blok zapornici u tablicu blokova
                oid = bt(btr.Name)
                '****************************************
                ' Add a block reference to the current space 

                Dim br As BlockReference = New BlockReference(O, oid)
                ' Cleared before the drag so a 1 left by an earlier call cannot keep this
                ' reference unless this drag sets it again.
                identifikator = 0

                br.Rotation = ROTACIJA_OBJEKTA

                ' The reference is not in the database while it is dragged. It is appended to
                ' model space only after placement.
                Dim Zapornica As Class_jig = New Class_jig(br)
                Dim ed As Editor = acDoc.Editor
                ' The return value of Drag is not read; identifikator alone decides whether the
                ' reference is kept.
                ed.Drag(Zapornica)

                If identifikator = 1 Then ' Ako je zapornica smjestena
                    ' ** specify layer and linetype
                    Dim bl As BlockTableRecord
                    '
                    Dim regTable As Teigha.DatabaseServices.RegAppTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    ' The application name must be registered before XData that names it is
                    ' assigned to br, so this step comes first.
                    If Not regTable.Has("VcadShema") Then
                        regTable.UpgradeOpen()
                        Dim regRecord As New RegAppTableRecord
                        regRecord.Name = "VcadShema"
                        regTable.Add(regRecord)
                        acTrans.AddNewlyCreatedDBObject(regRecord, True)
                    End If

                    ' XDATA grupe 1001, vrijednost grupe 1000
                    Dim XData_grupe_1000(10) As Teigha.DatabaseServices.TypedValue
                    ' Fixed positions: 0 is the application name (group 1001, which must lead), 1
                    ' the object name, 2 the profile, 3 the working pressure, and 4 to 10 the
                    ' string "0". Keep the order and the count of 11 identical in all four copies
                    ' of this block.
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1001, "VcadShema"), 0)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, IME_OBJEKTA), 1)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, PROFIL_OBJEKTA), 2)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, RADNI_TLAK), 3)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 4)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 5)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 6)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 7)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 8)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 9)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 10)

                    ' Add XDATA to the block reference
                    Dim acResBuf As Teigha.DatabaseServices.ResultBuffer = New Teigha.DatabaseServices.ResultBuffer(XData_grupe_1000)

                    br.XData = acResBuf

                    ' Keeps X and Y from the drag and forces Z to 0.
                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0.0)
                    ' *****************************
                    br.SetDatabaseDefaults(acCurDb)
                    ' Must follow SetDatabaseDefaults, which resets the layer to the current one.
                    br.Layer = IME_LEJERA
                    '
                    ' *****************************
                    bl = acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    bl.Origin = O
                    ' Add the new block reference to model space
                    bl.AppendEntity(br)
                    ' *****************************
                    acTrans.AddNewlyCreatedDBObject(br, True)

                    acTrans.Commit() ' Save the new object to the database 
                    regTable.Dispose()
                    acTrans.Dispose()
                Else
                    br.Dispose()
                End If
            Else
                ' Same placement steps as the branch above, for a block already in the drawing. A
                ' change to one copy must be made to the other and to both branches of PE_LUK_90.
                Dim blokIme As String
                blokIme = "Vcad" & NAREDBA & IME_LEJERA
                oid = bt(blokIme)
                '****************************************
                ' Add a block reference to the current space 

                Dim br As BlockReference = New BlockReference(O, oid)
                ' Cleared before the drag so a stale 1 cannot keep an unplaced reference.
                identifikator = 0

                br.Rotation = ROTACIJA_OBJEKTA

                Dim Zapornica As Class_jig = New Class_jig(br)
                Dim ed As Editor = acDoc.Editor
                ed.Drag(Zapornica)

                If identifikator = 1 Then
                    ' ** specify layer and linetype
                    Dim bl As BlockTableRecord
                    '
                    Dim regTable As Teigha.DatabaseServices.RegAppTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    ' Registered before br.XData is assigned, as in the branch above.
                    If Not regTable.Has("VcadShema") Then
                        regTable.UpgradeOpen()
                        Dim regRecord As New RegAppTableRecord
                        regRecord.Name = "VcadShema"
                        regTable.Add(regRecord)
                        acTrans.AddNewlyCreatedDBObject(regRecord, True)
                    End If

                    ' XDATA grupe 1001, vrijednost grupe 1000
                    Dim XData_grupe_1000(10) As Teigha.DatabaseServices.TypedValue
                    ' Same fixed layout as the first branch. Readers of this data depend on slot
                    ' positions.
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1001, "VcadShema"), 0)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, IME_OBJEKTA), 1)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, PROFIL_OBJEKTA), 2)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, RADNI_TLAK), 3)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 4)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 5)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 6)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 7)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 8)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 9)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 10)

                    ' Add XDATA to the block reference
                    Dim acResBuf As Teigha.DatabaseServices.ResultBuffer = New Teigha.DatabaseServices.ResultBuffer(XData_grupe_1000)

                    br.XData = acResBuf

                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0.0)
                    ' *****************************
                    br.SetDatabaseDefaults(acCurDb)
                    ' Must follow SetDatabaseDefaults, which resets the layer.
                    br.Layer = IME_LEJERA
                    '
                    ' *****************************

                    bl = acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Add the new block reference to model space
                    bl.AppendEntity(br)
                    ' *****************************
                    acTrans.AddNewlyCreatedDBObject(br, True)

                    acTrans.Commit() ' Save the new object to the database 
                    regTable.Dispose()
                    acTrans.Dispose()
                Else
                    br.Dispose()
                End If
            End If
            '*************
        End Using
    End Sub
#End Region

#Region "Proc. Piece from 85 to 90 deg. curved  "
    ''' <summary>
    ''' Places one 90° curved piece. The flow and extended data match PE_LUK_45; only the block
    ''' geometry differs.
    ''' </summary>
    Public Sub PE_LUK_90()
        ' Get the current document and database        
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        '
        Dim O As New Point3d(0.0, 0.0, 0.0) ' Sred. i vstavl. tocka zapornice
        Dim CircleCenter As Point3d         ' Sredisce kruznicnog isjecka na plocici
        Dim LineDeskno_K As Point3d         ' Tocka kraja desne linije 
        Dim LineDeskno_P As Point3d         ' Tocka pocetka desne linije
        Dim LineLijevo_K As Point3d         ' Tocka kraja lijeve linije 
        Dim LineLijevo_P As Point3d         ' Tocka pocetka lijeve linije
        '
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim bt As BlockTable
            bt = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead) ' Open the block table for read 


            Dim btr As BlockTableRecord
            Dim oid As ObjectId
            '****************************************
            If Not bt.Has("Vcad" & NAREDBA & IME_LEJERA) Then
                bt.UpgradeOpen() ' Open the block table for write        
                '
                btr = New BlockTableRecord() ' Create a new block table record        
                ' set properties of block        
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA
                btr.Explodable = False
                ' Add the new block to the block table and the transaction        
                bt.Add(btr)
                acTrans.AddNewlyCreatedDBObject(btr, True)

                '*****************
                '     KRUZNICNI, POLUMJER 30
                CircleCenter = PolarPoint(O, KUT90 + KUT45, 0.1414)
                Dim circle As Arc = New Arc(CircleCenter, 0.1, KUT270, KUT0) ' New circle
                circle.SetDatabaseDefaults(acCurDb) ' Set circle to datbase default
                btr.AppendEntity(circle) ' Add circle to block
                acTrans.AddNewlyCreatedDBObject(circle, True)
                '*****************
                '     LINIJE, UCRTU NA 6.428 - 8.692
                '** DESNA STRANA, VRH
                LineDeskno_K = PolarPoint(O, KUT90, 0.3)
                '** DESNA STRANA, DNO
                LineDeskno_P = PolarPoint(O, KUT180, 0.3)
                '** LIJEVA, VRH
                LineLijevo_K = PolarPoint(O, KUT90, 0.1)
                '** LIJEVA, DNO
                LineLijevo_P = PolarPoint(O, KUT180, 0.1)
                '*****************
                Dim LCilLuk As Line = New Line(LineLijevo_K, LineDeskno_K) ' New line
                LCilLuk.SetDatabaseDefaults(acCurDb) ' Set line to datbase default
                ' Set after SetDatabaseDefaults, which would otherwise replace it with the current
                ' layer.
                LCilLuk.Layer = IME_LEJERA
                btr.AppendEntity(LCilLuk) ' Add line to block
                acTrans.AddNewlyCreatedDBObject(LCilLuk, True)

                Dim DCilLuk As Line = New Line(LineDeskno_P, LineLijevo_P) ' New line
                DCilLuk.SetDatabaseDefaults(acCurDb) ' Set line to datbase default
                DCilLuk.Layer = IME_LEJERA
                btr.AppendEntity(DCilLuk) ' Add line to block
                acTrans.AddNewlyCreatedDBObject(DCilLuk, True)


                ' Dodaje blok zapornici u tablicu blokova
                oid = bt(btr.Name)
                '****************************************
                ' Add a block reference to the current space 

                Dim br As BlockReference = New BlockReference(O, oid)
                ' Cleared before the drag; only a 1 read afterwards keeps the reference.
                identifikator = 0

                br.Rotation = ROTACIJA_OBJEKTA

                Dim Zapornica As Class_jig = New Class_jig(br)
                Dim ed As Editor = acDoc.Editor
                ' The return value of Drag is not read; identifikator alone decides what follows.
                ed.Drag(Zapornica)

                If identifikator = 1 Then ' Ako je zapornica smjestena
                    ' ** specify layer and linetype
                    Dim bl As BlockTableRecord
                    '
                    Dim regTable As Teigha.DatabaseServices.RegAppTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    ' The application name must exist before XData naming it is assigned.
                    If Not regTable.Has("VcadShema") Then
                        regTable.UpgradeOpen()
                        Dim regRecord As New RegAppTableRecord
                        regRecord.Name = "VcadShema"
                        regTable.Add(regRecord)
                        acTrans.AddNewlyCreatedDBObject(regRecord, True)
                    End If

                    ' XDATA grupe 1001, vrijednost grupe 1000
                    Dim XData_grupe_1000(10) As Teigha.DatabaseServices.TypedValue
                    ' Same fixed 11-slot layout as PE_LUK_45, so both pieces are read the same
                    ' way.
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1001, "VcadShema"), 0)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, IME_OBJEKTA), 1)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, PROFIL_OBJEKTA), 2)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, RADNI_TLAK), 3)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 4)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 5)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 6)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 7)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 8)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 9)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 10)

                    ' Add XDATA to the block reference
                    Dim acResBuf As Teigha.DatabaseServices.ResultBuffer = New Teigha.DatabaseServices.ResultBuffer(XData_grupe_1000)

                    br.XData = acResBuf

                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0.0)
                    ' *****************************
                    br.SetDatabaseDefaults(acCurDb)
                    ' Must follow SetDatabaseDefaults, which resets the layer.
                    br.Layer = IME_LEJERA
                    '
                    ' *****************************
                    bl = acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    bl.Origin = O
                    ' Add the new block reference to model space
                    bl.AppendEntity(br)
                    ' *****************************
                    acTrans.AddNewlyCreatedDBObject(br, True)

                    acTrans.Commit() ' Save the new object to the database 
                    regTable.Dispose()
                    acTrans.Dispose()
                Else
                    br.Dispose()
                End If
            Else

                ' Same placement steps as the branch above, for a block already in the drawing.
                ' Mirror changes in both branches and in PE_LUK_45.
                Dim blokIme As String
                blokIme = "Vcad" & NAREDBA & IME_LEJERA
                oid = bt(blokIme)
                '****************************************
                ' Add a block reference to the current space 

                Dim br As BlockReference = New BlockReference(O, oid)
                ' Cleared before the drag so a stale 1 cannot keep an unplaced reference.
                identifikator = 0

                br.Rotation = ROTACIJA_OBJEKTA

                Dim Zapornica As Class_jig = New Class_jig(br)
                Dim ed As Editor = acDoc.Editor
                ed.Drag(Zapornica)

                If identifikator = 1 Then
                    ' ** specify layer and linetype
                    Dim bl As BlockTableRecord
                    '
                    Dim regTable As Teigha.DatabaseServices.RegAppTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    If Not regTable.Has("VcadShema") Then
                        regTable.UpgradeOpen()
                        Dim regRecord As New RegAppTableRecord
                        regRecord.Name = "VcadShema"
                        regTable.Add(regRecord)
                        acTrans.AddNewlyCreatedDBObject(regRecord, True)
                    End If

                    ' XDATA grupe 1001, vrijednost grupe 1000
                    Dim XData_grupe_1000(10) As Teigha.DatabaseServices.TypedValue
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1001, "VcadShema"), 0)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, IME_OBJEKTA), 1)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, PROFIL_OBJEKTA), 2)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, RADNI_TLAK), 3)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 4)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 5)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 6)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 7)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 8)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 9)
                    XData_grupe_1000.SetValue(New Teigha.DatabaseServices.TypedValue(1000, "0"), 10)

                    ' Add XDATA to the block reference
                    Dim acResBuf As Teigha.DatabaseServices.ResultBuffer = New Teigha.DatabaseServices.ResultBuffer(XData_grupe_1000)

                    br.XData = acResBuf

                    br.Position = New Point3d(br.Position.X, br.Position.Y, 0.0)
                    ' *****************************
                    br.SetDatabaseDefaults(acCurDb)
                    ' Must follow SetDatabaseDefaults, which resets the layer.
                    br.Layer = IME_LEJERA
                    '
                    ' *****************************

                    bl = acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Add the new block reference to model space
                    bl.AppendEntity(br)
                    ' *****************************
                    acTrans.AddNewlyCreatedDBObject(br, True)

                    acTrans.Commit() ' Save the new object to the database 
                    regTable.Dispose()
                    acTrans.Dispose()
                Else
                    br.Dispose()
                End If

            End If
            '************
        End Using
    End Sub
#End Region

End Module
