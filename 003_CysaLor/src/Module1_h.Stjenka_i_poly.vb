' Draws a marker polyline in AutoCAD, removes earlier markers, looks up pipe wall thicknesses and
' computes polar points. CRTAJ_POLY first calls brisi_POLY, which removes earlier tagged entities.
' It then draws a two-vertex polyline from ZOOM1 to ZOOM2 and tags it with XData under the
' application name ElneVo_DIONICA. brisi_POLY finds entities by that same tag, so the name must
' stay identical in both methods. vrati_debljinu_stjenke_cijevi maps a diameter, a pipe material
' and a diameter kind (OD or ID) to a wall thickness returned as text. PolarPoint offsets a point
' along an angle in the XY plane.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices

Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Colors

Partial Module Module1_h




    ''' <summary>
    ''' Looks up a wall thickness by diameter kind, material and diameter, and returns d_stjenke as
    ''' text. Any combination without an entry, including a dn_id other than "OD" or "ID", gives
    ''' "0". trenutni_profil is a Double compared with string literals, so each literal is converted
    ''' to a number: 160.0 matches "160", but 160.5 matches nothing. Within each table the sizes are
    ''' distinct, so at most one assignment fires.
    ''' </summary>
    Public Function vrati_debljinu_stjenke_cijevi(ByVal trenutni_profil As Double, ByVal materijal_cijevi As String, ByVal dn_id As String) As String
        Dim d_stjenke As Double = 0
        If dn_id = "OD" Then
            ' Each listed OD material has its own table. A listed material with an unlisted size
            ' stays 0 instead of falling through to the Else table. For example, PP with 630
            ' returns "0", while an unlisted material with 630 returns 44.0.
            If materijal_cijevi = "PE-HD KOR" Or materijal_cijevi = "PP" Or materijal_cijevi = "PEHD" Or materijal_cijevi = "PE" Then
                If materijal_cijevi = "PE-HD KOR" Then
                    If trenutni_profil = "160" Then d_stjenke = 11.0
                    If trenutni_profil = "200" Then d_stjenke = 14.5
                    If trenutni_profil = "250" Then d_stjenke = 18.0
                    If trenutni_profil = "315" Then d_stjenke = 22.0
                    If trenutni_profil = "400" Then d_stjenke = 28.5
                    If trenutni_profil = "500" Then d_stjenke = 34.5
                    If trenutni_profil = "630" Then d_stjenke = 44.0
                    If trenutni_profil = "800" Then d_stjenke = 56.0
                    If trenutni_profil = "1000" Then d_stjenke = 74.5
                    If trenutni_profil = "1200" Then d_stjenke = 85.0
                End If
                If materijal_cijevi = "PP" Then
                    If trenutni_profil = "160" Then d_stjenke = 6.3
                    If trenutni_profil = "200" Then d_stjenke = 7.9
                    If trenutni_profil = "250" Then d_stjenke = 9.5
                    If trenutni_profil = "315" Then d_stjenke = 12.0
                    If trenutni_profil = "400" Then d_stjenke = 15.2
                    If trenutni_profil = "500" Then d_stjenke = 19.0
                End If
                ' PE and PEHD share one table. For example, OD, PE and 110 set 4.2, so the method
                ' returns 4.2 as text.
                If materijal_cijevi = "PE" Or materijal_cijevi = "PEHD" Then          'kop.vodovod
                    If trenutni_profil = "40" Then d_stjenke = 1.8
                    If trenutni_profil = "50" Then d_stjenke = 2.0
                    If trenutni_profil = "63" Then d_stjenke = 2.5
                    If trenutni_profil = "75" Then d_stjenke = 2.9
                    If trenutni_profil = "90" Then d_stjenke = 3.5
                    If trenutni_profil = "110" Then d_stjenke = 4.2
                    If trenutni_profil = "125" Then d_stjenke = 4.8
                    If trenutni_profil = "140" Then d_stjenke = 5.4
                    If trenutni_profil = "160" Then d_stjenke = 6.2
                    If trenutni_profil = "180" Then d_stjenke = 6.9
                    If trenutni_profil = "200" Then d_stjenke = 7.7
                    If trenutni_profil = "225" Then d_stjenke = 8.6
                    If trenutni_profil = "250" Then d_stjenke = 9.6
                    If trenutni_profil = "280" Then d_stjenke = 10.7
                    If trenutni_profil = "315" Then d_stjenke = 12.1
                    If trenutni_profil = "355" Then d_stjenke = 13.6
                    If trenutni_profil = "400" Then d_stjenke = 15.3
                    If trenutni_profil = "500" Then d_stjenke = 19.1
                    If trenutni_profil = "560" Then d_stjenke = 21.4
                    If trenutni_profil = "630" Then d_stjenke = 24.1
                End If
            Else
                ' Any OD material not named above uses the same values as the PE-HD KOR OD table.
                If trenutni_profil = "160" Then d_stjenke = 11.0
                If trenutni_profil = "200" Then d_stjenke = 14.5
                If trenutni_profil = "250" Then d_stjenke = 18.0
                If trenutni_profil = "315" Then d_stjenke = 22.0
                If trenutni_profil = "400" Then d_stjenke = 28.5
                If trenutni_profil = "500" Then d_stjenke = 34.5
                If trenutni_profil = "630" Then d_stjenke = 44.0
                If trenutni_profil = "800" Then d_stjenke = 56.0
                If trenutni_profil = "1000" Then d_stjenke = 74.5
                If trenutni_profil = "1200" Then d_stjenke = 85.0
            End If
        End If
        ' A material outside the five ID groups uses the Else table. PE-HD KOR has different
        ' values here than under OD: 400 gives 32.5 for ID but 28.5 for OD.
        If dn_id = "ID" Then
            If materijal_cijevi = "PE KOR" Or materijal_cijevi = "PP KOR" Or materijal_cijevi = "PVC" Or materijal_cijevi = "BC" Or materijal_cijevi = "PE-HD KOR" Or materijal_cijevi = "GRP" Then
                ' GRP covers the widest size range, and some neighbouring sizes share a thickness;
                ' 400 and 450 both give 13.0.
                If materijal_cijevi = "GRP" Then
                    If trenutni_profil = "150" Then d_stjenke = 6.0
                    If trenutni_profil = "200" Then d_stjenke = 7.0
                    If trenutni_profil = "250" Then d_stjenke = 9.0
                    If trenutni_profil = "300" Then d_stjenke = 10.0
                    If trenutni_profil = "350" Then d_stjenke = 12.0
                    If trenutni_profil = "400" Then d_stjenke = 13.0
                    If trenutni_profil = "450" Then d_stjenke = 13.0
                    If trenutni_profil = "500" Then d_stjenke = 14.0
                    If trenutni_profil = "550" Then d_stjenke = 15.0
                    If trenutni_profil = "600" Then d_stjenke = 17.0
                    If trenutni_profil = "650" Then d_stjenke = 17.0
                    If trenutni_profil = "700" Then d_stjenke = 19.0
                    If trenutni_profil = "750" Then d_stjenke = 20.0
                    If trenutni_profil = "800" Then d_stjenke = 21.0
                    If trenutni_profil = "860" Then d_stjenke = 22.0
                    If trenutni_profil = "900" Then d_stjenke = 24.0
                    If trenutni_profil = "960" Then d_stjenke = 25.0
                    If trenutni_profil = "1000" Then d_stjenke = 26.0
                    If trenutni_profil = "1100" Then d_stjenke = 28.0
                    If trenutni_profil = "1200" Then d_stjenke = 31.0
                    If trenutni_profil = "1280" Then d_stjenke = 33.0
                    If trenutni_profil = "1350" Then d_stjenke = 34.0
                    If trenutni_profil = "1400" Then d_stjenke = 36.0
                    If trenutni_profil = "1500" Then d_stjenke = 38.0
                    If trenutni_profil = "1535" Then d_stjenke = 39.0
                    If trenutni_profil = "1600" Then d_stjenke = 41.0
                    If trenutni_profil = "1720" Then d_stjenke = 44.0
                    If trenutni_profil = "1800" Then d_stjenke = 46.0
                    If trenutni_profil = "1940" Then d_stjenke = 49.0
                    If trenutni_profil = "2000" Then d_stjenke = 51.0
                    If trenutni_profil = "2160" Then d_stjenke = 54.0
                    If trenutni_profil = "2200" Then d_stjenke = 56.0
                    If trenutni_profil = "2400" Then d_stjenke = 60.0
                    If trenutni_profil = "2555" Then d_stjenke = 64.0
                    If trenutni_profil = "3000" Then d_stjenke = 74.0
                    If trenutni_profil = "3270" Then d_stjenke = 85.0
                    If trenutni_profil = "3600" Then d_stjenke = 89.0
                End If
                If materijal_cijevi = "PE-HD KOR" Then
                    If trenutni_profil = "250" Then d_stjenke = 19.0
                    If trenutni_profil = "300" Then d_stjenke = 24.5
                    If trenutni_profil = "400" Then d_stjenke = 32.5
                End If
                If materijal_cijevi = "PP KOR" Or materijal_cijevi = "PE KOR" Then
                    If trenutni_profil = "200" Then d_stjenke = 12.85
                    If trenutni_profil = "250" Then d_stjenke = 16.45
                    If trenutni_profil = "300" Then d_stjenke = 19.7
                    If trenutni_profil = "400" Then d_stjenke = 26.3
                    If trenutni_profil = "500" Then d_stjenke = 32.85
                    If trenutni_profil = "600" Then d_stjenke = 39.45
                    If trenutni_profil = "800" Then d_stjenke = 53.15
                    If trenutni_profil = "1000" Then d_stjenke = 67.15
                End If
                If materijal_cijevi = "PVC" Then
                    If trenutni_profil = "100" Then d_stjenke = 3.2
                    If trenutni_profil = "125" Then d_stjenke = 3.7
                    If trenutni_profil = "150" Then d_stjenke = 4.7
                    If trenutni_profil = "200" Then d_stjenke = 5.9
                    If trenutni_profil = "250" Then d_stjenke = 7.3
                    If trenutni_profil = "300" Then d_stjenke = 9.2
                    If trenutni_profil = "400" Then d_stjenke = 11.7
                    If trenutni_profil = "500" Then d_stjenke = 12.3
                End If
                If materijal_cijevi = "BC" Then
                    If trenutni_profil = "300" Then d_stjenke = 65.0
                    If trenutni_profil = "400" Then d_stjenke = 75.0
                    If trenutni_profil = "500" Then d_stjenke = 85.0
                    If trenutni_profil = "600" Then d_stjenke = 100.0
                    If trenutni_profil = "800" Then d_stjenke = 130.0
                    If trenutni_profil = "1000" Then d_stjenke = 160.0
                    If trenutni_profil = "1200" Then d_stjenke = 190.0
                    If trenutni_profil = "1400" Then d_stjenke = 220.0
                End If
            Else
                ' Sizes missing from this default ID table, such as 150 or 350, leave the result
                ' at 0.
                If trenutni_profil = "200" Then d_stjenke = 14.5
                If trenutni_profil = "250" Then d_stjenke = 18.0
                If trenutni_profil = "300" Then d_stjenke = 22.0
                If trenutni_profil = "400" Then d_stjenke = 28.5
                If trenutni_profil = "500" Then d_stjenke = 34.5
                If trenutni_profil = "600" Then d_stjenke = 44.0
                If trenutni_profil = "800" Then d_stjenke = 56.0
                If trenutni_profil = "1000" Then d_stjenke = 74.5
            End If
        End If
        ' Double.ToString without a format provider follows the current culture, so the decimal
        ' separator in a value such as 14.5 depends on regional settings.
        vrati_debljinu_stjenke_cijevi = d_stjenke.ToString()
    End Function

    ''' <summary>
    ''' Draws a straight polyline from ZOOM1 to ZOOM2 in the current space with the given constant
    ''' width and color index. It then tags the polyline with XData and brings it to the front of
    ''' the draw order.
    ''' </summary>
    Public Sub CRTAJ_POLY(ByVal SIRINA_POLY As Double, ByVal BOJA_POLY As Int32)
        Dim doc_akt As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc_akt.Database
        'ako ima već ovih selektiranih poly-a, ovdje se brišu
        brisi_POLY()
        ' brisi_POLY runs its own lock and transaction and commits before this transaction starts,
        ' so the erase stays done even if drawing below fails.
        Using dokum_lock As DocumentLock = doc_akt.LockDocument 'open AutoCAD document 
            Using transakcija As Transaction = db.TransactionManager.StartTransaction
                Try
                    Dim blok_tablica_rekord As BlockTableRecord
                    ' CurrentSpaceId puts the polyline in whichever space, model or paper, is
                    ' active at the time.
                    blok_tablica_rekord = TryCast(transakcija.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                    ' Converting ZOOM1 and ZOOM2 with this XY plane drops their Z values; the
                    ' vertices lie at the elevation of 0 set below.
                    Dim ravnina As Plane = New Plane(Point3d.Origin, Vector3d.ZAxis)

                    Dim pline_kolekcija As Point3dCollection = New Point3dCollection
                    Dim pline As Polyline = New Polyline
                    pline.SetDatabaseDefaults(db)
                    pline.ColorIndex = BOJA_POLY
                    'zadani points za poly
                    Dim t1 As Point3d = ZOOM1
                    pline_kolekcija.Add(t1)             'prva točka
                    t1 = ZOOM2
                    pline_kolekcija.Add(t1)
                    Dim i As Int32 = 0
                    'nova naredba za crtanje polyline-a

                    For i = 0 To 1
                        ' Each pass adds one vertex with bulge 0.0, a straight segment, and gives
                        ' it the same start and end width, so the line has a constant width.
                        pline.AddVertexAt(i, pline_kolekcija(i).Convert2d(ravnina), 0.0, 0.0, 0.0)
                        pline.SetStartWidthAt(i, SIRINA_POLY)
                        pline.SetEndWidthAt(i, SIRINA_POLY)
                    Next

                    pline.Closed = False      'nije zatvorena poly linija
                    pline.Elevation = 0.0    'postavka od koje "ravnine" se zadaju x,y tocke

                    ' The polyline must be appended to the space and registered with the
                    ' transaction before the commit, or it is not saved in the drawing.
                    Dim id_pline As ObjectId = blok_tablica_rekord.AppendEntity(pline)
                    transakcija.AddNewlyCreatedDBObject(pline, True)

                    ' Creates a registered application
                    Dim regAppTbl As RegAppTable = transakcija.GetObject(db.RegAppTableId, OpenMode.ForRead)

                    ' XData can only be attached under an application name that exists in the
                    ' RegAppTable. The name is therefore added once per drawing, and the table is
                    ' upgraded to write only when the record is missing.
                    If regAppTbl.Has("ElneVo_DIONICA") = False Then
                        regAppTbl.UpgradeOpen()
                        Dim regAppTblRcd As New RegAppTableRecord
                        regAppTblRcd.Name = "ElneVo_DIONICA"
                        regAppTbl.Add(regAppTblRcd)
                        transakcija.AddNewlyCreatedDBObject(regAppTblRcd, True)
                    End If

                    'Creates a ResultBuffer
                    Dim rb(1) As TypedValue
                    ' Group code 1001 carries the application name that brisi_POLY filters on;
                    ' code 1000 adds the string value "0".
                    rb.SetValue(New TypedValue(1001, "ElneVo_DIONICA"), 0)
                    rb.SetValue(New TypedValue(1000, "0"), 1)

                    Dim rbList As New ResultBuffer(rb)

                    'Sets the XData on the polyline
                    pline.XData = rbList
                    ' get the draworder table:
                    Dim dot As DrawOrderTable
                    ' MoveToTop puts the new polyline last in the draw order of the current space,
                    ' so it is shown above the other entities there.
                    dot = CType(transakcija.GetObject(blok_tablica_rekord.DrawOrderTableId, OpenMode.ForWrite),  _
                      DrawOrderTable)
                    Dim idColl As ObjectIdCollection = New ObjectIdCollection
                    idColl.Add(id_pline)            'ovo samo poly 
                    dot.MoveToTop(idColl)           ' moving it to top; 
                    'id_pline je sad shownOrder na kraju, na vrhu je

                Catch ex As System.Exception
                    'do nothing
                End Try       ' ja to stavljam nakon ovog catcha
                ' Commit sits outside the Try, so an exception in any step above is swallowed.
                ' Whatever was done before that step is still committed.
                transakcija.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Erases every entity that SelectAll returns for the ElneVo_DIONICA XData filter, which is the
    ''' tag that CRTAJ_POLY attaches.
    ''' </summary>
    Public Sub brisi_POLY()
        Dim doc_akt As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc_akt.Database
        Using dokum_lock As DocumentLock = doc_akt.LockDocument 'open AutoCAD document with write permission
            Using transakcija As Transaction = db.TransactionManager.StartTransaction

                Dim idc As ObjectIdCollection = New ObjectIdCollection
                Dim tv_filter(0) As TypedValue
                tv_filter.SetValue(New TypedValue(1001, "ElneVo_DIONICA"), 0)
                Dim SF As SelectionFilter = New SelectionFilter(tv_filter)
                Dim objedit As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                ' When nothing matches, Status is not OK and nothing is erased; the transaction
                ' still commits with no changes.
                Dim psr As PromptSelectionResult = objedit.SelectAll(SF)
                If psr.Status = PromptStatus.OK Then
                    Dim sset As SelectionSet = psr.Value        'imamo sve objekte koje ispunjavaju uvjete iz SF selection filtera
                    idc = New ObjectIdCollection(sset.GetObjectIds())
                    For Each eid As Object In idc
                        ' Each entity is opened for write because Erase modifies it.
                        Dim obj As Entity = CType(transakcija.GetObject(eid, OpenMode.ForWrite), Entity)
                        obj.Erase()
                    Next
                End If
                transakcija.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns pPt moved dDist along angle dAng, measured in radians from the X axis, keeping Z.
    ''' For example, (1,1,5) with angle 0 and distance 2 gives (3,1,5). With no As clause, the
    ''' result is typed Object.
    ''' </summary>
    Public Function PolarPoint(ByVal pPt As Point3d, ByVal dAng As Double, ByVal dDist As Double)
        Return New Point3d(pPt.X + dDist * Math.Cos(dAng), pPt.Y + dDist * Math.Sin(dAng), pPt.Z)
    End Function


End Module
