' Stand-in of the CAD program's managed API (DatabaseServices), the entities that 001's sewer network
' needs beyond 005's, with their geometry: 3D faces (from exploding a polyface mesh, as its terrain
' models are made), 3D polylines (spline-fitted for pipe bends), swept solids (pipes and manholes: a
' plain stand-in that keeps its profile and path and computes its centroid from them), transformation
' of entities by a matrix, the intersection of curves in plan, and a curve's start point.
' Text form (see DrawingText.vb), points as x,y,z:
'     3DFACE v= v= v= v=            (its four corners; a triangle repeats the third)
'     POLYLINE v= ...               (a 3D polyline, one v= per vertex)
'     PFACE v= ... f=a,b,c,d ...    (a polyface mesh: its vertices, then its faces by 1-based vertex
'                                   numbers, 0 for none; the DXF calls it POLYLINE too)
'     3DSOLID [radius=] p= ... path= ...  (the profile's outline where the sweep starts, or for a
'                                   circle its centre and radius, then the path's points)
#If ACAD Then
Namespace Autodesk.AutoCAD.DatabaseServices
#Else
Namespace Teigha.DatabaseServices
#End If

    Public Enum Intersect
        OnBothOperands = 0
        ExtendThis = 1
        ExtendArgument = 2
        ExtendBoth = 3
    End Enum

    Partial Public MustInherit Class Entity
        ''' <summary>Moves, turns and scales the entity. The transformations used keep the XY plane:
        ''' angles grow by the turn of the X axis in plan, sizes by the scale.</summary>
        Public Overridable Sub TransformBy(transform As Matrix3d)
            Throw New Runtime.Exception("eNotApplicable: TransformBy of " & DxfName)
        End Sub

        ''' <summary>The points a path through the entity passes, in order (a line's ends, a polyline's
        ''' vertices; arcs of a polyline are taken as their chords).</summary>
        Friend Overridable Function PathPoints() As List(Of Point3d)
            Throw New Runtime.Exception("eNotApplicable: no path along " & DxfName)
        End Function

        ''' <summary>Where the two entities' paths cross in plan; each point takes this entity's Z. The
        ''' extend options lengthen an open path's first and last segments without end.</summary>
        Public Sub IntersectWith(entityPointer As Entity, intersectType As Intersect, points As Point3dCollection, thisGraphicSystemMarker As IntPtr, otherGraphicSystemMarker As IntPtr)
            Dim a = PathPoints(), b = entityPointer.PathPoints()
            For i = 0 To a.Count - 2
                For j = 0 To b.Count - 2
                    Dim r = a(i).GetVectorTo(a(i + 1)), u = b(j).GetVectorTo(b(j + 1)), w = a(i).GetVectorTo(b(j))
                    Dim den = r.X * u.Y - r.Y * u.X
                    If Math.Abs(den) < 0.000000000001 Then Continue For
                    Dim s = (w.X * u.Y - w.Y * u.X) / den, t = (w.X * r.Y - w.Y * r.X) / den
                    Dim p = a(i) + r.MultiplyBy(s)
                    If OnSegment(s, i, a.Count - 1, (intersectType And Intersect.ExtendThis) <> 0) AndAlso OnSegment(t, j, b.Count - 1, (intersectType And Intersect.ExtendArgument) <> 0) AndAlso
                       Not points.Any(Function(q) q.DistanceTo(p) < 0.000000001) Then points.Add(p)
                Next
            Next
        End Sub

        Friend Function Append(v As Vertex, keep As Action) As ObjectId
            If Db Is Nothing Then Throw New Runtime.Exception("eNoDatabase")
            Db.TransactionManager.Touch(Me)
            keep()
            Return Db.AddObject(v, ObjectId)
        End Function

        Private Shared Function OnSegment(s As Double, segment As Integer, count As Integer, extend As Boolean) As Boolean
            Const eps = 0.000000001
            Return (s >= -eps OrElse (extend AndAlso segment = 0)) AndAlso (s <= 1 + eps OrElse (extend AndAlso segment = count - 1))
        End Function
    End Class

    Partial Public MustInherit Class Curve
        Public ReadOnly Property StartPoint As Point3d
            Get
                Return PathPoints()(0)
            End Get
        End Property
    End Class

    Partial Public Class Line
        Friend Overrides Function PathPoints() As List(Of Point3d)
            Return New List(Of Point3d) From {StartPoint, EndPoint}
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            StartPoint = transform.Apply(StartPoint) : EndPoint = transform.Apply(EndPoint)
        End Sub
    End Class

    Partial Public Class Polyline
        Friend Overrides Function PathPoints() As List(Of Point3d)
            Dim pts = Vertices.Select(Function(v) New Point3d(v.Pt.X, v.Pt.Y, Elevation)).ToList()
            If Closed AndAlso pts.Count > 1 Then pts.Add(pts(0))
            Return pts
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim s = transform.ScaleFactor
            For i = 0 To Vertices.Count - 1
                Dim v = Vertices(i), p = transform.Apply(New Point3d(v.Pt.X, v.Pt.Y, Elevation))
                v.Pt = New Point2d(p.X, p.Y) : v.StartWidth *= s : v.EndWidth *= s
                Vertices(i) = v
            Next
            Elevation = transform.Apply(New Point3d(0, 0, Elevation)).Z
        End Sub
    End Class

    Partial Public Class Circle
        Public Overrides Sub TransformBy(transform As Matrix3d)
            Center = transform.Apply(Center) : Radius *= transform.ScaleFactor
        End Sub
    End Class

    Partial Public Class Arc
        Public Overrides Sub TransformBy(transform As Matrix3d)
            Center = transform.Apply(Center) : Radius *= transform.ScaleFactor
            StartAngle = Turn(StartAngle + transform.PlanRotation) : EndAngle = Turn(EndAngle + transform.PlanRotation)
        End Sub
    End Class

    Partial Public Class Ellipse
        Public Overrides Sub TransformBy(transform As Matrix3d)
            Center = transform.Apply(Center) : MajorAxis = transform.ApplyVector(MajorAxis) : Normal = transform.ApplyVector(Normal).GetNormal()
        End Sub
    End Class

    Partial Public Class DBPoint
        Public Overrides Sub TransformBy(transform As Matrix3d)
            Position = transform.Apply(Position)
        End Sub
    End Class

    Partial Public Class DBText
        Public Overrides Sub TransformBy(transform As Matrix3d)
            Position = transform.Apply(Position) : AlignmentPoint = transform.Apply(AlignmentPoint)
            Height *= transform.ScaleFactor : Rotation += transform.PlanRotation
        End Sub
    End Class

    Partial Public Class BlockReference
        Public Overrides Sub TransformBy(transform As Matrix3d)
            Position = transform.Apply(Position) : Rotation += transform.PlanRotation : Scale *= transform.ScaleFactor
        End Sub
    End Class

    ''' <summary>A 3D face: three or four corners.</summary>
    Partial Public Class Face
        Inherits Entity
        Friend Corners As Point3d() = New Point3d(3) {}

        Friend Sub New()
        End Sub

        Public Function GetVertexAt(index As Short) As Point3d
            Return Corners(index)
        End Function

        Public Sub SetVertexAt(index As Short, point As Point3d)
            Corners(index) = point
        End Sub

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Corners = Corners.Select(Function(p) transform.Apply(p)).ToArray()
        End Sub

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "3DFACE"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            For Each p In Corners
                f.Add("v", p)
            Next
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            Dim v = f.TakeAll("v")
            For i = 0 To 3
                Corners(i) = DwgFields.ParsePoint(v(Math.Min(i, v.Count - 1)))
            Next
        End Sub
    End Class

    ''' <summary>A vertex of a 3D polyline or polyface mesh; the polyline or mesh keeps its point.</summary>
    Partial Public MustInherit Class Vertex
        Inherits Entity
        Friend Point As Point3d

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "VERTEX"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            f.Add("pos", Point)
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            Point = f.TakePoint("pos")
        End Sub
    End Class

    Partial Public Class PolylineVertex3d
        Inherits Vertex

        Public Sub New(point As Point3d)
            Me.Point = point
        End Sub
    End Class

    Partial Public Class PolyFaceMeshVertex
        Inherits Vertex

        Public Sub New(point As Point3d)
            Me.Point = point
        End Sub
    End Class

    ''' <summary>A face of a polyface mesh by its vertices' 1-based numbers (0: none; a negative number
    ''' hides the edge from that vertex).</summary>
    Partial Public Class FaceRecord
        Inherits Vertex
        Friend ReadOnly Numbers As Short()

        Public Sub New(vertexIndex1 As Short, vertexIndex2 As Short, vertexIndex3 As Short, vertexIndex4 As Short)
            Numbers = {vertexIndex1, vertexIndex2, vertexIndex3, vertexIndex4}
        End Sub
    End Class

    ''' <summary>Vertices and faces are appended once the mesh is in the drawing; each is then a
    ''' database object of its own, owned by the mesh.</summary>
    Partial Public Class PolyFaceMesh
        Inherits Entity
        Friend Points As New List(Of Point3d)
        Friend Faces As New List(Of FaceRecord)

        Public Function AppendVertex(vertexToAppend As PolyFaceMeshVertex) As ObjectId
            Return Append(vertexToAppend, Sub() Points.Add(vertexToAppend.Point))
        End Function

        Public Function AppendFaceRecord(faceRecord As FaceRecord) As ObjectId
            Return Append(faceRecord, Sub() Faces.Add(faceRecord))
        End Function

        ''' <summary>One 3D face per face record, on the record's layer and colour, not in the drawing.</summary>
        Public Sub Explode(entitySet As DBObjectCollection)
            For Each r In Faces
                Dim f As New Face With {.Layer = r.Layer, .ColorIndex = r.ColorIndex}
                For i = 0 To 3
                    f.Corners(i) = If(r.Numbers(i) = 0, f.Corners(i - 1), Points(Math.Abs(r.Numbers(i)) - 1))
                Next
                entitySet.Add(f)
            Next
        End Sub

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Points = Points.Select(Function(p) transform.Apply(p)).ToList()
        End Sub

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "PFACE"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            For Each p In Points
                f.Add("v", p)
            Next
            For Each r In Faces
                f.Add("f", String.Join(",", r.Numbers))
            Next
        End Sub

        ''' <summary>The faces read take the mesh's layer and colour.</summary>
        Friend Overrides Sub ReadFrom(f As DwgFields)
            Points.AddRange(f.TakeAll("v").Select(Function(s) DwgFields.ParsePoint(s)))
            For Each s In f.TakeAll("f")
                Dim n = s.Split(","c).Select(Function(t) Short.Parse(t)).Concat({0S, 0S, 0S}).ToArray()
                Faces.Add(New FaceRecord(n(0), n(1), n(2), n(3)) With {.Layer = Layer, .ColorIndex = ColorIndex})
            Next
        End Sub
    End Class

    ''' <summary>A 3D polyline; vertices are appended once it is in the drawing.</summary>
    Partial Public Class Polyline3d
        Inherits Curve
        Friend Vertices As New List(Of Point3d)

        Public Function AppendVertex(vertexToAppend As PolylineVertex3d) As ObjectId
            Return Append(vertexToAppend, Sub() Vertices.Add(vertexToAppend.Point))
        End Function

        ''' <summary>Turns the polyline into the cubic B-spline whose control frame its vertices are: the
        ''' curve runs from the first to the last vertex, in 8 segments per span (the CAD's SPLINESEGS).</summary>
        Public Sub SplineFit()
            Dim c = Vertices.ToArray(), n = c.Length, p = Math.Min(3, n - 1)
            If p < 2 Then Return
            Dim spans = n - p
            Dim knots = Enumerable.Range(0, n + p + 1).Select(Function(i) CDbl(Math.Min(Math.Max(i - p, 0), spans))).ToArray()
            Vertices.Clear()
            For s = 0 To spans * 8
                Dim u = s / 8.0, k = Math.Min(CInt(Math.Floor(u)) + p, n - 1)
                Dim d(p) As Point3d
                Array.Copy(c, k - p, d, 0, p + 1)
                For r = 1 To p ' de Boor
                    For j = p To r Step -1
                        Dim a = (u - knots(j + k - p)) / (knots(j + 1 + k - r) - knots(j + k - p))
                        d(j) = d(j - 1) + d(j - 1).GetVectorTo(d(j)).MultiplyBy(a)
                    Next
                Next
                Vertices.Add(d(p))
            Next
        End Sub

        Friend Overrides Function PathPoints() As List(Of Point3d)
            Return Vertices.ToList()
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Vertices = Vertices.Select(Function(p) transform.Apply(p)).ToList()
        End Sub

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "POLYLINE"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            For Each p In Vertices
                f.Add("v", p)
            Next
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            Vertices.AddRange(f.TakeAll("v").Select(Function(s) DwgFields.ParsePoint(s)))
        End Sub
    End Class

    Public Enum SweepOptionsAlignOption
        NoAlignment = 0
        AlignSweepEntityToPath = 1
    End Enum

    Partial Public Class SweepOptions
        Friend Align As SweepOptionsAlignOption
        Friend BasePoint As Point3d
        Friend Bank As Boolean
    End Class

    ''' <summary>Bank (the profile turning with a 3D path's twist) changes nothing here: the sweep turns
    ''' the profile by the shortest turn at each bend, which is what a planar path gives either way.</summary>
    Partial Public Class SweepOptionsBuilder
        Public Property Align As SweepOptionsAlignOption
        Public Property BasePoint As Point3d
        Public Property Bank As Boolean

        Public Function ToSweepOptions() As SweepOptions
            Return New SweepOptions With {.Align = Align, .BasePoint = BasePoint, .Bank = Bank}
        End Function
    End Class

    Public Structure Solid3dMassProperties
        Public ReadOnly Property Centroid As Point3d

        Friend Sub New(centroid As Point3d)
            Me.Centroid = centroid
        End Sub
    End Structure

    ''' <summary>A solid swept along a path: it keeps the profile as it stands at the path's start (an
    ''' outline, or a circle's centre and radius) and the path's points.</summary>
    Partial Public Class Solid3d
        Inherits Entity
        Friend Profile As New List(Of Point3d)
        Friend Radius As Double
        Friend Path As New List(Of Point3d)

        ''' <summary>The profile is a circle (square to the world Z axis) or a closed outline; the path a
        ''' line or polyline. Aligned, the profile is turned square to the path about the base point,
        ''' then moved with it to the path's start.</summary>
        Public Sub CreateSweptSolid(sweepEntity As Entity, pathEntity As Entity, sweepOptions As SweepOptions)
            Path = pathEntity.PathPoints()
            Dim normal = Vector3d.ZAxis
            If TypeOf sweepEntity Is Circle Then
                Profile = New List(Of Point3d) From {DirectCast(sweepEntity, Circle).Center}
                Radius = DirectCast(sweepEntity, Circle).Radius
            Else
                Profile = sweepEntity.PathPoints()
                If Profile.Count > 1 AndAlso Profile(0).DistanceTo(Profile(Profile.Count - 1)) < 0.000000001 Then Profile.RemoveAt(Profile.Count - 1)
                Radius = 0
                AreaCentroid(normal)
            End If
            If sweepOptions.Align = SweepOptionsAlignOption.AlignSweepEntityToPath Then
                Dim d = Path(0).GetVectorTo(Path(1)).GetNormal()
                If normal.DotProduct(d) < 0 Then normal = normal.MultiplyBy(-1)
                Dim m = Matrix3d.Turn(normal, d, sweepOptions.BasePoint), move = sweepOptions.BasePoint.GetVectorTo(Path(0))
                Profile = Profile.Select(Function(p) m.Apply(p) + move).ToList()
            End If
        End Sub

        ''' <summary>The profile's centroid (a circle's centre), and in normal its plane's normal.</summary>
        Private Function AreaCentroid(ByRef normal As Vector3d) As Point3d
            If Radius > 0 OrElse Profile.Count < 3 Then Return Profile(0)
            Dim n As New Vector3d(0, 0, 0)
            For k = 1 To Profile.Count - 2
                n = n.Plus(Profile(0).GetVectorTo(Profile(k)).CrossProduct(Profile(0).GetVectorTo(Profile(k + 1))))
            Next
            normal = n.GetNormal()
            Dim sum As New Vector3d(0, 0, 0), area = 0.0
            For k = 1 To Profile.Count - 2
                Dim a = Profile(0).GetVectorTo(Profile(k)).CrossProduct(Profile(0).GetVectorTo(Profile(k + 1))).DotProduct(normal)
                sum = sum.Plus(Point3d.Origin.GetVectorTo(Profile(0)).Plus(Point3d.Origin.GetVectorTo(Profile(k))).Plus(Point3d.Origin.GetVectorTo(Profile(k + 1))).MultiplyBy(a / 3))
                area += a
            Next
            Return Point3d.Origin + sum.MultiplyBy(1 / area)
        End Function

        ''' <summary>Centroid: the path's segments weighted by their length, each carrying the profile's
        ''' centroid as it lies beside that segment.</summary>
        Public ReadOnly Property MassProperties As Solid3dMassProperties
            Get
                Dim normal As Vector3d, offset = Path(0).GetVectorTo(AreaCentroid(normal))
                Dim sum As New Vector3d(0, 0, 0), total = 0.0
                For i = 0 To Path.Count - 2
                    Dim d = Path(i).GetVectorTo(Path(i + 1))
                    If i > 0 Then offset = Matrix3d.Turn(Path(i - 1).GetVectorTo(Path(i)).GetNormal(), d.GetNormal(), Point3d.Origin).ApplyVector(offset)
                    sum = sum.Plus(Point3d.Origin.GetVectorTo(Path(i)).Plus(d.MultiplyBy(0.5)).Plus(offset).MultiplyBy(d.Length))
                    total += d.Length
                Next
                Return New Solid3dMassProperties(Point3d.Origin + sum.MultiplyBy(1 / total))
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Profile = Profile.Select(Function(p) transform.Apply(p)).ToList()
            Path = Path.Select(Function(p) transform.Apply(p)).ToList()
            Radius *= transform.ScaleFactor
        End Sub

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "3DSOLID"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            If Radius > 0 Then f.Add("radius", Radius)
            Profile.ForEach(Sub(p) f.Add("p", p))
            Path.ForEach(Sub(p) f.Add("path", p))
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            Radius = f.TakeNum("radius", 0)
            Profile = f.TakeAll("p").Select(Function(s) DwgFields.ParsePoint(s)).ToList()
            Path = f.TakeAll("path").Select(Function(s) DwgFields.ParsePoint(s)).ToList()
        End Sub
    End Class

End Namespace
