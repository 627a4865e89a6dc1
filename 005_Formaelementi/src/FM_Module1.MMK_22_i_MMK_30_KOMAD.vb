' Inserts one block reference of a small symbol into the active drawing's model space. The symbol
' is two arcs, each joined to the origin by a line. MMK_22_KOMAD and MMK_30_KOMAD differ only in
' the angle constant, KUT22 or KUT30, that places the second arc. Both read module-level globals
' that must be set before the call: NAREDBA and IME_LEJERA name the block "Vcad" & NAREDBA &
' IME_LEJERA and set its layer, ROTACIJA_OBJEKTA turns it, and IME_OBJEKTA, PROFIL_OBJEKTA and
' RADNI_TLAK go into XData under "VcadShema". In a single transaction each procedure builds the
' block definition if the name is missing, drags a reference with Class_jig, and commits only when
' identifikator reads 1 afterwards.
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Teigha.Geometry
Imports Teigha.GraphicsSystem
Imports System.Math

''' <summary>
''' Module members are shared by every procedure here, so a value left by one call stays in place
''' for the next until something overwrites it.
''' </summary>
Module FM_Module1
#Region " define globalne variable "
    ''' <summary>
    ''' Written as XData slot 1, the first ASCII string, on each committed reference; this file only
    ''' reads it.
    ''' </summary>
    Public IME_OBJEKTA As String
    ''' <summary>
    ''' Written as XData slot 2, straight after IME_OBJEKTA.
    ''' </summary>
    Public PROFIL_OBJEKTA As String
    ''' <summary>
    ''' Copied to BlockReference.Rotation before the drag, so the preview already shows the turned
    ''' symbol; Rotation takes radians and the value is used unchanged.
    ''' </summary>
    Public ROTACIJA_OBJEKTA As Double
    ''' <summary>
    ''' Acceptance flag for the drag. Both procedures clear it to 0 before Editor.Drag and commit
    ''' only if it reads 1 afterwards; any other value leads to the discard branch.
    ''' </summary>
    Public identifikator As Integer
    ''' <summary>
    ''' Middle part of the block name "Vcad" &amp; NAREDBA &amp; IME_LEJERA; for NAREDBA = "A" and
    ''' IME_LEJERA = "B" the name is "VcadAB".
    ''' </summary>
    Public NAREDBA As String
    ''' <summary>
    ''' Used both as the block name suffix and as the layer name, so each layer gets its own
    ''' definition for a given NAREDBA; assigning a Layer name that is not in the layer table fails.
    ''' </summary>
    Public IME_LEJERA As String
    ''' <summary>
    ''' Written as XData slot 3, after PROFIL_OBJEKTA.
    ''' </summary>
    Public RADNI_TLAK As String
