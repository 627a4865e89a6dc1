' Shared module state and helpers for placing a small schematic symbol in BricsCAD drawings. lejer
' reads the current layer, stores its name in IME_LEJERA and makes that layer visible and
' editable. EV_ZASUN then builds or reuses a block definition named from NAREDBA and IME_LEJERA,
' with geometry computed through PolarPoint and the radian constants. The user places the block
' with a jig, and the reference gets XData before it is added to model space. Because EV_ZASUN
' uses IME_LEJERA for the block name and the entity layers, lejer needs to run first.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Partial Module FM_Module1
    ''' <summary>
    ''' Win32 import that gives a window handle keyboard focus; Auto selects the ANSI or Unicode
    ''' entry point at run time.
    ''' </summary>
    Public Declare Auto Function SetFocus Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr
    Public alat_int As Int32

    '=======================================================
    'Znak za may format
    '=======================================================
    Public strTocka As String

    '=======================================================
    'Koti rotacija elemenata
    '=======================================================
    Public KUT90 As Double = 1.57079633
    ''' <summary>
    ''' Rotation angles in radians, named by their degree value, for use with PolarPoint and block
    ''' rotation; for example KUT112 is 112 × π / 180 ≈ 1.95477.
    ''' </summary>
    Public KUT0 As Double = 0
    Public KUT180 As Double = 3.14159265
    Public KUT270 As Double = 4.71238898
    Public KUT45 As Double = 0.7853981633
    Public KUT315 As Double = 5.497787143782138
    Public KUT112 As Double = 1.9547687622336491
    Public KUT11 As Double = 0.19198621771937624
    Public KUT22 As Double = 0.3839724354387525
    Public KUT30 As Double = 0.5235987755982988

    '=======================================================
    'Naredba
    '=======================================================
    Public TIP_OBJEKTA As String
    Public BROJ_LW1 As Int32
    Public BROJ_LW2 As Int32
    ''' <summary>
    ''' Public fields filled and read by code elsewhere in the module; none of them is used in this
    ''' file.
    ''' </summary>
    Public PRITISAK As Int32
    Public BOJA As String

    '=======================================================
    'Naredba lejeri
    '=======================================================

    Public frm_zbroj As New FormZbroj
    ''' <summary>
    ''' Both forms are created when the module is first accessed, so each one exists as a single
    ''' shared instance.
    ''' </summary>
    Public myPalette As New Formaelementi.Container1
    Public int_Ispis_Teksta As Integer
    Public dbl_Vel_Ispis_Teksta As Double

    ''' <summary>
    ''' Rotates the picture about the centre of the source image by angle degrees, which is the unit
    ''' GDI+ RotateTransform uses, and draws it onto a new 100×100 canvas; any part outside that
    ''' canvas is clipped.
    ''' </summary>
    Function RotateImageByAngle(ByVal bmp As Bitmap, ByVal angle As Single) As Bitmap
        'translate the whole image...
        Dim dest As Bitmap = New Bitmap(100, 100)
        Dim g As Graphics = Graphics.FromImage(dest)
        ' Moving the origin to the image centre, rotating, then moving it back makes the turn
        ' happen about the centre instead of the top-left corner; for a 100×100 source the pivot
        ' is (50,50).
        g.TranslateTransform(bmp.Width / 2, bmp.Height / 2)
        g.RotateTransform(angle)
        g.TranslateTransform(-bmp.Width / 2, -bmp.Height / 2)
        g.DrawImage(bmp, New Point(0, 0))
        g.Dispose()
        Return dest
    End Function
    '========================================================================================
    Function PolarPoint(pPt As Point3d, dAng As Double, dDist As Double)
        ' Returns the point at distance dDist from pPt in direction dAng (radians), keeping Z; for
        ' example (0,0,0) with KUT90 and 0.2 gives about (0, 0.2, 0).
        Return New Point3d(pPt.X + dDist * Math.Cos(dAng), pPt.Y + dDist * Math.Sin(dAng), pPt.Z)
    End Function

    ''' <summary>
    ''' Finds the current layer, copies its name into IME_LEJERA, and turns it visible, unlocked and
    ''' on. The Boolean result is converted to the string "True" or "False" because the function is
    ''' declared As String.
    ''' </summary>
    Function lejer() As String
        Dim acDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        ' Clayer holds the ObjectId of the current layer; the loop below compares each table entry
        ' against it.
        Dim sLayerName As Object = acCurDb.Clayer

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim acLyrTbl As LayerTable
            acLyrTbl = acTrans.GetObject(acCurDb.LayerTableId,
                                         OpenMode.ForRead)

            '' Check to see if the layer exists
            For Each layerId As ObjectId In acLyrTbl

                Dim acLyrTblRec As LayerTableRecord
                ' Each record is opened for write so the matched layer's flags can be changed in
                ' the same transaction.
                acLyrTblRec = acTrans.GetObject(layerId, OpenMode.ForWrite)

                If layerId = sLayerName Then
                    IME_LEJERA = acLyrTblRec.Name
                    acLyrTblRec.IsHidden = False
                    acLyrTblRec.IsLocked = False
                    acLyrTblRec.IsOff = False
                    ' Changes are committed only when the current layer is found; leaving the
                    ' Using block without Commit discards the transaction.
                    acTrans.Commit()
                    Return True
                End If
            Next
            Return False
        End Using
    End Function
    ''' <summary>
    ''' Places one block reference: it creates the block definition if it is missing, lets the user
    ''' drag it into place, and then stores identifying XData before adding it to model space.
    ''' </summary>
    Sub EV_ZASUN()
        Dim acDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        'Objekat za rotaciju
        Dim PocetnaTacka As New Point3d(0, 0, 0)

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            'Provjeri da li blok postoji
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
            ' One block definition exists per NAREDBA and layer-name pair; on later calls the Else
            ' branch reuses the existing definition instead of redrawing it.
            If acBlkTbl.Has("Vcad" + NAREDBA + IME_LEJERA) = False Then
                acBlkTbl.UpgradeOpen()
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = New BlockTableRecord()
                acBlkTblRec.Name = "Vcad" + NAREDBA + IME_LEJERA
                ' Explodable is set to False so the symbol stays a single reference carrying the
                ' XData.
                acBlkTblRec.Explodable = False
                acBlkTbl.Add(acBlkTblRec)
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                'Definiši tačke za iscrtavanje objekta tj. sizova
                'Tačka
                'Donji desni ugao
                Dim tackal As Point3d = PolarPoint(PocetnaTacka, KUT0, 0.30)
                'Gornji desni ugao
                Dim tackal1 As Point3d = PolarPoint(tackal, KUT270, 0.2)
                ' Worked geometry with origin (0,0,0): tackal is (0.30,0) and its offsets are
                ' (0.30,-0.20), (0.30,-0.24), (0.30,0.20) and (0.30,0.24); tacka2 is (-0.30,0),
                ' and its offsets mirror these at x = -0.30.
                Dim tackal1_1 As Point3d = PolarPoint(tackal, KUT270, 0.24)
                Dim tackal1_2 As Point3d = PolarPoint(tackal, KUT90, 0.2)
                Dim tackal1_3 As Point3d = PolarPoint(tackal, KUT90, 0.24)
                'Gornji lijevi ugao
                Dim tacka2 As Point3d = PolarPoint(PocetnaTacka, KUT180, 0.3)
                'Donji lijevi ugao
                Dim tackal2a As Point3d = PolarPoint(tacka2, KUT270, 0.2)
                Dim tackal2a_1 As Point3d = PolarPoint(tacka2, KUT270, 0.24)
                Dim tackal2a_2 As Point3d = PolarPoint(tacka2, KUT90, 0.2)
                Dim tackal2a_3 As Point3d = PolarPoint(tacka2, KUT90, 0.24)

                Dim acLine As Line

                ' First diagonal, from (0.30,-0.20) to (-0.30,0.20); together with the next line
                ' it forms an X between the two end points.
                acLine = New Line(tackal1, tackal2a_2)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                ' Second diagonal, from (0.30,0.20) to (-0.30,-0.20).
                acLine = New Line(tackal1_2, tackal2a)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                ' Right vertical bar at x = 0.30, from y = -0.24 to 0.24, slightly taller than the
                ' X it closes.
                acLine = New Line(tackal1_1, tackal1_3)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                ' Left vertical bar at x = -0.30, from y = -0.24 to 0.24.
                acLine = New Line(tackal2a_1, tackal2a_3)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                Dim objectId As ObjectId = acBlkTbl(acBlkTblRec.Name)

                ' Add a block reference
                Dim blkRef As New BlockReference(PocetnaTacka, objectId)
                ' The flag is reset before the drag, so only a value set during this drag decides
                ' whether the block is inserted.
                identifikator = 0
                blkRef.Rotation = ROTACIJA_OBJEKTA

                'Jig
                Dim myInstance As New Class_jig(blkRef)
                Dim myEditor As Editor = acDoc.Editor
                ' The jig moves the new reference interactively; its position after the drag
                ' becomes the insertion point.
                myEditor.Drag(myInstance)

                If identifikator = 1 Then

                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    ' An XData application name has to be registered in the RegAppTable before a
                    ' 1001 group can refer to it, so it is added on first use.
                    If acRegAppTbl.Has("VcadShema") = False Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    ' Eleven entries: the 1001 application name, then 1000 strings for
                    ' IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK, followed by seven "0"
                    ' placeholders.
                    Dim acXDataArray(10) As TypedValue
                    acXDataArray.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    acXDataArray.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    acXDataArray.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    acXDataArray.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 4)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 5)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 6)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 7)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 8)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 9)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 10)
                    Dim acRbXData As ResultBuffer = New ResultBuffer(acXDataArray)
                    blkRef.XData = acRbXData
                    'Location
                    blkRef.Position = New Point3d(blkRef.Position.X, blkRef.Position.Y, 0)
                    ' SetDatabaseDefaults runs before the Layer assignment, so the explicit
                    ' IME_LEJERA value replaces the default layer.
                    blkRef.SetDatabaseDefaults(acCurDb)
                    blkRef.Layer = IME_LEJERA

                    Dim acBlkTblRecSimbol As BlockTableRecord
                    acBlkTblRecSimbol = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                        OpenMode.ForWrite)
                    acBlkTblRecSimbol.Origin = PocetnaTacka
                    acBlkTblRecSimbol.AppendEntity(blkRef)
                    acTrans.AddNewlyCreatedDBObject(blkRef, True)
                    acTrans.Commit()
                    acRegAppTbl.Dispose()
                    acTrans.Dispose()
                Else
                    ' When the drag does not give identifikator = 1, the reference is never added
                    ' to the database, so it is disposed here.
                    blkRef.Dispose()
                End If
            Else
                ' This name is built exactly as it is when the definition is created, so the
                ' lookup finds the same block.
                Dim blkvalue As String = "Vcad" + NAREDBA + IME_LEJERA
                Dim objectId As ObjectId = acBlkTbl(blkvalue)

                Dim blkRef As New BlockReference(PocetnaTacka, objectId)
                identifikator = 0
                blkRef.Rotation = ROTACIJA_OBJEKTA

                'Jig
                Dim myInstance As New Class_jig(blkRef)
                Dim myEditor As Editor = acDoc.Editor
                myEditor.Drag(myInstance)

                If identifikator = 1 Then

                    Dim acRegAppTbl As RegAppTable
                    acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    If acRegAppTbl.Has("VcadShema") = False Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    Dim acXDataArray(10) As TypedValue
                    acXDataArray.SetValue(New TypedValue(1001, "VcadShema"), 0)
                    acXDataArray.SetValue(New TypedValue(1000, IME_OBJEKTA), 1)
                    acXDataArray.SetValue(New TypedValue(1000, PROFIL_OBJEKTA), 2)
                    acXDataArray.SetValue(New TypedValue(1000, RADNI_TLAK), 3)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 4)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 5)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 6)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 7)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 8)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 9)
                    acXDataArray.SetValue(New TypedValue(1000, "0"), 10)
                    Dim acRbXData As ResultBuffer = New ResultBuffer(acXDataArray)
                    blkRef.XData = acRbXData
                    'Location
                    blkRef.Position = New Point3d(blkRef.Position.X, blkRef.Position.Y, 0)
                    blkRef.SetDatabaseDefaults(acCurDb)
                    blkRef.Layer = IME_LEJERA

                    Dim acBlkTblRecSimbol As BlockTableRecord
                    acBlkTblRecSimbol = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                        OpenMode.ForWrite)
                    acBlkTblRecSimbol.AppendEntity(blkRef)
                    acTrans.AddNewlyCreatedDBObject(blkRef, True)
                    ' As in the creation branch, only an accepted drag commits; otherwise the
                    ' Using block ends the transaction without saving anything.
                    acTrans.Commit()
                    acRegAppTbl.Dispose()
                    acTrans.Dispose()
                Else
                    blkRef.Dispose()
                End If
            End If
        End Using
    End Sub
End Module
