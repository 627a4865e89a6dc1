' Returns the terrain height under a plan point by finding which 3DFACE on layer CP_UREDENI_TEREN
' covers the point in plan, then evaluating that face's plane at the point's X and Y. The face
' vertices are cached in shared lists that are rebuilt only when the active drawing's name differs
' from the one stored in ime_dwga_3d_UT. Later calls for the same drawing reuse the cache without
' reading the database. The first face that contains the point and has a non-vertical plane gives
' the answer, rounded to two decimals. If no face qualifies, 0 is returned.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Runtime

Imports Teigha.Geometry
Imports BrxApp = Bricscad.ApplicationServices.Application
Imports Bricscad.Runtime
Imports System.Windows.Forms

Imports Teigha.Colors
Imports Bricscad.Colors
Imports Newtonsoft.Json


Imports Bricscad

Partial Public Class Class_tri
    Public Shared Function visina_uredenog_terena_3d(ByVal tocka_interesa As Point3d) As Double
        ''pomocu face objekata 3Dface
        ''DWG Bricscad

        Dim tocka_interesa_2d As New Point2d(tocka_interesa.X, tocka_interesa.Y)
        Dim tocka_kota As Double = 0

        Dim acDoc As Document = BrxApp.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim ed As Editor = acDoc.Editor


        Dim x1_2d, y1_2d, x2_2d, y2_2d, x3_2d, y3_2d, z1_3d, z2_3d, z3_3d As Double



        ' The cache is keyed only by document name, so faces edited in the same drawing are not
        ' picked up until another drawing has been active.
        If acDoc.Name <> ime_dwga_3d_UT Then
            ' The name is stored before the selection runs. If no faces are found, later calls for
            ' this drawing take the cached branch with empty lists and return 0.
            ime_dwga_3d_UT = acDoc.Name

            ' The three lists are parallel: index i in each holds vertex 0, 1 and 2 of the same
            ' face, so they must always be cleared and filled together.
            lista_UT_point1_3d.Clear()
            lista_UT_point2_3d.Clear()
            lista_UT_point3_3d.Clear()

            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction

                Dim acBlkTbl = DirectCast(acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead, False), BlockTable)

                Dim acBlkTblRec = DirectCast(acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead, False), BlockTableRecord)

                ' Both filter entries must match, so only 3DFACE entities on that layer are
                ' selected. SelectAll needs no user picking.
                Dim acSSFtrVls(1) As TypedValue
                acSSFtrVls.SetValue(New TypedValue(DxfCode.LayerName, "CP_UREDENI_TEREN"), 0)
                acSSFtrVls.SetValue(New TypedValue(DxfCode.Start, "3DFACE"), 1)
                Dim acSelFtr As New SelectionFilter(acSSFtrVls)
                Dim acEd As Editor = BrxApp.DocumentManager.MdiActiveDocument.Editor
                Dim acSSPrompt As PromptSelectionResult = acEd.SelectAll(acSelFtr)

                ' With no matching faces the height falls back to 0.
                If acSSPrompt.Status <> PromptStatus.OK Then
                    acTrans.Dispose()
                    Return tocka_kota
                End If

                If acSSPrompt.Status = PromptStatus.OK Then
                    Dim acSSet As SelectionSet = acSSPrompt.Value
                    Dim acIdArr As ObjectIdCollection = New ObjectIdCollection(acSSet.GetObjectIds())
                    Dim aNewObj As Object

                    For Each aNewObj In acIdArr
                        Dim acEnt As Entity = acTrans.GetObject(aNewObj, OpenMode.ForRead)
                        provjera_SP_lejera(acEnt.Layer)

                        ' Only the first three vertices are read, so a four-sided 3DFACE
                        ' contributes just the triangle formed by vertices 0, 1 and 2.
                        If TypeOf acEnt Is Face Then
                            Dim face As Face = DirectCast(acEnt, Face)

                            lista_UT_point1_3d.Add(New Point3d(face.GetVertexAt(0).X, face.GetVertexAt(0).Y, face.GetVertexAt(0).Z))
                            lista_UT_point2_3d.Add(New Point3d(face.GetVertexAt(1).X, face.GetVertexAt(1).Y, face.GetVertexAt(1).Z))
                            lista_UT_point3_3d.Add(New Point3d(face.GetVertexAt(2).X, face.GetVertexAt(2).Y, face.GetVertexAt(2).Z))
                        End If
                    Next



                End If

                acTrans.Commit()
            End Using

            ' Tests each cached triangle in order. The loop leaves at the first hit, so where
            ' faces overlap in plan, the earliest selected face wins.
            For il = 0 To lista_UT_point1_3d.Count - 1
                x1_2d = lista_UT_point1_3d(il).X
                y1_2d = lista_UT_point1_3d(il).Y
                z1_3d = lista_UT_point1_3d(il).Z
                Dim p1 As New Point2d(x1_2d, y1_2d)

                x2_2d = lista_UT_point2_3d(il).X
                y2_2d = lista_UT_point2_3d(il).Y
                z2_3d = lista_UT_point2_3d(il).Z
                Dim p2 As New Point2d(x2_2d, y2_2d)

                x3_2d = lista_UT_point3_3d(il).X
                y3_2d = lista_UT_point3_3d(il).Y
                z3_3d = lista_UT_point3_3d(il).Z
                Dim p3 As New Point2d(x3_2d, y3_2d)

                Dim Kut1, Kut2, Kut3 As Double
                ' These are plan directions in radians from the point of interest to each vertex,
                ' measured from the X axis.
                Kut1 = tocka_interesa_2d.GetVectorTo(p1).Angle
                Kut2 = tocka_interesa_2d.GetVectorTo(p2).Angle
                Kut3 = tocka_interesa_2d.GetVectorTo(p3).Angle

                Dim Razmak_kuteva1, Razmak_kuteva2, Razmak_kuteva3 As Double

                Dim razmak_kut_max_1, razmak_kut_max_2, razmak_kut_max_3 As Double

                razmak_kut_max_1 = 0
                razmak_kut_max_2 = 0
                razmak_kut_max_3 = 0


                ' These three blocks sort the angles into largest (razmak_kut_max_1), middle
                ' (razmak_kut_max_2) and smallest (razmak_kut_max_3) using strict comparisons.
                If Kut1 > Kut2 And Kut1 > Kut3 Then razmak_kut_max_1 = Kut1
                If Kut2 > Kut1 And Kut2 > Kut3 Then razmak_kut_max_1 = Kut2
                If Kut3 > Kut2 And Kut3 > Kut1 Then razmak_kut_max_1 = Kut3

                If Kut1 < Kut2 And Kut1 < Kut3 Then razmak_kut_max_3 = Kut1
                If Kut2 < Kut1 And Kut2 < Kut3 Then razmak_kut_max_3 = Kut2
                If Kut3 < Kut2 And Kut3 < Kut1 Then razmak_kut_max_3 = Kut3

                If Kut1 > Kut2 And Kut1 < Kut3 Or Kut1 < Kut2 And Kut1 > Kut3 Then razmak_kut_max_2 = Kut1
                If Kut2 > Kut1 And Kut2 < Kut3 Or Kut2 < Kut1 And Kut2 > Kut3 Then razmak_kut_max_2 = Kut2
                If Kut3 > Kut2 And Kut3 < Kut1 Or Kut3 < Kut2 And Kut3 > Kut1 Then razmak_kut_max_2 = Kut3

                ' The three gaps between neighbouring directions, including the wrap-around gap
                ' through 2π, always add up to one full turn.
                Razmak_kuteva1 = razmak_kut_max_1 - razmak_kut_max_2
                Razmak_kuteva2 = razmak_kut_max_2 - razmak_kut_max_3
                Razmak_kuteva3 = 6.28318531 - razmak_kut_max_1 + razmak_kut_max_3

                ' The point lies inside the triangle in plan when no gap between vertex directions
                ' reaches about half a turn. The threshold 3.15904595 is slightly above π, so a
                ' point lying on an edge, where one gap equals π, still passes. Example: angles
                ' 0.5, 2.0 and 4.0 give gaps 2.0, 1.5 and 2.78, so the point is inside. Angles
                ' 0.5, 1.0 and 2.0 give gaps 1.0, 0.5 and 4.78, so it is outside.
                If Razmak_kuteva1 < 3.15904595 And Razmak_kuteva2 < 3.15904595 And Razmak_kuteva3 < 3.15904595 Then

                    Dim pnt1_ok, pnt2_ok, pnt3_ok As Point3d
                    pnt1_ok = New Point3d(x1_2d, y1_2d, z1_3d)
                    pnt2_ok = New Point3d(x2_2d, y2_2d, z2_3d)
                    pnt3_ok = New Point3d(x3_2d, y3_2d, z3_3d)


                    Dim a1_pl, b1_pl, c1_pl, d1_pl, x_usporedni As Double
                    a1_pl = 0
                    b1_pl = 0
                    c1_pl = 0
                    d1_pl = 0
                    x_usporedni = 0
                    ' x_usporedni, z_usporedni and y_usporedni are the X, Y and Z components of
                    ' the cross product (p2 − p1) × (p3 − p1), which is the face's normal vector.
                    a1_pl = pnt2_ok.Y - pnt1_ok.Y
                    b1_pl = pnt3_ok.Z - pnt1_ok.Z
                    c1_pl = pnt2_ok.Z - pnt1_ok.Z
                    d1_pl = pnt3_ok.Y - pnt1_ok.Y
                    x_usporedni = (a1_pl * b1_pl) - (c1_pl * d1_pl)

                    Dim a2_pl, b2_pl, c2_pl, d2_pl, z_usporedni As Double
                    a2_pl = 0
                    b2_pl = 0
                    c2_pl = 0
                    d2_pl = 0
                    z_usporedni = 0
                    a2_pl = pnt2_ok.X - pnt1_ok.X
                    b2_pl = pnt3_ok.Z - pnt1_ok.Z
                    c2_pl = pnt2_ok.Z - pnt1_ok.Z
                    d2_pl = pnt3_ok.X - pnt1_ok.X
                    z_usporedni = (-1 * (a2_pl * b2_pl)) + (c2_pl * d2_pl)

                    Dim a_pl, b_pl, c_pl, d_pl, y_usporedni As Double
                    a_pl = 0
                    b_pl = 0
                    c_pl = 0
                    d_pl = 0
                    y_usporedni = 0
                    a_pl = pnt2_ok.X - pnt1_ok.X
                    b_pl = pnt3_ok.Y - pnt1_ok.Y
                    c_pl = pnt2_ok.Y - pnt1_ok.Y
                    d_pl = pnt3_ok.X - pnt1_ok.X
                    y_usporedni = (a_pl * b_pl) - (c_pl * d_pl)

                    ' All three parts are zero only when the vertices are collinear or coincide in
                    ' 3D. The Z part alone is zero when the vertices are collinear in plan. In
                    ' both cases no height follows from this face and the next face is tried.
                    If y_usporedni = 0 Then
                        Continue For

                    End If


                    Dim d_ravnine_pl As Double
                    d_ravnine_pl = 0
                    ' Solves the plane equation nx(x − x1) + ny(y − y1) + nz(z − z1) = 0 for z.
                    ' Example: p1 = (0,0,0), p2 = (10,0,10), p3 = (0,10,0) give a normal of (−100,
                    ' 0, 100). For the point (2,3), d = 200, and the height is 200 / 100 + 0 = 2.
                    d_ravnine_pl = -((x_usporedni * (tocka_interesa.X - pnt1_ok.X)) + (z_usporedni * (tocka_interesa.Y - pnt1_ok.Y)))
                    tocka_kota = (d_ravnine_pl / y_usporedni) + pnt1_ok.Z
                    ' The result is rounded to two decimals before it is returned.
                    tocka_kota = Math.Round(tocka_kota, 2)

                    ' Returning here ends the search, so later faces are never evaluated once one
                    ' covers the point.
                    Return tocka_kota

                End If


            Next

        Else 'provjera ISTE DWG

            ' The cached branch runs the same inside test and plane evaluation on the vertices
            ' already stored for this drawing. Any change to the calculation must be made in both
            ' branches.
            For il = 0 To lista_UT_point1_3d.Count - 1
                x1_2d = lista_UT_point1_3d(il).X
                y1_2d = lista_UT_point1_3d(il).Y
                z1_3d = lista_UT_point1_3d(il).Z
                Dim p1 As New Point2d(x1_2d, y1_2d)

                x2_2d = lista_UT_point2_3d(il).X
                y2_2d = lista_UT_point2_3d(il).Y
                z2_3d = lista_UT_point2_3d(il).Z
                Dim p2 As New Point2d(x2_2d, y2_2d)

                x3_2d = lista_UT_point3_3d(il).X
                y3_2d = lista_UT_point3_3d(il).Y
                z3_3d = lista_UT_point3_3d(il).Z
                Dim p3 As New Point2d(x3_2d, y3_2d)

                Dim Kut1, Kut2, Kut3 As Double
                Kut1 = tocka_interesa_2d.GetVectorTo(p1).Angle
                Kut2 = tocka_interesa_2d.GetVectorTo(p2).Angle
                Kut3 = tocka_interesa_2d.GetVectorTo(p3).Angle

                Dim Razmak_kuteva1, Razmak_kuteva2, Razmak_kuteva3 As Double

                Dim razmak_kut_max_1, razmak_kut_max_2, razmak_kut_max_3 As Double

                razmak_kut_max_1 = 0
                razmak_kut_max_2 = 0
                razmak_kut_max_3 = 0


                If Kut1 > Kut2 And Kut1 > Kut3 Then razmak_kut_max_1 = Kut1
                If Kut2 > Kut1 And Kut2 > Kut3 Then razmak_kut_max_1 = Kut2
                If Kut3 > Kut2 And Kut3 > Kut1 Then razmak_kut_max_1 = Kut3

                If Kut1 < Kut2 And Kut1 < Kut3 Then razmak_kut_max_3 = Kut1
                If Kut2 < Kut1 And Kut2 < Kut3 Then razmak_kut_max_3 = Kut2
                If Kut3 < Kut2 And Kut3 < Kut1 Then razmak_kut_max_3 = Kut3

                If Kut1 > Kut2 And Kut1 < Kut3 Or Kut1 < Kut2 And Kut1 > Kut3 Then razmak_kut_max_2 = Kut1
                If Kut2 > Kut1 And Kut2 < Kut3 Or Kut2 < Kut1 And Kut2 > Kut3 Then razmak_kut_max_2 = Kut2
                If Kut3 > Kut2 And Kut3 < Kut1 Or Kut3 < Kut2 And Kut3 > Kut1 Then razmak_kut_max_2 = Kut3

                Razmak_kuteva1 = razmak_kut_max_1 - razmak_kut_max_2
                Razmak_kuteva2 = razmak_kut_max_2 - razmak_kut_max_3
                Razmak_kuteva3 = 6.28318531 - razmak_kut_max_1 + razmak_kut_max_3

                ' This uses the same half-turn gap test as the first branch. An empty cache skips
                ' the loop entirely.
                If Razmak_kuteva1 < 3.15904595 And Razmak_kuteva2 < 3.15904595 And Razmak_kuteva3 < 3.15904595 Then

                    Dim pnt1_ok, pnt2_ok, pnt3_ok As Point3d
                    pnt1_ok = New Point3d(x1_2d, y1_2d, z1_3d)
                    pnt2_ok = New Point3d(x2_2d, y2_2d, z2_3d)
                    pnt3_ok = New Point3d(x3_2d, y3_2d, z3_3d)


                    Dim a1_pl, b1_pl, c1_pl, d1_pl, x_usporedni As Double
                    a1_pl = 0
                    b1_pl = 0
                    c1_pl = 0
                    d1_pl = 0
                    x_usporedni = 0
                    a1_pl = pnt2_ok.Y - pnt1_ok.Y
                    b1_pl = pnt3_ok.Z - pnt1_ok.Z
                    c1_pl = pnt2_ok.Z - pnt1_ok.Z
                    d1_pl = pnt3_ok.Y - pnt1_ok.Y
                    x_usporedni = (a1_pl * b1_pl) - (c1_pl * d1_pl)

                    Dim a2_pl, b2_pl, c2_pl, d2_pl, z_usporedni As Double
                    a2_pl = 0
                    b2_pl = 0
                    c2_pl = 0
                    d2_pl = 0
                    z_usporedni = 0
                    a2_pl = pnt2_ok.X - pnt1_ok.X
                    b2_pl = pnt3_ok.Z - pnt1_ok.Z
                    c2_pl = pnt2_ok.Z - pnt1_ok.Z
                    d2_pl = pnt3_ok.X - pnt1_ok.X
                    z_usporedni = (-1 * (a2_pl * b2_pl)) + (c2_pl * d2_pl)

                    Dim a_pl, b_pl, c_pl, d_pl, y_usporedni As Double
                    a_pl = 0
                    b_pl = 0
                    c_pl = 0
                    d_pl = 0
                    y_usporedni = 0
                    a_pl = pnt2_ok.X - pnt1_ok.X
                    b_pl = pnt3_ok.Y - pnt1_ok.Y
                    c_pl = pnt2_ok.Y - pnt1_ok.Y
                    d_pl = pnt3_ok.X - pnt1_ok.X
                    y_usporedni = (a_pl * b_pl) - (c_pl * d_pl)

                    ' A face whose vertices are collinear in plan gives no height, so the search
                    ' moves on to the next face.
                    If y_usporedni = 0 Then
                        Continue For

                    End If


                    Dim d_ravnine_pl As Double
                    d_ravnine_pl = 0
                    d_ravnine_pl = -((x_usporedni * (tocka_interesa.X - pnt1_ok.X)) + (z_usporedni * (tocka_interesa.Y - pnt1_ok.Y)))
                    tocka_kota = (d_ravnine_pl / y_usporedni) + pnt1_ok.Z
                    tocka_kota = Math.Round(tocka_kota, 2)

                    ' The first covering face ends the search, just as in the branch that builds
                    ' the cache.
                    Return tocka_kota

                End If


            Next

        End If 'provjera ISTE DWG zavrsetak

        ' This is reached when no cached face covers the point or every covering face was skipped.
        ' The result is then the initial value of 0.
        Return tocka_kota
    End Function

End Class
