' Runs two drawing commands and a geometry helper inside the active BricsCAD document. geoESS
' raises block references to the elevation written in one of their attributes. It finds that
' attribute by its position and converts the text using the current decimal separator.
' ESSTriangulate_uredeni_teren reads POINT entities and triangulates their XY positions by
' inserting one point at a time into a large enclosing triangle. It writes the triangles as face
' entities on one layer. circum gives each triangle's circle centre and squared radius, which the
' triangulation keeps in arrays that run parallel to the triangle vertex arrays.
Imports Bricscad.ApplicationServices
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports System.Math
Imports System.Drawing
Imports Newtonsoft.Json
Partial Public Class Class_tri
    ''' <summary>
    ''' Asks for an attribute position and lets the user pick one block reference. It then takes a
    ''' second selection, limited to block references on that block's layer, and sets each selected
    ''' block's Z to the numeric value of its attribute at that position. X and Y stay unchanged,
    ''' and a block whose attribute is empty or not numeric is left as it is.
    ''' </summary>
    Public Shared Sub geoESS()
        ' Any runtime error jumps to the handler, which reports it and discards the open
        ' transaction.
        Dim tr As Transaction = Nothing
        On Error GoTo greska
        Dim db As Database
        Dim doc As Document
        ' The default 3 is never used, because any input other than 1 to 10 ends the command
        ' before nm is read.
        Dim nm As Integer = 3
        doc = Application.DocumentManager.MdiActiveDocument
        db = doc.Database

        Dim pozatr As String = ""
        pozatr = InputBox("Upišite poziciju atributa od 1 do 10", "Pozicija atributa")
        ' InputBox returns an empty string when cancelled, so both Cancel and an empty entry end
        ' the command here.
        If pozatr = "" Then Exit Sub
        ' Only the exact texts 1 to 10 pass, so " 3" or "03" end the command; the accepted string
        ' converts implicitly to Integer.
        If pozatr = "1" Or pozatr = "2" Or pozatr = "3" Or pozatr = "4" Or pozatr = "5" Or pozatr = "6" Or pozatr = "7" Or pozatr = "8" Or pozatr = "9" Or pozatr = "10" Then
            nm = pozatr
        Else
            MsgBox("Pozicija atributa u kojem je upisana visina mora biti od 1 do 10")
            Exit Sub
        End If
        Dim slikaoznaci As New PromptEntityOptions(vbLf & "Oznacite blok s atributima:")
        Dim ed As Editor = doc.Editor
        slikaoznaci.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
        slikaoznaci.AddAllowedClass(GetType(BlockReference), True)
        ' pr is typed Object, so status and objectid below are resolved at run time.
        Dim pr As Object = ed.GetEntity(slikaoznaci)
        Select Case pr.status
            Case PromptStatus.OK
                tr = db.TransactionManager.StartTransaction()
                ' Only the layer of the picked block is used; it becomes part of the selection
                ' filter below.
                Dim ent As Entity = pr.objectid.getobject(OpenMode.ForWrite)
                If TypeOf ent Is BlockReference Then
                    Dim filList(1) As TypedValue
                    filList(0) = New TypedValue(DxfCode.Start, "INSERT")
                    filList(1) = New TypedValue(DxfCode.LayerName, ent.Layer)
                    Dim filter = New SelectionFilter(filList)
                    ' This is a second, separate selection, and the filter keeps only INSERT
                    ' entities on the picked block's layer. The picked block is therefore changed
                    ' only if it is selected again here.
                    Dim res = doc.Editor.GetSelection(filter)
                    If res.Status = PromptStatus.OK Then
                        Dim ss = res.Value
                        For Each odabrani_blok As SelectedObject In ss
                            Dim blRef As BlockReference = DirectCast(tr.GetObject(odabrani_blok.ObjectId, OpenMode.ForWrite), BlockReference)
                            Dim btr As BlockTableRecord = DirectCast(tr.GetObject(blRef.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord)

                            ' The definition is scanned only to test for an AttributeDefinition.
                            ' The attribute loop then runs once for each definition found, and
                            ' each pass writes the same Z.
                            For Each id As ObjectId In btr
                                Dim objNaBL As DBObject = DirectCast(tr.GetObject(id, OpenMode.ForWrite), Entity)
                                If TypeOf objNaBL Is AttributeDefinition Then
                                    Dim attCol As AttributeCollection = blRef.AttributeCollection
                                    ' np counts attribute references from 1 in collection order,
                                    ' so position nm means the nm-th reference on the block, not a
                                    ' tag.
                                    Dim np As Integer = 1
                                    For Each objId As ObjectId In attCol
                                        Dim atRef As AttributeReference = DirectCast(tr.GetObject(objId, OpenMode.ForRead), AttributeReference)
                                        If np = nm Then
                                            Dim attrzv As String = atRef.TextString
                                            If attrzv <> "" Then
                                                ' Under the current culture, 0.6 prints with its
                                                ' decimal separator as the second character, giving
                                                ' "0.6" or "0,6". The attribute text is rewritten to
                                                ' use that separator so IsNumeric and CDbl accept
                                                ' it. Example: under a comma culture "12.5" becomes
                                                ' "12,5", which gives Z = 12.5.
                                                Dim sepa As Double = 0.6
                                                If Mid(sepa.ToString, 2, 1) = "." Then
                                                    attrzv = attrzv.Replace(",", ".")
                                                End If
                                                If Mid(sepa.ToString, 2, 1) = "," Then
                                                    attrzv = attrzv.Replace(".", ",")
                                                End If
                                                If IsNumeric(attrzv) Then
                                                    ' Only the Z of the insertion point changes.
                                                    blRef.Position = New Point3d(blRef.Position.X, blRef.Position.Y, CDbl(attrzv))
                                                End If
                                            End If
                                        End If
                                        np = np + 1
                                    Next
                                End If
                            Next
                        Next
                    End If
                End If
                ' The transaction commits even when no block qualified; Cancel and Error from the
                ' pick leave before any transaction starts.
                tr.Commit()
                tr.Dispose()
            Case PromptStatus.Cancel
                Exit Sub
            Case PromptStatus.Error
                Exit Sub
        End Select
        Exit Sub
greska:
        If tr IsNot Nothing Then tr.Dispose()
        MsgBox(Err.Description)
    End Sub
    ''' <summary>
    ''' Finds the centre of the circle through three points as the crossing of the perpendicular
    ''' bisectors of sides 12 and 23. It writes the centre to xc and yc and the squared radius, not
    ''' the radius, to r. The Boolean result is stored in a Double, so True comes back as -1 and
    ''' False as 0. Example: (0,0), (2,0), (0,2) take the horizontal-side branch with k2 = 1, giving
    ''' centre (1,1) and r = 2.
    ''' </summary>
    Public Shared Function circum(x1 As Double, y1 As Double, _
                ByVal x2 As Double, ByVal y2 As Double, _
                ByVal x3 As Double, ByVal y3 As Double, _
                ByRef xc As Double, ByRef yc As Double, _
                ByRef r As Double) As Double
        ' If the points are co-linear, return False.
        Dim k1 As Double
        Dim k2 As Double
        Dim dx As Double
        Dim dy As Double
        Dim mid_x12 As Double
        Dim mid_y12 As Double
        Dim mid_x23 As Double
        Dim mid_y23 As Double

        circum = True
        ' When all three y values are equal, both sides are horizontal and their bisectors are
        ' parallel vertical lines. The centre is then set to point 1 and r to 1E12.
        If (Abs(y1 - y2) < 0.000001) And (Abs(y2 - y3) < 0.000001) Then
            circum = False
            xc = x1
            yc = y1
            r = 1.0E+12
            Exit Function
        End If

        ' See if line 12 is horizontal.
        If (Abs(y2 - y1) < 0.000001) Then
            ' Find the slope and intercept of line 23.
            k2 = -(x3 - x2) / (y3 - y2)
            mid_x23 = (x2 + x3) / 2
            mid_y23 = (y2 + y3) / 2

            ' Get the intersection point.
            xc = (x2 + x1) / 2
            ' Side 12 is horizontal, so its bisector is the vertical line x = (x1+x2)/2. The
            ' centre lies where the bisector of side 23, with slope k2 through that side's
            ' midpoint, meets this line.
            yc = k2 * (xc - mid_x23) + mid_y23
            ' See if line 23 is horizontal.
        ElseIf Abs(y3 - y2) < 0.000001 Then
            ' Find the slope and intercept of line 12.
            k1 = -(x2 - x1) / (y2 - y1)
            mid_x12 = (x1 + x2) / 2
            mid_y12 = (y1 + y2) / 2

            ' Get the intersection point.
            xc = (x3 + x2) / 2
            ' This mirrors the branch above: side 23 is horizontal, so xc is fixed by its vertical
            ' bisector and yc comes from the bisector of side 12.
            yc = k1 * (xc - mid_x12) + mid_y12
        Else
            ' Find the slopes and intercepts.
            k1 = -(x2 - x1) / (y2 - y1)
            ' k1 and k2 are the bisector slopes, the negative reciprocals of the side slopes.
            ' Neither y difference is zero here, because both horizontal cases were handled above.
            k2 = -(x3 - x2) / (y3 - y2)

            ' See if the lines are parallel.
            If Abs(k1 - k2) < 0.000001 Then
                ' Equal bisector slopes mean parallel sides, so the points are collinear without
                ' being horizontal. For example, three points on a vertical line give k1 = k2 = 0.
                circum = False
                xc = x1
                yc = y1
                r = 1.0E+12
                Exit Function
            End If

            mid_x12 = (x1 + x2) / 2
            mid_x23 = (x2 + x3) / 2
            mid_y12 = (y1 + y2) / 2
            mid_y23 = (y2 + y3) / 2

            ' Get the intersection point.
            xc = (k1 * mid_x12 - k2 * mid_x23 + mid_y23 - mid_y12) / (k1 - k2)
            ' xc comes from solving k1(x − mx12) + my12 = k2(x − mx23) + my23 for x.
            yc = k1 * (xc - mid_x12) + mid_y12
        End If

        dx = x2 - xc
        dy = y2 - yc
        ' This is the squared distance to point 2, which the triangulation compares against
        ' squared distances without taking a square root.
        r = dx * dx + dy * dy
    End Function
    ''' <summary>
    ''' Triangulates the selected POINT entities incrementally. For each point, every triangle whose
    ''' circumcircle strictly contains it is removed, and sides shared by removed triangles are
    ''' cancelled. The remaining cavity edges are then joined to the point. Only X and Y drive the
    ''' triangulation, but each point's Z is kept in the output vertices. Triangles live in the
    ''' parallel arrays tv1..tv3, ctr_x, ctr_y and rad_sq, with triangles as the live count.
    ''' </summary>
    Public Shared Sub ESSTriangulate_uredeni_teren()
        Dim db As Database
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        db = doc.Database
        Dim ed As Editor = doc.Editor
        Dim res As PromptSelectionResult
        Dim pso As PromptSelectionOptions
        Dim flt As SelectionFilter
        Dim typeval(0) As TypedValue
        typeval(0) = New TypedValue(DxfCode.Start, "POINT")
        flt = New SelectionFilter(typeval)
        pso = New PromptSelectionOptions()
        pso.MessageForAdding = "Oznaci tocke (Points):"
        pso.AllowDuplicates = False
        res = ed.GetSelection(pso, flt)
        If res.Status = PromptStatus.OK Then
            Dim ss As SelectionSet = res.Value
            Dim num_points As Integer = ss.Count
            ' The count is taken before duplicates are dropped, so three selected points where two
            ' share an XY still continue.
            If num_points < 3 Then
                ed.WriteMessage("Minimalno tri tocke moraju biti oznacene!")
                Exit Sub
            End If
            ' &H7FFF is 32767. The three enclosing vertices are appended after the points, so
            ' index 32769 is the highest needed, which matches the size of X, Y and Z.
            If num_points > &H7FFF Then
                ed.WriteMessage("Oznacili ste previse tocaka!")
                Exit Sub
            End If

            Dim num_found As Integer = 0
            Dim num_blank As Integer = 0

            Dim X(0 To 32769) As Double
            Dim Y(0 To 32769) As Double
            Dim Z(0 To 32769) As Double
            ' Triangle arrays and edge arrays each have fixed room for 65535 entries.
            Const max_triangles As Integer = 65535
            Dim triangles As Integer ' Actual number of triangles.
            Dim tv1(0 To max_triangles - 1) As Integer
            Dim tv2(0 To max_triangles - 1) As Integer
            Dim tv3(0 To max_triangles - 1) As Integer
            Dim ctr_x(0 To max_triangles - 1) As Double
            Dim ctr_y(0 To max_triangles - 1) As Double
            Dim rad_sq(0 To max_triangles - 1) As Double
            ' Holds information about removing interior edges.
            Const MAX_SHARED As Integer = 65535
            ' ph1 and ph2 hold the directed cavity edges of the current point as start and end
            ' vertex indices, three per removed triangle.
            Dim ph1(MAX_SHARED - 1) As Integer
            Dim ph2(MAX_SHARED - 1) As Integer

            ' Copy the points into the X, Y, and Z arrays.
            Dim num_obs As Integer
            Dim index As Integer
            Dim id_array() As ObjectId
            id_array = ss.GetObjectIds()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                ' Points are keyed by exact X and Y, so a later point with the same XY is skipped
                ' and counted in num_blank, and the first point's Z is kept. index is the next
                ' free slot, so kept points stay packed from 0.
                Dim seen As New HashSet(Of Tuple(Of Double, Double))
                index = 0
                For num_obs = 0 To num_points - 1
                    Dim pointEntity As DBPoint = tr.GetObject(id_array(num_obs), OpenMode.ForWrite, False)
                    X(index) = pointEntity.Position(0)
                    Y(index) = pointEntity.Position(1)
                    Z(index) = pointEntity.Position(2)
                    If seen.Add(Tuple.Create(X(index), Y(index))) Then
                        index = index + 1
                    Else
                        num_blank = num_blank + 1
                    End If
                Next
                tr.Commit()
            End Using
            ' From here num_points counts distinct points, and any index at or above it belongs to
            ' the enclosing triangle.
            num_points = index
            If num_blank > 0 Then
                ed.WriteMessage("Ignorirane su tocke s istim koordinatama.", num_blank)
            End If

            ' Find the bounding box.
            Dim xmin As Double = X(0)
            Dim xmax As Double = xmin
            Dim ymin As Double = Y(0)
            Dim ymax As Double = ymin
            Dim dx As Double
            Dim dy As Double
            For index = 0 To num_points - 1
                If X(index) < xmin Then xmin = X(index)
                If X(index) > xmax Then xmax = X(index)
                If Y(index) < ymin Then ymin = Y(index)
                If Y(index) > ymax Then ymax = Y(index)
            Next index
            dx = xmax - xmin
            dy = ymax - ymin

            ' Create an enclosing triangle, large enough to enclose all the points
            ' but (probably) small enough not to distort the triangulation.
            Dim cx As Double = (xmin + xmax) / 2
            Dim cy As Double = (ymin + ymax) / 2

            index = num_points
            X(index) = cx - (90 * (dx + dy)) - 100
            Y(index) = cy - (50 * (dx + dy)) - 100
            ' These Z values of 0 never reach the output, because every triangle using an
            ' enclosing vertex is removed before the mesh is built.
            Z(index) = 0
            tv1(0) = index

            index = index + 1
            X(index) = cx + (90 * (dx + dy)) + 100
            Y(index) = cy - (50 * (dx + dy)) - 100
            Z(index) = 0
            tv2(0) = index

            index = index + 1
            X(index) = cx
            Y(index) = cy + (100 * (dx + dy + 1))
            Z(index) = 0
            tv3(0) = index

            ' Study the enclosing triangle.
            triangles = 1
            ' Triangle 0 is the enclosing triangle. Its circle is stored like any other so that
            ' the first point finds it.
            circum(X(tv1(0)), Y(tv1(0)), _
                    X(tv2(0)), Y(tv2(0)), _
                    X(tv3(0)), Y(tv3(0)), _
                    ctr_x(0), ctr_y(0), _
                    rad_sq(0))

            ' Find triangles and add edges .
            Dim v1 As Integer
            Dim v2 As Integer
            Dim num_shared As Integer
            Dim tr_num As Integer
            ' Comprueba cada punto con los triángulos existentes.
            For index = 0 To num_points - 1
                ' num_shared restarts for each point because ph1 and ph2 describe only the current
                ' cavity.
                num_shared = 0

                ' Find the triangles the point is in.
                Dim px As Double = X(index)
                Dim py As Double = Y(index)
                tr_num = 0
                Do While tr_num < triangles
                    dx = ctr_x(tr_num) - px
                    dy = ctr_y(tr_num) - py
                    ' The test is strict, so a point lying exactly on a circumcircle leaves that
                    ' triangle in place.
                    If (dx * dx + dy * dy) < rad_sq(tr_num) Then
                        ' Record the sides of this triangle so that the new
                        ' triangles make an expanding hole and the shared sides
                        ' can be removed.
                        ' Sides: v1 -> v2, v2 -> v3, v3 -> v1
                        ph1(num_shared) = tv1(tr_num)
                        ph2(num_shared) = tv2(tr_num)
                        num_shared = num_shared + 1
                        ph1(num_shared) = tv2(tr_num)
                        ph2(num_shared) = tv3(tr_num)
                        num_shared = num_shared + 1
                        ph1(num_shared) = tv3(tr_num)
                        ph2(num_shared) = tv1(tr_num)
                        num_shared = num_shared + 1

                        ' Remove the triangle from the list (for efficiency).
                        ' This reorders the triangle array.
                        triangles = triangles - 1
                        ' The last live triangle moves into this slot and tr_num steps back, so
                        ' the moved triangle is tested on the next pass.
                        tv1(tr_num) = tv1(triangles)
                        tv2(tr_num) = tv2(triangles)
                        tv3(tr_num) = tv3(triangles)
                        ctr_x(tr_num) = ctr_x(triangles)
                        ctr_y(tr_num) = ctr_y(triangles)
                        rad_sq(tr_num) = rad_sq(triangles)
                        tr_num = tr_num - 1
                    End If
                    tr_num = tr_num + 1
                Loop

                ' Remove duplicates from E and add the edges to the triangulation list.
                For v1 = 0 To num_shared - 2
                    ' An edge is cancelled only by another entry holding the same two vertices in
                    ' reverse order, which is how two removed triangles list their common side.
                    ' Both entries become −1, so only the cavity's outer boundary survives.
                    For v2 = v1 + 1 To num_shared - 1
                        If (ph1(v1) = ph2(v2) And ph2(v1) = ph1(v2)) Then
                            ph1(v1) = -1
                            ph2(v1) = -1
                            ph1(v2) = -1
                            ph2(v2) = -1
                        End If
                    Next v2
                Next v1
                ' Add new triangles to the hole's sides.
                For v1 = 0 To num_shared - 1
                    ' Each surviving edge forms a new triangle with the point, keeping the edge's
                    ' direction. Its circle is computed at once; when circum reports collinear
                    ' points, the triangle is counted in num_found and kept with the 1E12 radius
                    ' around its first vertex.
                    If ph1(v1) >= 0 And ph2(v1) >= 0 Then
                        tv1(triangles) = ph1(v1)
                        tv2(triangles) = ph2(v1)
                        tv3(triangles) = index
                        If circum(X(tv1(triangles)), _
                                    Y(tv1(triangles)), _
                                    X(tv2(triangles)), _
                                    Y(tv2(triangles)), _
                                    X(tv3(triangles)), _
                                    Y(tv3(triangles)), _
                                    ctr_x(triangles), _
                                    ctr_y(triangles), _
                                    rad_sq(triangles)) = False Then
                            num_found = num_found + 1
                        End If
                        triangles = triangles + 1
                    End If
                Next v1
            Next index

            ' Remove any triangles connected to the big triangle
            tr_num = 0
            ' A triangle with any vertex index of num_points or above uses an enclosing vertex. It
            ' is dropped with the same swap-with-last step.
            Do While tr_num < triangles
                If (tv1(tr_num) >= num_points) Or _
                    (tv2(tr_num) >= num_points) Or _
                    (tv3(tr_num) >= num_points) Then
                    triangles = triangles - 1
                    tv1(tr_num) = tv1(triangles)
                    tv2(tr_num) = tv2(triangles)
                    tv3(tr_num) = tv3(triangles)
                    ctr_x(tr_num) = ctr_x(triangles)
                    ctr_y(tr_num) = ctr_y(triangles)
                    rad_sq(tr_num) = rad_sq(triangles)
                    tr_num = tr_num - 1
                End If
                tr_num = tr_num + 1
            Loop
            Dim TriFace1, TriFace2, TriFace3 As Integer

            Using myTr As Transaction = db.TransactionManager.StartTransaction()
                ' Add the triangles to DB 
                Dim bt As BlockTable
                bt = myTr.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                Dim btr As BlockTableRecord
                btr = myTr.GetObject(bt.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False)
                ' Both helpers receive the layer name before any entity is assigned to that layer.
                kreiraj_lejer_sa_zadanom_bojom("CP_UREDENI_TEREN", 2)
                provjera_SP_lejera("CP_UREDENI_TEREN")
                ' New PolyFaceMesh object
                Dim MyPolyFaceMesh As New PolyFaceMesh()
                MyPolyFaceMesh.SetDatabaseDefaults(db)
                MyPolyFaceMesh.Layer = "CP_UREDENI_TEREN"
                btr.AppendEntity(MyPolyFaceMesh)
                myTr.AddNewlyCreatedDBObject(MyPolyFaceMesh, True)
                ' Vertices are appended in array order, so point k becomes mesh vertex k+1. Face
                ' records use these 1-based numbers, hence the +1 below, and a fourth index of 0
                ' makes each record a triangle.
                For index = 0 To num_points - 1
                    Dim FTpoint As New Point3d(X(index), Y(index), Z(index))
                    Dim MyPolyFaceMeshVertex As New PolyFaceMeshVertex(FTpoint)
                    MyPolyFaceMesh.AppendVertex(MyPolyFaceMeshVertex)
                    myTr.AddNewlyCreatedDBObject(MyPolyFaceMeshVertex, True)
                Next index
                For index = 0 To triangles - 1
                    TriFace1 = tv1(index) + 1
                    TriFace2 = tv2(index) + 1
                    TriFace3 = tv3(index) + 1
                    Dim MyFaceRecord As New FaceRecord(TriFace1, TriFace2, _
                        TriFace3, 0)
                    MyFaceRecord.SetDatabaseDefaults(db)
                    MyFaceRecord.Layer = "CP_UREDENI_TEREN"
                    MyPolyFaceMesh.AppendFaceRecord(MyFaceRecord)
                    myTr.AddNewlyCreatedDBObject(MyFaceRecord, True)
                Next index
                ' Explode the polyface mesh and add the triangles to the model space
                Dim ExpldSet As DBObjectCollection = New DBObjectCollection
                ' The mesh only turns the triangle list into entities. Explode fills ExpldSet with
                ' new entities that are not yet in the database; these are added to model space,
                ' and the mesh is erased in the same transaction.
                MyPolyFaceMesh.Explode(ExpldSet)
                ' Erase the polyface mesh
                MyPolyFaceMesh.UpgradeOpen()
                MyPolyFaceMesh.Erase()

                Dim es As Object
                For Each es In ExpldSet
                    Dim MyObj As DBObject = CType(es, DBObject)
                    Dim MyEnt As Entity = CType(MyObj, Entity)
                    MyEnt.SetDatabaseDefaults(db)
                    MyEnt.Layer = "CP_UREDENI_TEREN"
                    btr.AppendEntity(MyEnt)
                    myTr.AddNewlyCreatedDBObject(MyEnt, True)
                Next
                myTr.Commit()
            End Using
            ' num_found counts new triangles whose points circum reported as collinear; such
            ' triangles can remain in the output, so the user is warned.
            If num_found > 0 Then
                ed.WriteMessage("Upozorenje - pronadjen uski trokut!" & vbCrLf & "Moguce lose rjesenje!", num_found)
                Application.UpdateScreen()
            End If
        End If

    End Sub

End Class
