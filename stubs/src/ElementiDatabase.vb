' Stand-in of the CAD program's managed API (DatabaseServices), the part that 005's node elements need
' beyond the core: arcs and ellipses (entities of the drawing's text form: ARC center= radius= start=
' end=, angles in radians; ELLIPSE center= normal= major= ratio= start= end=), the layer table with
' the current layer, block definitions' origin and explodability, the UCS axes, and copies of objects.
#If ACAD Then
Namespace Autodesk.AutoCAD.DatabaseServices
#Else
Namespace Teigha.DatabaseServices
#End If

    ''' <summary>A circular arc, counterclockwise from the start to the end angle (radians, kept in 0..2π
    ''' as the CAD keeps them).</summary>
    Partial Public Class Arc
        Inherits Curve
        Friend Center As Point3d
        Friend Radius, StartAngle, EndAngle As Double

        Friend Sub New()
        End Sub

        Public Sub New(center As Point3d, radius As Double, startAngle As Double, endAngle As Double)
            Me.Center = center : Me.Radius = radius : Me.StartAngle = Turn(startAngle) : Me.EndAngle = Turn(endAngle)
        End Sub

        Friend Shared Function Turn(a As Double) As Double
            a = a Mod (2 * Math.PI)
            Return If(a < 0, a + 2 * Math.PI, a)
        End Function

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "ARC"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            f.Add("center", Center) : f.Add("radius", Radius) : f.Add("start", StartAngle) : f.Add("end", EndAngle)
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            Center = f.TakePoint("center") : Radius = f.TakeNum("radius", 0)
            StartAngle = Turn(f.TakeNum("start", 0)) : EndAngle = Turn(f.TakeNum("end", 0))
        End Sub
    End Class

    ''' <summary>An ellipse (or elliptical arc) in the plane of its normal: the major axis as a vector from
    ''' the center, the minor axis ratio × its length, parameters from the start to the end angle.</summary>
    Partial Public Class Ellipse
        Inherits Curve
        Friend Center As Point3d
        Friend Normal As Vector3d = Vector3d.ZAxis
        Friend MajorAxis As Vector3d = Vector3d.XAxis
        Friend RadiusRatio As Double = 1
        Friend StartAngle As Double
        Friend EndAngle As Double = 2 * Math.PI

        Friend Sub New()
        End Sub

        Public Sub New(center As Point3d, unitNormal As Vector3d, majorAxis As Vector3d, radiusRatio As Double, startAngle As Double, endAngle As Double)
            Me.Center = center : Normal = unitNormal.GetNormal() : Me.MajorAxis = majorAxis : Me.RadiusRatio = radiusRatio
            Me.StartAngle = startAngle : Me.EndAngle = endAngle
        End Sub

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "ELLIPSE"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            f.Add("center", Center) : f.Add("normal", New Point3d(Normal.X, Normal.Y, Normal.Z))
            f.Add("major", New Point3d(MajorAxis.X, MajorAxis.Y, MajorAxis.Z))
            f.Add("ratio", RadiusRatio) : f.Add("start", StartAngle) : f.Add("end", EndAngle)
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            Center = f.TakePoint("center")
            Dim n = f.TakePoint("normal", New Point3d(0, 0, 1)), m = f.TakePoint("major", New Point3d(1, 0, 0))
            Normal = New Vector3d(n.X, n.Y, n.Z) : MajorAxis = New Vector3d(m.X, m.Y, m.Z)
            RadiusRatio = f.TakeNum("ratio", 1) : StartAngle = f.TakeNum("start", 0) : EndAngle = f.TakeNum("end", 2 * Math.PI)
        End Sub
    End Class

    Partial Public Class LayerTable
        Inherits SymbolTable
    End Class

    Partial Public Class LayerTableRecord
        Inherits SymbolTableRecord
        Public Property IsOff As Boolean
        Public Property IsHidden As Boolean
        Public Property IsLocked As Boolean
    End Class

    Partial Public Class BlockTableRecord
        ''' <summary>The definition's base point: a reference at P shows the entities moved by P − Origin.</summary>
        Public Property Origin As Point3d
        Public Property Explodable As Boolean = True
    End Class

    Partial Public MustInherit Class DBObject
        ''' <summary>A copy of the object that belongs to no drawing yet (no handle, no owner).</summary>
        Public Function Clone() As Object
            Dim c = Snapshot()
            c.Db = Nothing : c.Id = ObjectId.Null : c.Owner = ObjectId.Null : c.Erased = False
            Return c
        End Function
    End Class

    Partial Public Class Database
        Private layId As ObjectId

        ''' <summary>A new drawing has the layer table with layer 0, the current layer.</summary>
        Private Sub InitMore()
            layId = AddObject(New LayerTable(), ObjectId.Null)
            Layers.Add(New LayerTableRecord With {.Name = "0"})
        End Sub

        Friend ReadOnly Property Layers As LayerTable
            Get
                Return DirectCast(Objects(layId.H), LayerTable)
            End Get
        End Property

        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return layId
            End Get
        End Property

        ''' <summary>The current layer's record (the one SetDatabaseDefaults gives new entities).</summary>
        Public ReadOnly Property Clayer As ObjectId
            Get
                Return Layers(CurrentLayer)
            End Get
        End Property

        ''' <summary>The UCS is the world's here.</summary>
        Public ReadOnly Property Ucsxdir As Vector3d
            Get
                Return Vector3d.XAxis
            End Get
        End Property

        Public ReadOnly Property Ucsydir As Vector3d
            Get
                Return Vector3d.YAxis
            End Get
        End Property
    End Class

End Namespace
