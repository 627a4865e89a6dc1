' Builds a triangulated terrain from picked POINT entities and later reads elevations back from
' it. ESSTriangulate_postojeci_teren runs a Bowyer–Watson style triangulation in plain arrays,
' using XY only, with a circumcircle test. It writes the triangles as a polyface mesh on layer
' CP_POSTOJECI_TEREN and explodes that mesh into separate entities on the same layer.
' visina_POSTOJECEG_terena_3d selects 3DFACE entities on that layer and caches their corners in
' shared lists keyed by the drawing name. It then interpolates Z at a query point from the plane
' of the first face that contains the point in plan.
Imports System.Runtime.InteropServices
Imports Bricscad.ApplicationServices
Imports Bricscad.Windows
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Teigha.BoundaryRepresentation
Imports System.Runtime.InteropServices.Marshal
Imports Bricscad.Interop
Imports ESS.Forms
Imports ESS.Forms.FormUtils
Imports ESS.Constants
Imports ESS.Utilities
Imports ESS.Geomoetry.OOPS
Imports ESS.Geomoetry.OOPS.Methods
Imports ESS.FileOperations
Partial Public Class Class_tri

    ''' <summary>
    ''' Triangulates the selected points in plan and keeps each point's Z as its mesh vertex height.
    ''' Output goes to model space in one transaction, so a failure before Commit leaves nothing
    ''' drawn.
    ''' </summary>
    Public Shared Sub ESSTriangulate_postojeci_teren()
#Region "Deklaracije varijabli i objekata"
        Dim db As Database
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        db = doc.Database
        Dim ed As Editor = doc.Editor

        Dim PSR As PromptSelectionResult
        Dim PSO As PromptSelectionOptions
        Dim FILTER As SelectionFilter
        Dim TV_list(0) As TypedValue
        Dim TV_kriterij As TypedValue
        '_______________________________________________

        Dim i As Integer  ' Loop counter

        Dim X(), Y(), Z() As Double ' Input coordinates (x, y, z)

        Dim V1(), V2() As Integer ' Bridovi trokuta (indeksi pocetne i krajnje tocke)
        Dim idPointArray() As ObjectId
        Dim p As Integer  ' Brojac koji prati novododane tocke
        Dim Triangles As Integer ' Broj trokuta
        Dim Tr1(), Tr2(), Tr3() As Integer ' Indeksi tocaka od kojih se sastoje trokuti (1,2,3); (1,2,4); (1,5,4); .......
        Dim Txc(), Tyc(), Tr2f() As Double   ' Parametri kruznice opisane oko trokuta (centar X, centar Y, radij kvadrat)
        Dim c As Integer  ' brojac tocaka

        Dim AcSS As SelectionSet   ' Acadovo selection set
        Dim btn_vrati As Boolean
        Dim br_objekata, br_tocaka_nista, br_uskih_trokuta As Integer

        Dim Xmin, Xmax, Ymin, Ymax, Xmid, Ymid As Double
        Dim dx, dy As Double

        Dim tr As Transaction
        Dim pt As DBPoint

        'deklaracije varijabli i dalje
        Dim j As Integer
        Dim tr1_brojac As Integer
        Dim trans As Transaction
        Dim current_file As BlockTable
        Dim msSpace As BlockTableRecord
        Dim coll As DBObjectCollection
        Dim myPolyFM As PolyFaceMesh
        Dim pVert As PolyFaceMeshVertex
        Dim ptTarget As Point3d
        Dim pFace As FaceRecord
        Dim entCurrent As Entity
        Dim dbo As DBObject
#End Region

        'trazimo objekte u varijablu PSR - kriterij za odabir sa key/value

        TV_kriterij = New TypedValue(0, "POINT")
        ' DXF group code 0 is the entity type, so the filter lets the user pick only POINT
        ' entities.
        TV_list(0) = TV_kriterij
        FILTER = New SelectionFilter(TV_list)

        'definiramo postavke glede poruka
        PSO = New PromptSelectionOptions
        PSO.MessageForAdding = "Oznaci tocke (Points):"
        PSO.AllowDuplicates = False

        'odabiremo objekte i stavljamo ih u varijablu PSR
        PSR = ed.GetSelection(PSO, FILTER)

        'Test da li je odabir ok

        If Not PSR.Status = PromptStatus.OK Then
            Exit Sub
        Else
            AcSS = PSR.Value ' vrijednost od PSR u varijablu AcSS 
        End If

        br_objekata = AcSS.Count

        ' The upper limit keeps every 1-based vertex index that FaceRecord later gets as a Short
        ' within range: the last point, at index 32766, becomes vertex 32767.
        If br_objekata < 3 Then
            ed.WriteMessage("Minimalno tri tocke moraju biti oznacene!")
            Exit Sub
        ElseIf br_objekata > 32767 Then
            ed.WriteMessage("Oznacili ste previse tocaka!")
            Exit Sub
        End If

#Region "PRVI PROZOR TRINOV"

        ' TRINOV 2015 MODUL
        br_uskih_trokuta = 0
        br_tocaka_nista = 0

        ' The coordinate arrays fit 32767 points plus three super-triangle corners; with 32767
        ' points the corners land at indices 32767, 32768 and 32769, the last slot. The triangle,
        ' circumcircle and edge arrays each have 65535 slots.
        ReDim X(32769), Y(32769), Z(32769)
        ReDim Tr1(65534), Tr2(65534), Tr3(65534)
        ReDim Txc(65534), Tyc(65534), Tr2f(65534)
        ReDim V1(65534), V2(65534)

        idPointArray = AcSS.GetObjectIds

        tr = db.TransactionManager.StartTransaction

        Try
            p = 0
            ' Duplicates are found by exact Double equality of X and Y. The first point keeps its
            ' Z, and later ones are only counted. X(p) is written before the test, so a duplicate
            ' is simply overwritten by the next point because p does not advance.
            Dim vidjene As New HashSet(Of Tuple(Of Double, Double))
            For i = 0 To br_objekata - 1 Step 1
                pt = CType(tr.GetObject(idPointArray(i), OpenMode.ForWrite, False), DBPoint)
                X(p) = pt.Position.X
                Y(p) = pt.Position.Y
                Z(p) = pt.Position.Z
                If vidjene.Add(Tuple.Create(X(p), Y(p))) Then
                    p = p + 1
                Else
                    br_tocaka_nista = br_tocaka_nista + 1
                End If
            Next
            tr.Commit()
        Finally
            If tr IsNot Nothing Then tr.Dispose()
        End Try
        ' From here, indices 0 to br_objekata-1 are real points and any higher index is a
        ' super-triangle corner; the cleanup loop relies on this split.
        br_objekata = p

        If br_tocaka_nista > 0 Then
            ed.WriteMessage("Ignorirane su tocke s istim koordinatama.", br_tocaka_nista)
        End If


        'dodavanje 3 vrha koji generiraju trokut koji obuhvaca sve tocke

        Xmin = X(0)
        Xmax = Xmin
        Ymin = Y(0)
        Ymax = Ymin

        ' The bounding box of the distinct points sizes the super triangle; dx and dy are reused
        ' later as scratch in the circumcircle test.
        For i = 0 To br_objekata - 1 Step 1
            If X(i) < Xmin Then Xmin = X(i)
            If X(i) > Xmax Then Xmax = X(i)
            If Y(i) < Ymin Then Ymin = Y(i)
            If Y(i) > Ymax Then Ymax = Y(i)
        Next i

        dx = Xmax - Xmin
        dy = Ymax - Ymin
        Xmid = (Xmin + Xmax) / 2
        Ymid = (Ymin + Ymax) / 2

        Dim pa, pb As Double

        ' Corners of a triangle far larger than the data. For points centred at (0,0) with dx=10
        ' and dy=10, the corners are (-1900,-1100), (1900,-1100) and (0,2100). The +100 and +1
        ' terms keep it non-degenerate when all points share one X or one Y.
        p = br_objekata
        X(p) = Xmid - 90 * (dx + dy) - 100
        Y(p) = Ymid - 50 * (dx + dy) - 100
        Z(p) = 0
        Tr1(0) = p
        p = p + 1

        X(p) = Xmid + 90 * (dx + dy) + 100
        Y(p) = Ymid - 50 * (dx + dy) - 100
        Z(p) = 0
        Tr2(0) = p
        p = p + 1

        X(p) = Xmid
        Y(p) = Ymid + 100 * (dx + dy + 1)
        Z(p) = 0
        Tr3(0) = p

        ' Triangles counts the live entries in Tr1/Tr2/Tr3 and their circle arrays; slots at or
        ' above it are stale.
        Triangles = 1

        ' Slot 0 receives the circumcircle of the super triangle through the last three ByRef
        ' arguments, used below as centre X, centre Y and squared radius.
        circum(X(Tr1(0)), Y(Tr1(0)), X(Tr2(0)), Y(Tr2(0)), X(Tr3(0)), Y(Tr3(0)), Txc(0), Tyc(0), Tr2f(0))

        ' Inserts one point at a time; each insertion leaves all earlier points triangulated,
        ' together with the super corners.
        For c = 0 To br_objekata - 1 Step 1

            tr1_brojac = 0
            pa = X(c)
            pb = Y(c)

            j = 0
            Do While j < Triangles

                dx = Txc(j) - pa
                dy = Tyc(j) - pb

                ' Squared distance is compared with the squared radius, so no square root is
                ' needed. A point lying exactly on a circle does not remove that triangle because
                ' the test is strict.
                If dx * dx + dy * dy < Tr2f(j) Then

                    ' Each removed triangle contributes its three directed edges a→b, b→c and c→a
                    ' to the V1/V2 edge list for this point.
                    V1(tr1_brojac) = Tr1(j)
                    V2(tr1_brojac) = Tr2(j)
                    tr1_brojac += 1

                    V1(tr1_brojac) = Tr2(j)
                    V2(tr1_brojac) = Tr3(j)
                    tr1_brojac += 1

                    V1(tr1_brojac) = Tr3(j)
                    V2(tr1_brojac) = Tr1(j)
                    tr1_brojac += 1

                    ' Removal swaps in the last live triangle. j is stepped back so the triangle
                    ' just moved into slot j is tested too; triangle order is therefore not
                    ' preserved.
                    Triangles -= 1

                    Tr1(j) = Tr1(Triangles)
                    Tr2(j) = Tr2(Triangles)
                    Tr3(j) = Tr3(Triangles)
                    Txc(j) = Txc(Triangles)
                    Tyc(j) = Tyc(Triangles)
                    Tr2f(j) = Tr2f(Triangles)

                    j -= 1
                End If

                j += 1
            Loop


            ' An edge shared by two removed triangles appears once as (a,b) and once as (b,a), and
            ' both copies are marked -1. Only opposite-direction pairs cancel; this pairwise scan
            ' grows with the square of the removed edge count.
            For j = 0 To tr1_brojac - 2 Step 1
                For p = j + 1 To tr1_brojac - 1 Step 1
                    If V1(j) = V2(p) And V2(j) = V1(p) Then


                        V1(j) = -1
                        V2(j) = -1
                        V1(p) = -1
                        V2(p) = -1

                    End If
                Next p
            Next j

            ' Creates three triangles from sorted edges and center (the new point) of array;
            ' Sums up the number of triangles

            For j = 0 To tr1_brojac - 1 Step 1

                ' Edges left unmarked outline the cavity around point c, and each one is joined to
                ' c to form a new triangle whose circle is computed at once.
                If ((V1(j) >= 0) And (V2(j) >= 0)) Then
                    Tr1(Triangles) = V1(j)
                    Tr2(Triangles) = V2(j)
                    Tr3(Triangles) = c


                    ' A zero result from circum is counted as a narrow triangle, but the triangle
                    ' is still added and counted.
                    btn_vrati = circum(X(Tr1(Triangles)), Y(Tr1(Triangles)), X(Tr2(Triangles)), Y(Tr2(Triangles)), X(Tr3(Triangles)), Y(Tr3(Triangles)), Txc(Triangles), Tyc(Triangles), Tr2f(Triangles)) <> 0 'sub-programa circum


                    If Not btn_vrati Then
                        br_uskih_trokuta += 1
                    End If
                    Triangles += 1

                End If
            Next j

        Next c

        'UPIS TRINOVA U AutoCAD

        j = 0
        ' Drops every triangle that uses a super corner, using the same swap-with-last removal, so
        ' only triangles among real points reach the drawing.
        Do While j < Triangles 'brisanje trokuta koji sadrze vrh pomocnog trokuta

            If (Tr1(j) >= br_objekata) Or (Tr2(j) >= br_objekata) Or (Tr3(j) >= br_objekata) Then
                Triangles -= 1
                Tr1(j) = Tr1(Triangles)
                Tr2(j) = Tr2(Triangles)
                Tr3(j) = Tr3(Triangles)
                Txc(j) = Txc(Triangles)
                Tyc(j) = Tyc(Triangles)
                Tr2f(j) = Tr2f(Triangles)
                j -= 1
            End If
            j += 1
        Loop

#End Region

        'TRINOV 3 (funkcija za eksplodiranje)

        trans = db.TransactionManager.StartTransaction

        Try

            current_file = trans.GetObject(db.BlockTableId, OpenMode.ForRead, False) ' otvaranje blocktable

            ' Model space is opened for write because the mesh and the exploded pieces are
            ' appended to it.
            msSpace = trans.GetObject(current_file(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False) ' model space za update je otvoren

            kreiraj_lejer_sa_zadanom_bojom("CP_POSTOJECI_TEREN", 3)

            Dim naziv_lejera_postojeceg_terena As String = "CP_POSTOJECI_TEREN"

            provjera_SP_lejera(naziv_lejera_postojeceg_terena)

            ' A temporary polyface mesh carries the result; it is erased after being exploded.
            myPolyFM = New PolyFaceMesh                ' deklarira objekt tipa polyfacemesh
            myPolyFM.SetDatabaseDefaults(db)           ' stavlja sve postavke na default (prema db)
            myPolyFM.Layer = naziv_lejera_postojeceg_terena

            ' The mesh is made database-resident first, so vertices and face records can be
            ' attached to it in the same transaction.
            msSpace.AppendEntity(myPolyFM)
            trans.AddNewlyCreatedDBObject(myPolyFM, True)

            ' Vertices are appended in array order, so point j becomes mesh vertex j+1; super
            ' corners are not written.
            For j = 0 To br_objekata - 1 Step 1 ' za stvaranje tocaka

                ptTarget = New Point3d(X(j), Y(j), Z(j))
                pVert = New PolyFaceMeshVertex(ptTarget)

                myPolyFM.AppendVertex(pVert)
                trans.AddNewlyCreatedDBObject(pVert, True)
            Next

            For j = 0 To Triangles - 1 Step 1

                ' Face records use 1-based vertex indices, and a fourth index of 0 gives a
                ' three-sided face.
                pFace = New FaceRecord(CShort(Tr1(j) + 1), CShort(Tr2(j) + 1), CShort(Tr3(j) + 1), 0)
                pFace.SetDatabaseDefaults(db)

                pFace.Layer = naziv_lejera_postojeceg_terena

                myPolyFM.AppendFaceRecord(pFace)
                trans.AddNewlyCreatedDBObject(pFace, True)

            Next

            coll = New DBObjectCollection
            ' Explode fills coll with new entities that are not yet in the database; the mesh
            ' itself is unchanged by it.
            myPolyFM.Explode(coll)

            myPolyFM.UpgradeOpen()
            ' Erasing the mesh leaves only the exploded pieces in model space.
            myPolyFM.Erase()

            For Each dbo In coll

                entCurrent = dbo

                ' Each piece gets database defaults and the terrain layer before it is added to
                ' model space and registered with the transaction.
                entCurrent.SetDatabaseDefaults(db)

                entCurrent.Layer = naziv_lejera_postojeceg_terena

                msSpace.AppendEntity(entCurrent)
                trans.AddNewlyCreatedDBObject(entCurrent, True)

            Next

            trans.Commit()
        Finally
            If trans IsNot Nothing Then trans.Dispose()
        End Try

        ' Warns only after the geometry is committed, so narrow triangles are still drawn.
        If br_uskih_trokuta > 0 Then

            ed.WriteMessage("Upozorenje - pronadjen uski trokut" & vbCrLf & "Moguce lose rjesenje!", br_uskih_trokuta)
            Application.UpdateScreen()

        End If

    End Sub
    ''' <summary>
    ''' Returns the terrain elevation under tocka_interesa, taken from the first 3D face on
    ''' CP_POSTOJECI_TEREN whose XY projection contains the point. The result is rounded to 2
    ''' decimals. It returns 0 when no face contains the point, when no faces are found, or when only
    ''' degenerate faces contain it.
    ''' </summary>
    Public Shared Function visina_POSTOJECEG_terena_3d(ByVal tocka_interesa As Point3d) As Double

        ' Only the plan position of the query point is used, both for the containment test and for
        ' the interpolation.
        Dim poly_tocka As Point2d = New Point2d(tocka_interesa.X, tocka_interesa.Y)

        ' Stays 0 unless a containing face is found, so 0 is also the "no surface here" answer.
        Dim visina_preklopa As Double = 0.0

        'dio koji sadrzi varijable iz Bricscad Api , odabir, transakcije, liste i nizove
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument

        Dim db As Database = doc.Database

        Dim edik As Editor = doc.Editor

        Dim tocka1_poly As Point2d
        Dim tocka2_poly As Point2d
        Dim tocka3_poly As Point2d

        Dim xt1, yt1, xt2, yt2, xt3, yt3 As Double
        Dim zt1, zt2, zt3 As Double
        Dim ax1, ax2, ax3 As Double


        Dim al_delta, am_delta, an_delta As Double
        Dim delta_al_min, delta_al_max As Double

        Dim edtor As Editor
        Dim SF As SelectionFilter
        Dim PSR As PromptSelectionResult

        Dim TVs() As TypedValue
        Dim trans As Transaction
        Dim bt As BlockTable
        Dim btr As BlockTableRecord
        Dim PSS As SelectionSet
        Dim acOL As ObjectIdCollection
        Dim en As Object
        Dim ent_objekt As Entity
        Dim face_3d As Teigha.DatabaseServices.Face
        Dim i As Integer


#Region "ako je novo_ime dwg-a drugo od zapamcenog imena dwg-a vrsi se priprema lista prije kretanja u postupak FOR NEXT"

        ' The face corners are cached in shared lists and reloaded only when the active drawing's
        ' name changes; faces added or edited afterwards in the same drawing are not seen.
        If doc.Name <> ime_dwga_3d_PT Then

            ' The name is stored before loading, so if the selection below fails, the emptied
            ' lists stay cached for this drawing and later calls return 0.
            ime_dwga_3d_PT = doc.Name

            lista_PT_point1_3d.Clear()
            lista_PT_point2_3d.Clear()
            lista_PT_point3_3d.Clear()

            trans = db.TransactionManager.StartTransaction()

            Try

                bt = CType(trans.GetObject(db.BlockTableId, OpenMode.ForRead, False), BlockTable)
                btr = CType(trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead, False), BlockTableRecord)

                ' The filter matches entities on layer CP_POSTOJECI_TEREN whose type is 3DFACE.
                TVs = New TypedValue(1) {}
                TVs.SetValue(New TypedValue(DxfCode.LayerName, "CP_POSTOJECI_TEREN"), 0)
                TVs.SetValue(New TypedValue(DxfCode.Start, "3DFACE"), 1)

                SF = New SelectionFilter(TVs)

                edtor = Application.DocumentManager.MdiActiveDocument.Editor
                ' SelectAll scans the whole drawing without prompting the user.
                PSR = edtor.SelectAll(SF)

                If Not PSR.Status = PromptStatus.OK Then
                    trans.Dispose()
                    Return visina_preklopa

                Else

                    If PSR.Status = PromptStatus.OK Then

                        PSS = PSR.Value
                        acOL = New ObjectIdCollection(PSS.GetObjectIds())

                        For Each en In acOL

                            ent_objekt = trans.GetObject(en, OpenMode.ForRead)

                            provjera_SP_lejera(ent_objekt.Layer)

                            ' Only Face entities are cached; their first three vertices are stored
                            ' at the same index in the three lists, and a fourth vertex is
                            ' ignored.
                            If TypeOf ent_objekt Is Teigha.DatabaseServices.Face Then

                                face_3d = CType(ent_objekt, Teigha.DatabaseServices.Face)

                                lista_PT_point1_3d.Add(New Point3d(face_3d.GetVertexAt(0).X, face_3d.GetVertexAt(0).Y, face_3d.GetVertexAt(0).Z))
                                lista_PT_point2_3d.Add(New Point3d(face_3d.GetVertexAt(1).X, face_3d.GetVertexAt(1).Y, face_3d.GetVertexAt(1).Z))
                                lista_PT_point3_3d.Add(New Point3d(face_3d.GetVertexAt(2).X, face_3d.GetVertexAt(2).Y, face_3d.GetVertexAt(2).Z))


                            End If

                        Next

                    End If
                End If
                trans.Commit()

            Finally
                If trans IsNot Nothing Then trans.Dispose()
            End Try
#End Region

#Region "Racunanje (iterativno) ordinate terena unutar trokuta u 3D face objektima"

            ' Tests cached faces in selection order and returns on the first one that contains the
            ' point, so where faces overlap the earlier one wins.
            For i = 0 To lista_PT_point1_3d.Count - 1

                xt1 = lista_PT_point1_3d(i).X
                yt1 = lista_PT_point1_3d(i).Y
                zt1 = lista_PT_point1_3d(i).Z

                tocka1_poly = New Point2d(xt1, yt1)

                xt2 = lista_PT_point2_3d(i).X
                yt2 = lista_PT_point2_3d(i).Y
                zt2 = lista_PT_point2_3d(i).Z

                tocka2_poly = New Point2d(xt2, yt2)

                xt3 = lista_PT_point3_3d(i).X
                yt3 = lista_PT_point3_3d(i).Y
                zt3 = lista_PT_point3_3d(i).Z

                tocka3_poly = New Point2d(xt3, yt3)

                ' Direction angles from the query point to each corner, as Vector2d angles
                ' measured from the X axis.
                ax1 = poly_tocka.GetVectorTo(tocka1_poly).Angle
                ax2 = poly_tocka.GetVectorTo(tocka2_poly).Angle
                ax3 = poly_tocka.GetVectorTo(tocka3_poly).Angle


                al_delta = 0.0
                am_delta = 0.0
                an_delta = 0.0

                ' Sorts the three angles into largest (al_delta), smallest (an_delta) and middle
                ' (am_delta) using strict comparisons; equal angles can leave a slot at 0.
                If ax1 > ax2 And ax1 > ax3 Then
                    al_delta = ax1
                End If
                If ax2 > ax1 And ax2 > ax3 Then
                    al_delta = ax2
                End If
                If ax3 > ax2 And ax3 > ax1 Then
                    al_delta = ax3
                End If


                If ax1 < ax2 And ax1 < ax3 Then
                    an_delta = ax1
                End If
                If ax2 < ax1 And ax2 < ax3 Then
                    an_delta = ax2
                End If
                If ax3 < ax2 And ax3 < ax1 Then
                    an_delta = ax3
                End If

                If ((ax1 > ax2 And ax1 < ax3) Or (ax1 < ax2 And ax1 > ax3)) Then
                    am_delta = ax1
                End If
                If ((ax2 > ax1 And ax2 < ax3) Or (ax2 < ax1 And ax2 > ax3)) Then
                    am_delta = ax2
                End If
                If ((ax3 > ax2 And ax3 < ax1) Or (ax3 < ax2 And ax3 > ax1)) Then
                    am_delta = ax3
                End If


                ' The point is inside when every angular gap between consecutive corner
                ' directions, including the wrap-around gap, is below about pi. For the point
                ' (0,0) and corners (1,0), (-1,1), (-1,-1), the angles are 0, 2.356 and 3.927, and
                ' the gaps 1.571, 2.356 and 2.356 all pass.
                delta_al_max = al_delta - am_delta 'tocka 2 - tocka 3 
                delta_al_min = am_delta - an_delta  ' tocka 3 - tocka 1
                Dim delta_pune_kruznice = 6.28318531 - al_delta + an_delta

                ' The limit is a little above pi, so a point on or very near an edge still counts
                ' as inside.
                If delta_al_max < 3.15904595 And delta_al_min < 3.15904595 And delta_pune_kruznice < 3.15904595 Then

                    Dim t1 = New Point3d(xt1, yt1, zt1)
                    Dim t2 = New Point3d(xt2, yt2, zt2)
                    Dim t3 = New Point3d(xt3, yt3, zt3)

                    Dim prA As Double = 0.0
                    Dim prB As Double = 0.0
                    Dim prC As Double = 0.0
                    Dim prD As Double = 0.0
                    Dim prF As Double = 0.0

                    ' prF, gsF and plF are the X, Y and Z components of the cross product
                    ' (t2-t1)×(t3-t1), which is the normal of the face plane.
                    prA = (t2.Y - t1.Y)
                    prB = (t3.Z - t1.Z)
                    prC = (t2.Z - t1.Z)
                    prD = (t3.Y - t1.Y)
                    prF = prA * prB - prC * prD


                    Dim gsA As Double = 0.0
                    Dim gsB As Double = 0.0
                    Dim gsC As Double = 0.0
                    Dim gsD As Double = 0.0
                    Dim gsF As Double = 0.0
                    gsA = (t2.X - t1.X)
                    gsB = (t3.Z - t1.Z)
                    gsC = (t2.Z - t1.Z)
                    gsD = (t3.X - t1.X)
                    gsF = -1 * (gsA * gsB) + gsC * gsD


                    Dim plA As Double = 0.0
                    Dim plB As Double = 0.0
                    Dim plC As Double = 0.0
                    Dim plD As Double = 0.0
                    Dim plF As Double = 0.0
                    plA = (t2.X - t1.X)
                    plB = (t3.Y - t1.Y)
                    plC = (t2.Y - t1.Y)
                    plD = (t3.X - t1.X)
                    plF = plA * plB - plC * plD

                    ' When the z component is zero the corners are collinear or coincident in
                    ' plan, and no plane gives Z over XY: the next face is tried.
                    If plF = 0.0 Then

                        Continue For

                    Else

                        Dim rh As Double = 0.0
                        ' Solves the plane equation for Z: z = z1 - (nx·(x-x1) + ny·(y-y1))/nz.
                        ' For corners (0,0,10), (10,0,10), (0,10,20), the normal is (0,-100,100),
                        ' so the point (2,3) gives rh=300 and Z = 300/100 + 10 = 13.
                        rh = -1 * (prF * (tocka_interesa.X - t1.X) + gsF * (tocka_interesa.Y - t1.Y))
                        visina_preklopa = (rh / plF + t1.Z)

                        ' The result is rounded to 2 decimals and returned at once, so later faces
                        ' are never checked.
                        visina_preklopa = Math.Round(visina_preklopa, 2)
                        Return visina_preklopa

                    End If

                End If

            Next
#End Region

        Else

            ' Same drawing as the last call: the identical containment and plane test runs on the
            ' cached lists without touching the database.
            For i = 0 To lista_PT_point1_3d.Count - 1

                xt1 = lista_PT_point1_3d(i).X
                yt1 = lista_PT_point1_3d(i).Y
                zt1 = lista_PT_point1_3d(i).Z

                tocka1_poly = New Point2d(xt1, yt1)

                xt2 = lista_PT_point2_3d(i).X
                yt2 = lista_PT_point2_3d(i).Y
                zt2 = lista_PT_point2_3d(i).Z

                tocka2_poly = New Point2d(xt2, yt2)

                xt3 = lista_PT_point3_3d(i).X
                yt3 = lista_PT_point3_3d(i).Y
                zt3 = lista_PT_point3_3d(i).Z

                tocka3_poly = New Point2d(xt3, yt3)

                ax1 = poly_tocka.GetVectorTo(tocka1_poly).Angle
                ax2 = poly_tocka.GetVectorTo(tocka2_poly).Angle
                ax3 = poly_tocka.GetVectorTo(tocka3_poly).Angle


                al_delta = 0.0
                am_delta = 0.0
                an_delta = 0.0

                If ax1 > ax2 And ax1 > ax3 Then
                    al_delta = ax1
                End If
                If ax2 > ax1 And ax2 > ax3 Then
                    al_delta = ax2
                End If
                If ax3 > ax2 And ax3 > ax1 Then
                    al_delta = ax3
                End If


                If ax1 < ax2 And ax1 < ax3 Then
                    an_delta = ax1
                End If
                If ax2 < ax1 And ax2 < ax3 Then
                    an_delta = ax2
                End If
                If ax3 < ax2 And ax3 < ax1 Then
                    an_delta = ax3
                End If

                If ((ax1 > ax2 And ax1 < ax3) Or (ax1 < ax2 And ax1 > ax3)) Then
                    am_delta = ax1
                End If
                If ((ax2 > ax1 And ax2 < ax3) Or (ax2 < ax1 And ax2 > ax3)) Then
                    am_delta = ax2
                End If
                If ((ax3 > ax2 And ax3 < ax1) Or (ax3 < ax2 And ax3 > ax1)) Then
                    am_delta = ax3
                End If


                delta_al_max = al_delta - am_delta 'tocka 2 - tocka 3 
                delta_al_min = am_delta - an_delta  ' tocka 3 - tocka 1
                Dim delta_pune_kruznice = 6.28318531 - al_delta + an_delta

                If delta_al_max < 3.15904595 And delta_al_min < 3.15904595 And delta_pune_kruznice < 3.15904595 Then


                    Dim t1 = New Point3d(xt1, yt1, zt1)
                    Dim t2 = New Point3d(xt2, yt2, zt2)
                    Dim t3 = New Point3d(xt3, yt3, zt3)

                    Dim prA As Double = 0.0
                    Dim prB As Double = 0.0
                    Dim prC As Double = 0.0
                    Dim prD As Double = 0.0
                    Dim prF As Double = 0.0

                    prA = (t2.Y - t1.Y)
                    prB = (t3.Z - t1.Z)
                    prC = (t2.Z - t1.Z)
                    prD = (t3.Y - t1.Y)
                    prF = prA * prB - prC * prD


                    Dim gsA As Double = 0.0
                    Dim gsB As Double = 0.0
                    Dim gsC As Double = 0.0
                    Dim gsD As Double = 0.0
                    Dim gsF As Double = 0.0
                    gsA = (t2.X - t1.X)
                    gsB = (t3.Z - t1.Z)
                    gsC = (t2.Z - t1.Z)
                    gsD = (t3.X - t1.X)
                    gsF = -1 * (gsA * gsB) + gsC * gsD


                    Dim plA As Double = 0.0
                    Dim plB As Double = 0.0
                    Dim plC As Double = 0.0
                    Dim plD As Double = 0.0
                    Dim plF As Double = 0.0
                    plA = (t2.X - t1.X)
                    plB = (t3.Y - t1.Y)
                    plC = (t2.Y - t1.Y)
                    plD = (t3.X - t1.X)
                    plF = plA * plB - plC * plD

                    If plF = 0.0 Then

                        Continue For

                    Else

                        Dim rh As Double = 0.0
                        rh = -1 * (prF * (tocka_interesa.X - t1.X) + gsF * (tocka_interesa.Y - t1.Y))
                        visina_preklopa = (rh / plF + t1.Z)

                        visina_preklopa = Math.Round(visina_preklopa, 2)
                        Return visina_preklopa

                    End If

                End If

            Next

        End If

        ' Reached when no cached face contains the point, when the lists are empty, or when every
        ' containing face is flat in plan; a real elevation of 0 looks the same.
        Return visina_preklopa

    End Function

End Class
