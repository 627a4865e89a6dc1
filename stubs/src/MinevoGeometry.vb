' Stand-in of the CAD program's managed API (Geometry), the part that 001's sewer network needs beyond
' 005's: transformation matrices (moving, scaling about a point, aligning one coordinate system onto
' another), a point's coordinates by index, and point collections made from an array.
#If ACAD Then
Namespace Autodesk.AutoCAD.Geometry
#Else
Namespace Teigha.Geometry
#End If

    ''' <summary>An affine transformation: a point (x, y, z) goes to T + x·X + y·Y + z·Z, where X, Y, Z
    ''' are the images of the axes and T that of the origin.</summary>
    Public Structure Matrix3d
        Friend ReadOnly X, Y, Z, T As Vector3d

        Friend Sub New(x As Vector3d, y As Vector3d, z As Vector3d, t As Vector3d)
            Me.X = x : Me.Y = y : Me.Z = z : Me.T = t
        End Sub

        Public Shared Function Scaling(scaleAll As Double, center As Point3d) As Matrix3d
            Return New Matrix3d(Vector3d.XAxis.MultiplyBy(scaleAll), Vector3d.YAxis.MultiplyBy(scaleAll), Vector3d.ZAxis.MultiplyBy(scaleAll),
                                Point3d.Origin.GetVectorTo(center).MultiplyBy(1 - scaleAll))
        End Function

        Public Shared Function Displacement(vector As Vector3d) As Matrix3d
            Return New Matrix3d(Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis, vector)
        End Function

        ''' <summary>Takes the point with coordinates (a, b, c) in the first system to the point with
        ''' the same coordinates in the second.</summary>
        Public Shared Function AlignCoordinateSystem(fromOrigin As Point3d, fromXAxis As Vector3d, fromYAxis As Vector3d, fromZAxis As Vector3d,
                                                     toOrigin As Point3d, toXAxis As Vector3d, toYAxis As Vector3d, toZAxis As Vector3d) As Matrix3d
            ' The rows of the first system's inverse are the cross products of its axes over its determinant.
            Dim d = fromXAxis.DotProduct(fromYAxis.CrossProduct(fromZAxis))
            Dim r1 = fromYAxis.CrossProduct(fromZAxis).MultiplyBy(1 / d), r2 = fromZAxis.CrossProduct(fromXAxis).MultiplyBy(1 / d), r3 = fromXAxis.CrossProduct(fromYAxis).MultiplyBy(1 / d)
            Dim target As New Matrix3d(toXAxis, toYAxis, toZAxis, New Vector3d(0, 0, 0))
            Dim m As New Matrix3d(target.ApplyVector(New Vector3d(r1.X, r2.X, r3.X)), target.ApplyVector(New Vector3d(r1.Y, r2.Y, r3.Y)),
                                  target.ApplyVector(New Vector3d(r1.Z, r2.Z, r3.Z)), New Vector3d(0, 0, 0))
            Return New Matrix3d(m.X, m.Y, m.Z, Point3d.Origin.GetVectorTo(toOrigin).Plus(m.ApplyVector(Point3d.Origin.GetVectorTo(fromOrigin)).MultiplyBy(-1)))
        End Function

        ''' <summary>A block reference's placement: the definition's base point to the position, turned
        ''' by the rotation about Z and scaled.</summary>
        Friend Shared Function Placement(position As Point3d, rotation As Double, scale As Double, basePoint As Point3d) As Matrix3d
            Dim c = Math.Cos(rotation) * scale, s = Math.Sin(rotation) * scale
            Dim m As New Matrix3d(New Vector3d(c, s, 0), New Vector3d(-s, c, 0), Vector3d.ZAxis.MultiplyBy(scale), New Vector3d(0, 0, 0))
            Return New Matrix3d(m.X, m.Y, m.Z, Point3d.Origin.GetVectorTo(position).Plus(m.ApplyVector(Point3d.Origin.GetVectorTo(basePoint)).MultiplyBy(-1)))
        End Function

        ''' <summary>The shortest turn about center that takes the unit vector a onto the unit vector b
        ''' (none when they point opposite ways).</summary>
        Friend Shared Function Turn(a As Vector3d, b As Vector3d, center As Point3d) As Matrix3d
            Dim v = a.CrossProduct(b), c = a.DotProduct(b)
            Dim r As Func(Of Vector3d, Vector3d) = Function(p) If(1 + c < 0.000000000001, p, p.MultiplyBy(c).Plus(v.CrossProduct(p)).Plus(v.MultiplyBy(v.DotProduct(p) / (1 + c))))
            Dim m As New Matrix3d(r(Vector3d.XAxis), r(Vector3d.YAxis), r(Vector3d.ZAxis), New Vector3d(0, 0, 0))
            Dim o = Point3d.Origin.GetVectorTo(center)
            Return New Matrix3d(m.X, m.Y, m.Z, o.Plus(m.ApplyVector(o).MultiplyBy(-1)))
        End Function

        Friend Function ApplyVector(v As Vector3d) As Vector3d
            Return X.MultiplyBy(v.X).Plus(Y.MultiplyBy(v.Y)).Plus(Z.MultiplyBy(v.Z))
        End Function

        Friend Function Apply(p As Point3d) As Point3d
            Return Point3d.Origin + ApplyVector(Point3d.Origin.GetVectorTo(p)).Plus(T)
        End Function

        ''' <summary>How much lengths grow (the transformations used here scale evenly).</summary>
        Friend ReadOnly Property ScaleFactor As Double
            Get
                Return X.Length
            End Get
        End Property

        ''' <summary>How far the X axis is turned in plan, in radians.</summary>
        Friend ReadOnly Property PlanRotation As Double
            Get
                Return Math.Atan2(X.Y, X.X)
            End Get
        End Property
    End Structure

    Partial Public Structure Vector3d
        Friend Function MultiplyBy(s As Double) As Vector3d
            Return New Vector3d(X * s, Y * s, Z * s)
        End Function

        Friend Function Plus(v As Vector3d) As Vector3d
            Return New Vector3d(X + v.X, Y + v.Y, Z + v.Z)
        End Function
    End Structure

    Partial Public Structure Point3d
        ''' <summary>Coordinate 0, 1 or 2 (X, Y, Z), as p(0).</summary>
        Default Public ReadOnly Property Item(index As Integer) As Double
            Get
                Return Coordinate(index)
            End Get
        End Property
    End Structure

    Partial Public Class Point3dCollection
        Public Sub New()
        End Sub

        Public Sub New(value As Point3d())
            MyBase.New(New List(Of Point3d)(value))
        End Sub
    End Class

End Namespace
