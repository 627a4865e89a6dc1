' Stand-in of the CAD program's managed API (Geometry), the part that 005's node elements need beyond the
' core: point comparison within a tolerance (its jig), and 2D vectors with their angle (its labels).
#If ACAD Then
Namespace Autodesk.AutoCAD.Geometry
#Else
Namespace Teigha.Geometry
#End If

    ''' <summary>How far apart two points (or vectors) may be and still be equal.</summary>
    Partial Public Structure Tolerance
        Public ReadOnly EqualVector, EqualPoint As Double

        Public Sub New(equalVector As Double, equalPoint As Double)
            Me.EqualVector = equalVector : Me.EqualPoint = equalPoint
        End Sub
    End Structure

    Partial Public Structure Point3d
        Public Function IsEqualTo(p As Point3d, tolerance As Tolerance) As Boolean
            Return DistanceTo(p) <= tolerance.EqualPoint
        End Function
    End Structure

    Partial Public Structure Point2d
        Public Function GetVectorTo(p As Point2d) As Vector2d
            Return New Vector2d(p.X - X, p.Y - Y)
        End Function
    End Structure

    Partial Public Structure Vector2d
        Public ReadOnly X, Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub

        ''' <summary>Counterclockwise from the X axis, in radians, 0 up to 2π.</summary>
        Public ReadOnly Property Angle As Double
            Get
                Dim a = Math.Atan2(Y, X)
                Return If(a < 0, a + 2 * Math.PI, a)
            End Get
        End Property
    End Structure

End Namespace