#End Region
#Region " define uglove "
#End Region
#Region " Define proceduru MMK_22_KOMAD "
    ''' <summary>
    ''' Builds and places the symbol with its second arc in the KUT22 direction. MMK_30_KOMAD uses
    ''' the same block name pattern, so for a given NAREDBA and IME_LEJERA whichever procedure
    ''' commits first defines the geometry that later calls of either one reuse.
    ''' </summary>
    Public Sub MMK_22_KOMAD()
        '---------------------------------------------------
        ' 		Bricscad
        '---------------------------------------------------
        Dim acDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        '-----------------------------------------------------------------
        '		Database
        '-----------------------------------------------------------------
        Dim acCurDb As Database
        ' All reads and writes below go through this database and the transaction started on it.
        acCurDb = acDoc.Database
        '-----------------------------------------------------------------
        '	 točka umetanja bloka
        '-----------------------------------------------------------------
        Dim pnt_blk As New Point3d(0.0, 0.0, 0.0)
        '-----------------------------------------------------------------
        '		Početak transakcije
        '-----------------------------------------------------------------
        Using myT As Transaction = acCurDb.TransactionManager.StartTransaction()
            '-----------------------------------------------------------------
            '		Tablica blokova
            '-----------------------------------------------------------------
            Dim acBlkTbl As BlockTable
            ' Opened for read; it is upgraded to write only in the branch that adds a definition,
            ' so inserting an existing block needs no write access to the table.
            acBlkTbl = myT.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
            '-----------------------------------------------------------------
            '	 		Provjera je li ime trenutnog bloka smješteno u bazu blokova
            '-----------------------------------------------------------------
            If Not acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) Then
                '-----------------------------------------------------------------
                '	 		Definiranje Block table record
                '-----------------------------------------------------------------
                Dim acBlkTblRec As BlockTableRecord
                '-----------------------------------------------------------------
                '	 		Omogućuje čitanje i pisanje u bazu blokova
                '-----------------------------------------------------------------
                acBlkTbl.UpgradeOpen()
                ' The record is named, made non-explodable and added to the table before any
                ' geometry goes in; from then on it lives or dies with myT, so a run that ends
                ' without Commit leaves no definition behind.
                acBlkTblRec = New BlockTableRecord()
                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' Explodable = False stops references to this block from being exploded back into
                ' their arcs and lines.
                acBlkTblRec.Explodable = False
                acBlkTbl.Add(acBlkTblRec)
                myT.AddNewlyCreatedDBObject(acBlkTblRec, True)
                '-----------------------------------------------------------------
                '	 		Definiranje točaka i entiteta
                '-----------------------------------------------------------------
                Dim crtaj_arc_1 As Arc
                Dim crtaj_arc_2 As Arc
                Dim start As Point3d = pnt_blk
                ' Each arc's centre lies at 0.3 and its line end at 0.15 along the same angle.
                ' Because 0.3 − 0.15 equals the 0.15 radius, the line end falls on the near side
                ' of that arc's circle, where line and arc meet.
                Dim arc_centar_1 As Point3d = PolarPoint(start, KUT180, 0.3)
                Dim arc_centar_2 As Point3d = PolarPoint(start, KUT22, 0.3)
                Dim arc_end As Point3d = PolarPoint(start, KUT22, 0.15)
                Dim arc_end_2 As Point3d = PolarPoint(start, KUT180, 0.15)
                ' Arc angles are radians and run counterclockwise, so 270 to 90 draws the half
                ' facing the origin; swapping them draws the far half. KUT90, KUT180, KUT270 and
                ' KUT22 hold radian values (FM_Module1.vb).
                crtaj_arc_1 = New Arc(arc_centar_1, 0.15, KUT270, KUT90)
                ' SetDatabaseDefaults gives the arc the database's current layer, colour and
                ' linetype. Unlike the two lines below, the arcs are not reassigned to IME_LEJERA
                ' afterwards.
                crtaj_arc_1.SetDatabaseDefaults(acCurDb)
                ' AppendEntity makes the definition own the arc, and AddNewlyCreatedDBObject ties
                ' it to myT, so it is kept on commit and dropped on abort.
                acBlkTblRec.AppendEntity(crtaj_arc_1)
                myT.AddNewlyCreatedDBObject(crtaj_arc_1, True)
                ' Both arc angles are shifted by KUT22, the same angle used to place this centre,
                ' so this arc keeps the orientation toward the origin that arc 1 has on the KUT180
                ' side.
                crtaj_arc_2 = New Arc(arc_centar_2, 0.15, KUT90 + KUT22, KUT270 + KUT22)
                crtaj_arc_2.SetDatabaseDefaults(acCurDb)
                acBlkTblRec.AppendEntity(crtaj_arc_2)
                myT.AddNewlyCreatedDBObject(crtaj_arc_2, True)
                Dim crtaj_line As Line
                ' The first line runs from the origin out to the KUT22-side arc and the second
                ' from the KUT180-side arc back to the origin, so both arms meet at the insertion
                ' point.
                crtaj_line = New Line(start, arc_end)
                crtaj_line.SetDatabaseDefaults(acCurDb)
                ' Layer is set after SetDatabaseDefaults because that call would put the line on
                ' the current layer.
                crtaj_line.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(crtaj_line)
                myT.AddNewlyCreatedDBObject(crtaj_line, True)
                ' Reusing crtaj_line is harmless because the first line is already owned by the
                ' block record.
                crtaj_line = New Line(arc_end_2, start)
                crtaj_line.SetDatabaseDefaults(acCurDb)
                crtaj_line.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(crtaj_line)
                myT.AddNewlyCreatedDBObject(crtaj_line, True)
                '-----------------------------------------------------------------
                '	 		Referenca na novi blok
                '-----------------------------------------------------------------
                Dim MyBlockDefnId As ObjectId
                ' The id is looked up by the name just added, so it refers to acBlkTblRec's entry
                ' in the table.
                MyBlockDefnId = acBlkTbl(acBlkTblRec.Name)
                Dim acBlkRef As BlockReference
                ' The geometry is built around (0,0,0), so pnt_blk is both the definition's base
                ' point and the reference's starting position; the final position is read back
                ' after Drag.
                acBlkRef = New BlockReference(pnt_blk, MyBlockDefnId)
                '-----------------------------------------------------------------
                '	 		Poziv komande za pomicanje Jig
                '-----------------------------------------------------------------
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim ptJig As New Class_jig(acBlkRef)
                Dim resultEditor As Bricscad.EditorInput.Editor = acDoc.Editor
                ' The PromptResult returned by Drag is not inspected; the outcome is taken from
                ' identifikator alone.
                resultEditor.Drag(ptJig)
                ' Commit branch: register the application name, attach XData, set Z and layer,
                ' then append the reference to model space.
                If identifikator = 1 Then

                    Dim acRegAppTbl As RegAppTable
                    ' Opened for read and upgraded only when "VcadShema" is missing, so the name
                    ' is registered once per drawing; XData naming an unregistered application is
                    ' rejected on assignment.
                    acRegAppTbl = myT.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As RegAppTableRecord
                        acRegAppTblRec = New RegAppTableRecord()
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        myT.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    ' The upper bound 10 gives 11 items. Slot 0 is the application name, which
                    ' must lead the XData; slots 1 to 3 carry the globals, and slots 4 to 10 each
                    ' hold "0", so every reference has the same layout.
                    Dim shemaPodatciFiguraRollerskew(10) As TypedValue
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim shemaRB = New ResultBuffer(shemaPodatciFiguraRollerskew)
                    ' Assigning XData replaces whatever "VcadShema" data the reference held. The
                    ' next step keeps the X and Y left after Drag and forces Z to 0, so (12.5, 4,
                    ' 3) becomes (12.5, 4, 0).
                    acBlkRef.XData = shemaRB
                    '-----------------------------------------------------------------
                    '	 		Postava Z koordinate točke umetanja na 0
                    '-----------------------------------------------------------------
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    '-----------------------------------------------------------------
                    '	 		Postava layer-a
                    '-----------------------------------------------------------------
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    ' SetDatabaseDefaults runs first because it would overwrite Layer with the
                    ' current layer; it does not touch the Rotation set before the drag.
                    acBlkRef.Layer = IME_LEJERA
                    '-----------------------------------------------------------------
                    '	 		Upis definirane točke umetanja u blok
                    '-----------------------------------------------------------------
                    Dim acBlkTblRecBlk As BlockTableRecord
                    ' Model space is opened for write inside myT, so inserting the reference
                    ' commits or aborts together with the new definition and RegApp record.
                    acBlkTblRecBlk = myT.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' In this branch the model-space record's Origin is also set to pnt_blk,
                    ' (0,0,0); the existing-block branch does not set it.
                    acBlkTblRecBlk.Origin = pnt_blk
                    '-----------------------------------------------------------------
                    '	 		Upis Bloka i stringa u bazu podataka
                    '-----------------------------------------------------------------
                    acBlkTblRecBlk.AppendEntity(acBlkRef)
                    myT.AddNewlyCreatedDBObject(acBlkRef, True)
                    ' Commit is what keeps the definition, any new RegApp record and the
                    ' reference.
                    myT.Commit()
                    acRegAppTbl.Dispose()
                    myT.Dispose()
                Else
                    ' A reference that was never appended is not owned by the database, so it is
                    ' disposed here. The transaction ends without Commit, so the definition
                    ' created above is rolled back too, and the next run builds it again.
                    acBlkRef.Dispose()
                End If
                '------------------------------------------------------------------------------
                '	 					Ako blok postoji u bazi podataka
                '------------------------------------------------------------------------------
            Else
                '----------------------------------------------------------------------
                '	 		Ime postojećeg bloka
                '----------------------------------------------------------------------
                Dim ime_bloka As String
                ' Same name formula as the Has test, which found it, so the indexer lookup below
                ' finds this name as well.
                ime_bloka = "Vcad" & NAREDBA & IME_LEJERA
                '----------------------------------------------------------------------
                '	 		Dohvat postojećeg bloka iz tablice blokova
                '----------------------------------------------------------------------
                Dim MyBlockDefnId As ObjectId
                ' The stored definition is reused as it is. Its arcs and lines are not redrawn, so
                ' changes to the geometry code do not affect drawings that already hold this block
                ' name.
                MyBlockDefnId = acBlkTbl(ime_bloka)
                Dim acBlkRef As BlockReference
                acBlkRef = New BlockReference(pnt_blk, MyBlockDefnId)
                '-----------------------------------------------------------------
                '	 		Poziv komande za pomicanje Jig
                '-----------------------------------------------------------------
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim ptJig As New Class_jig(acBlkRef)
                Dim resultEditor As Bricscad.EditorInput.Editor = acDoc.Editor
                ' As in the other branch, acceptance is read from identifikator rather than from
                ' Drag's return value.
                resultEditor.Drag(ptJig)
                If identifikator = 1 Then
                    '-----------------------------------------------------------------
                    '	 		Dohvat tablice registriranih aplikacija
                    '-----------------------------------------------------------------
                    Dim acRegAppTbl As RegAppTable
                    ' Same registration check as in the new-block branch; the first commit in a
                    ' drawing creates the "VcadShema" record.
                    acRegAppTbl = myT.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    '-----------------------------------------------------------------
                    '	 		Ako aplikacija nije registrirana odradi čitanje/pisanje
                    '-----------------------------------------------------------------
                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As RegAppTableRecord
                        acRegAppTblRec = New RegAppTableRecord()
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        myT.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    '-----------------------------------------------------------------
                    '	 		Definiranje XData strukture
                    '-----------------------------------------------------------------
                    Dim shemaPodatciFiguraRollerskew(10) As TypedValue
                    '-----------------------------------------------------------------
                    '	 		Upis XData podataka u tablicu
                    '-----------------------------------------------------------------
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim shemaRB = New ResultBuffer(shemaPodatciFiguraRollerskew)
                    ' Replaces any earlier "VcadShema" XData on this new reference before the Z
                    ' and layer steps.
                    acBlkRef.XData = shemaRB
                    '-----------------------------------------------------------------
                    '	 		Postava Z koordinate točke umetanja na 0
                    '-----------------------------------------------------------------
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    '-----------------------------------------------------------------
                    '	 		Postava layer-a
                    '-----------------------------------------------------------------
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    ' Set after SetDatabaseDefaults, for the same reason as in the new-block
                    ' branch.
                    acBlkRef.Layer = IME_LEJERA
                    '-----------------------------------------------------------------
                    '	 		Ubaci novo postojeći blok u bazu postojećih blokova
                    '-----------------------------------------------------------------
                    Dim acBlkTblRecBlk As BlockTableRecord
                    ' Unlike the new-block branch, model space Origin is left unchanged here.
                    acBlkTblRecBlk = myT.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acBlkTblRecBlk.AppendEntity(acBlkRef)
                    myT.AddNewlyCreatedDBObject(acBlkRef, True)
                    ' Only the reference and any new RegApp record are kept; the definition was
                    ' already there.
                    myT.Commit()
                    acRegAppTbl.Dispose()
                    myT.Dispose()
                Else
                    ' Discarding here leaves the drawing unchanged: the definition already
                    ' existed, and without Commit nothing else from myT is kept.
                    acBlkRef.Dispose()
                End If
            End If
        End Using
    End Sub
#End Region
#Region " Define proceduru MMK_30_KOMAD "
    ''' <summary>
    ''' Same flow as MMK_22_KOMAD, with KUT30 in place of KUT22 for the second centre, its line end
    ''' and its arc shift. Any change to the shared steps must be made in both procedures to keep
    ''' them alike.
    ''' </summary>
    Public Sub MMK_30_KOMAD()
        '---------------------------------------------------
        ' 		Bricscad
        '---------------------------------------------------
        Dim acDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        '-----------------------------------------------------------------
        '		Database
        '-----------------------------------------------------------------
        Dim acCurDb As Database
        acCurDb = acDoc.Database
        '-----------------------------------------------------------------
        '	 točka umetanja bloka
        '-----------------------------------------------------------------
        Dim pnt_blk As New Point3d(0.0, 0.0, 0.0)
        '-----------------------------------------------------------------
        '		Početak transakcije
        '-----------------------------------------------------------------
        Using myT As Transaction = acCurDb.TransactionManager.StartTransaction()
            '-----------------------------------------------------------------
            '		Tablica blokova
            '-----------------------------------------------------------------
            Dim acBlkTbl As BlockTable
            ' Read access is enough unless the definition has to be added below.
            acBlkTbl = myT.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
            '-----------------------------------------------------------------
            '	 		Provjera je li ime trenutnog bloka smješteno u bazu blokova
            '-----------------------------------------------------------------
            If Not acBlkTbl.Has("Vcad" & NAREDBA & IME_LEJERA) Then
                '-----------------------------------------------------------------
                '	 		Definiranje Block table record
                '-----------------------------------------------------------------
                Dim acBlkTblRec As BlockTableRecord
                '-----------------------------------------------------------------
                '	 		Omogućuje čitanje i pisanje u bazu blokova
                '-----------------------------------------------------------------
                acBlkTbl.UpgradeOpen()
                ' A definition created here under a name MMK_22_KOMAD has not yet used is what
                ' later calls of either procedure will reuse.
                acBlkTblRec = New BlockTableRecord()
                acBlkTblRec.Name = "Vcad" & NAREDBA & IME_LEJERA
                acBlkTblRec.Explodable = False
                acBlkTbl.Add(acBlkTblRec)
                myT.AddNewlyCreatedDBObject(acBlkTblRec, True)
                '-----------------------------------------------------------------
                '	 		Definiranje točaka i entiteta
                '-----------------------------------------------------------------
                Dim crtaj_arc_1 As Arc
                Dim crtaj_arc_2 As Arc
                Dim start As Point3d = pnt_blk
                Dim arc_centar_1 As Point3d = PolarPoint(start, KUT180, 0.3)
                ' KUT30 replaces KUT22 here, in the next line and in the arc angles below. The 0.3
                ' and 0.15 distances and the 0.15 radius are unchanged, so only the angle between
                ' the two arms differs.
                Dim arc_centar_2 As Point3d = PolarPoint(start, KUT30, 0.3)
                Dim arc_end As Point3d = PolarPoint(start, KUT30, 0.15)
                Dim arc_end_2 As Point3d = PolarPoint(start, KUT180, 0.15)
                ' Identical to MMK_22_KOMAD's first arc; the KUT180 side does not depend on the
                ' second angle.
                crtaj_arc_1 = New Arc(arc_centar_1, 0.15, KUT270, KUT90)
                crtaj_arc_1.SetDatabaseDefaults(acCurDb)
                acBlkTblRec.AppendEntity(crtaj_arc_1)
                myT.AddNewlyCreatedDBObject(crtaj_arc_1, True)
                ' Both angles are shifted by KUT30, matching the angle of this arc's centre, so
                ' the arc keeps the same orientation toward the origin as the other one.
                crtaj_arc_2 = New Arc(arc_centar_2, 0.15, KUT90 + KUT30, KUT270 + KUT30)
                crtaj_arc_2.SetDatabaseDefaults(acCurDb)
                acBlkTblRec.AppendEntity(crtaj_arc_2)
                myT.AddNewlyCreatedDBObject(crtaj_arc_2, True)
                Dim crtaj_line As Line
                ' Runs from the origin to the KUT30-side arc; the next line closes the KUT180 side
                ' back to the origin.
                crtaj_line = New Line(start, arc_end)
                crtaj_line.SetDatabaseDefaults(acCurDb)
                ' Assigned after SetDatabaseDefaults, which would otherwise leave the line on the
                ' current layer.
                crtaj_line.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(crtaj_line)
                myT.AddNewlyCreatedDBObject(crtaj_line, True)
                crtaj_line = New Line(arc_end_2, start)
                crtaj_line.SetDatabaseDefaults(acCurDb)
                crtaj_line.Layer = IME_LEJERA
                acBlkTblRec.AppendEntity(crtaj_line)
                myT.AddNewlyCreatedDBObject(crtaj_line, True)
                '-----------------------------------------------------------------
                '	 		Referenca na novi blok
                '-----------------------------------------------------------------
                Dim MyBlockDefnId As ObjectId
                ' Looked up by the name just added, so it refers to this new record.
                MyBlockDefnId = acBlkTbl(acBlkTblRec.Name)
                Dim acBlkRef As BlockReference
                acBlkRef = New BlockReference(pnt_blk, MyBlockDefnId)
                '-----------------------------------------------------------------
                '	 		Poziv komande za pomicanje Jig
                '-----------------------------------------------------------------
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim ptJig As New Class_jig(acBlkRef)
                Dim resultEditor As Bricscad.EditorInput.Editor = acDoc.Editor
                ' Drag's PromptResult is not read; identifikator decides the branch.
                resultEditor.Drag(ptJig)
                If identifikator = 1 Then

                    Dim acRegAppTbl As RegAppTable
                    ' "VcadShema" is registered at most once per drawing, since it is added only
                    ' when missing.
                    acRegAppTbl = myT.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As RegAppTableRecord
                        acRegAppTblRec = New RegAppTableRecord()
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        myT.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    ' Upper bound 10 gives 11 items, with the application name first as XData
                    ' requires, the three globals next and "0" in slots 4 to 10.
                    Dim shemaPodatciFiguraRollerskew(10) As TypedValue
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim shemaRB = New ResultBuffer(shemaPodatciFiguraRollerskew)
                    ' Attached before Z, layer and append, so the XData is already in place when
                    ' the reference joins model space.
                    acBlkRef.XData = shemaRB
                    '-----------------------------------------------------------------
                    '	 		Postava Z koordinate točke umetanja na 0
                    '-----------------------------------------------------------------
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    '-----------------------------------------------------------------
                    '	 		Postava layer-a
                    '-----------------------------------------------------------------
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    ' Comes after SetDatabaseDefaults, which would otherwise reset it to the
                    ' current layer.
                    acBlkRef.Layer = IME_LEJERA
                    '-----------------------------------------------------------------
                    '	 		Upis definirane točke umetanja u blok
                    '-----------------------------------------------------------------
                    Dim acBlkTblRecBlk As BlockTableRecord
                    ' Opened for write in myT, so the insertion shares the fate of the new
                    ' definition.
                    acBlkTblRecBlk = myT.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' As in MMK_22_KOMAD, only the new-block branch sets model space Origin to
                    ' (0,0,0).
                    acBlkTblRecBlk.Origin = pnt_blk
                    '-----------------------------------------------------------------
                    '	 		Upis Bloka i stringa u bazu podataka
                    '-----------------------------------------------------------------
                    acBlkTblRecBlk.AppendEntity(acBlkRef)
                    myT.AddNewlyCreatedDBObject(acBlkRef, True)
                    ' The single point where the new definition, the RegApp record and the
                    ' reference are kept.
                    myT.Commit()
                    acRegAppTbl.Dispose()
                    myT.Dispose()
                Else
                    ' The unappended reference is disposed; without Commit, the definition built
                    ' above is rolled back when the Using block ends.
                    acBlkRef.Dispose()
                End If
                '------------------------------------------------------------------------------
                '	 					Ako blok postoji u bazi podataka
                '------------------------------------------------------------------------------
            Else
                '----------------------------------------------------------------------
                '	 		Ime postojećeg bloka
                '----------------------------------------------------------------------
                Dim ime_bloka As String
                ' Same formula as the Has test, so the lookup below succeeds.
                ime_bloka = "Vcad" & NAREDBA & IME_LEJERA
                '----------------------------------------------------------------------
                '	 		Dohvat postojećeg bloka iz tablice blokova
                '----------------------------------------------------------------------
                Dim MyBlockDefnId As ObjectId
                ' The stored geometry is reused even if MMK_22_KOMAD created it under this name,
                ' in which case the second arm follows KUT22 rather than KUT30.
                MyBlockDefnId = acBlkTbl(ime_bloka)
                Dim acBlkRef As BlockReference
                acBlkRef = New BlockReference(pnt_blk, MyBlockDefnId)
                '-----------------------------------------------------------------
                '	 		Poziv komande za pomicanje Jig
                '-----------------------------------------------------------------
                identifikator = 0
                acBlkRef.Rotation = ROTACIJA_OBJEKTA
                Dim ptJig As New Class_jig(acBlkRef)
                Dim resultEditor As Bricscad.EditorInput.Editor = acDoc.Editor
                ' Only identifikator, not Drag's result, decides whether the reference is kept.
                resultEditor.Drag(ptJig)
                If identifikator = 1 Then
                    '-----------------------------------------------------------------
                    '	 		Dohvat tablice registriranih aplikacija
                    '-----------------------------------------------------------------
                    Dim acRegAppTbl As RegAppTable
                    ' Opened for read and upgraded only when the name must be added.
                    acRegAppTbl = myT.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                    '-----------------------------------------------------------------
                    '	 		Ako aplikacija nije registrirana odradi čitanje/pisanje
                    '-----------------------------------------------------------------
                    If Not acRegAppTbl.Has("VcadShema") Then
                        acRegAppTbl.UpgradeOpen()
                        Dim acRegAppTblRec As RegAppTableRecord
                        acRegAppTblRec = New RegAppTableRecord()
                        acRegAppTblRec.Name = "VcadShema"
                        acRegAppTbl.Add(acRegAppTblRec)
                        myT.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    '-----------------------------------------------------------------
                    '	 		Definiranje XData strukture
                    '-----------------------------------------------------------------
                    Dim shemaPodatciFiguraRollerskew(10) As TypedValue
                    '-----------------------------------------------------------------
                    '	 		Upis XData podataka u tablicu
                    '-----------------------------------------------------------------
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    ' Slots 1 to 3 carry IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK in the same
                    ' order as in every other branch here.
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    shemaPodatciFiguraRollerskew.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim shemaRB = New ResultBuffer(shemaPodatciFiguraRollerskew)
                    ' Replaces any "VcadShema" XData on the reference; the Z step that follows
                    ' keeps X and Y and sets Z to 0.
                    acBlkRef.XData = shemaRB
                    '-----------------------------------------------------------------
                    '	 		Postava Z koordinate točke umetanja na 0
                    '-----------------------------------------------------------------
                    acBlkRef.Position = New Point3d(acBlkRef.Position.X, acBlkRef.Position.Y, 0)
                    '-----------------------------------------------------------------
                    '	 		Postava layer-a
                    '-----------------------------------------------------------------
                    acBlkRef.SetDatabaseDefaults(acCurDb)
                    ' Set after SetDatabaseDefaults so the default layer does not replace it.
                    acBlkRef.Layer = IME_LEJERA
                    '-----------------------------------------------------------------
                    '	 		Ubaci novo postojeći blok u bazu postojećih blokova
                    '-----------------------------------------------------------------
                    Dim acBlkTblRecBlk As BlockTableRecord
                    ' Model space Origin is not set in this branch.
                    acBlkTblRecBlk = myT.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acBlkTblRecBlk.AppendEntity(acBlkRef)
                    myT.AddNewlyCreatedDBObject(acBlkRef, True)
                    ' Keeps the reference and any new RegApp record; the definition already
                    ' existed.
                    myT.Commit()
                    acRegAppTbl.Dispose()
                    myT.Dispose()
                Else
                    ' Nothing is kept: the reference was never appended and myT ends without
                    ' Commit.
                    acBlkRef.Dispose()
                End If
            End If
        End Using
    End Sub
#End Region
End Module
