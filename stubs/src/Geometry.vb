' Stand-in of the CAD program's managed API (Geometry): points, vectors and planes in world
' coordinates, as the plug-ins use them. Written from the plug-ins' calls; plain vector arithmetic.
#If ACAD Then
Namespace Autodesk.AutoCAD.Geometry
#Else
Namespace Teigha.Geometry
#End If

    Partial Public Structure Point3d
        Public ReadOnly X, Y, Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property

        ''' <summary>Coordinate 0, 1 or 2 (X, Y, Z).</summary>
        Public ReadOnly Property Coordinate(index As Integer) As Double
            Get
                Select Case index
                    Case 0 : Return X
                    Case 1 : Return Y
                    Case 2 : Return Z
                End Select
                Throw New ArgumentOutOfRangeException(NameOf(index))
            End Get
        End Property

        Public Function DistanceTo(p As Point3d) As Double
            Return GetVectorTo(p).Length
        End Function

        Public Function GetVectorTo(p As Point3d) As Vector3d
            Return New Vector3d(p.X - X, p.Y - Y, p.Z - Z)
        End Function

        ''' <summary>The point in the plane's own 2D coordinates (its origin and in-plane axes).</summary>
        Public Function Convert2d(plane As Plane) As Point2d
            Dim d = plane.Origin.GetVectorTo(Me)
            Return New Point2d(d.DotProduct(plane.XAxis), d.DotProduct(plane.YAxis))
        End Function

        Public Shared Operator +(p As Point3d, v As Vector3d) As Point3d
            Return New Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z)
        End Operator

        Public Shared Operator -(p As Point3d, v As Vector3d) As Point3d
            Return New Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z)
        End Operator

        Public Shared Operator -(p As Point3d, q As Point3d) As Vector3d
            Return q.GetVectorTo(p)
        End Operator

        Public Overrides Function ToString() As String
            Return "(" & X & "," & Y & "," & Z & ")"
        End Function
    End Structure

    Partial Public Structure Point2d
        Public ReadOnly X, Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & X & "," & Y & ")"
        End Function
    End Structure

    Partial Public Structure Vector3d
        Public ReadOnly X, Y, Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared ReadOnly Property XAxis As Vector3d
            Get
                Return New Vector3d(1, 0, 0)
            End Get
        End Property

        Public Shared ReadOnly Property YAxis As Vector3d
            Get
                Return New Vector3d(0, 1, 0)
            End Get
        End Property

        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property

        Public Function DotProduct(v As Vector3d) As Double
            Return X * v.X + Y * v.Y + Z * v.Z
        End Function

        Public Function CrossProduct(v As Vector3d) As Vector3d
            Return New Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X)
        End Function

        Public Function GetNormal() As Vector3d
            Dim l = Length
            Return New Vector3d(X / l, Y / l, Z / l)
        End Function

        Public Overrides Function ToString() As String
            Return "(" & X & "," & Y & "," & Z & ")"
        End Function
    End Structure

    ''' <summary>A plane through a point with a normal. Its in-plane axes follow the DXF "arbitrary axis"
    ''' rule, so for the world Z normal they are the world X and Y axes.</summary>
    Partial Public Class Plane
        Friend ReadOnly Origin As Point3d
        Friend ReadOnly Normal, XAxis, YAxis As Vector3d

        Public Sub New(origin As Point3d, normal As Vector3d)
            Me.Origin = origin
            Me.Normal = normal.GetNormal()
            Dim w = If(Math.Abs(Me.Normal.X) < 1 / 64.0 AndAlso Math.Abs(Me.Normal.Y) < 1 / 64.0, Vector3d.YAxis, Vector3d.ZAxis)
            XAxis = w.CrossProduct(Me.Normal).GetNormal()
            YAxis = Me.Normal.CrossProduct(XAxis)
        End Sub
    End Class

    Partial Public Class Point3dCollection
        Inherits System.Collections.ObjectModel.Collection(Of Point3d)
    End Class

End Namespace
