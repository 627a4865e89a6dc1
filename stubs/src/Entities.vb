' Stand-in of the CAD program's managed API (DatabaseServices): the entity types the plug-ins draw and read.
' Each concrete entity class names its DXF type (DxfName, used by selection filters and the drawing's text
' form) and writes/reads its own geometry fields (WriteTo/ReadFrom, see DrawingText.vb). A new entity type
' in another file only needs the same three overrides and a parameterless constructor (may be Friend):
' DrawingText finds every concrete Entity class of this assembly by reflection.
#If ACAD Then
Namespace Autodesk.AutoCAD.DatabaseServices
#Else
Namespace Teigha.DatabaseServices
#End If

    Public Enum TextHorizontalMode
        TextLeft = 0
        TextCenter = 1
        TextRight = 2
        TextAlign = 3
        TextMid = 4
        TextFit = 5
    End Enum

    Public Enum TextVerticalMode
        TextBase = 0
        TextBottom = 1
        TextVerticalMid = 2
        TextTop = 3
    End Enum

    Partial Public MustInherit Class Entity
        Inherits DBObject
        Public Property Layer As String = "0"
        ''' <summary>ACI colour: 256 = by layer, 0 = by block.</summary>
        Public Property ColorIndex As Integer = 256
        Public Property Visible As Boolean = True

        ''' <summary>Takes the drawing's current layer and colour by layer.</summary>
        Public Sub SetDatabaseDefaults(Optional db As Database = Nothing)
            If db Is Nothing Then db = Me.Db
            Layer = If(db Is Nothing, "0", db.CurrentLayer)
            ColorIndex = 256
        End Sub

        ''' <summary>DXF type name, e.g. LINE, INSERT.</summary>
        Friend MustOverride ReadOnly Property DxfName As String
        Friend MustOverride Sub WriteTo(f As DwgFields)
        Friend MustOverride Sub ReadFrom(f As DwgFields)
    End Class

    Partial Public MustInherit Class Curve
        Inherits Entity
    End Class

    Partial Public Class Line
        Inherits Curve
        Public Shadows Property StartPoint As Point3d
        Public Property EndPoint As Point3d

        Public Sub New()
        End Sub

        Public Sub New(startPoint As Point3d, endPoint As Point3d)
            Me.StartPoint = startPoint : Me.EndPoint = endPoint
        End Sub

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "LINE"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            f.Add("start", StartPoint) : f.Add("end", EndPoint)
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            StartPoint = f.TakePoint("start") : EndPoint = f.TakePoint("end")
        End Sub
    End Class

    Partial Public Class Circle
        Inherits Curve
        Public Property Center As Point3d
        Public Property Radius As Double

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "CIRCLE"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            f.Add("center", Center) : f.Add("radius", Radius)
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            Center = f.TakePoint("center") : Radius = f.TakeNum("radius", 0)
        End Sub
    End Class

    Partial Public Class DBPoint
        Inherits Entity
        Public Property Position As Point3d

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "POINT"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            f.Add("pos", Position)
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            Position = f.TakePoint("pos")
        End Sub
    End Class

    Partial Public Class DBText
        Inherits Entity
        Public Property Position As Point3d
        Public Property AlignmentPoint As Point3d
        Public Property TextString As String = ""
        Public Property Height As Double
        Public Property Rotation As Double
        Public Property WidthFactor As Double = 1
        Public Property HorizontalMode As TextHorizontalMode
        Public Property VerticalMode As TextVerticalMode

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "TEXT"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            f.Add("pos", Position) : f.Add("text", TextString) : f.Add("height", Height) : f.Add("rot", Rotation)
            If WidthFactor <> 1 Then f.Add("width", WidthFactor)
            If HorizontalMode <> 0 OrElse VerticalMode <> 0 Then f.Add("hmode", CInt(HorizontalMode)) : f.Add("vmode", CInt(VerticalMode)) : f.Add("align", AlignmentPoint)
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            Position = f.TakePoint("pos") : TextString = If(f.Take("text"), "") : Height = f.TakeNum("height", 0) : Rotation = f.TakeNum("rot", 0)
            WidthFactor = f.TakeNum("width", 1)
            HorizontalMode = CInt(f.TakeNum("hmode", 0)) : VerticalMode = CInt(f.TakeNum("vmode", 0))
            AlignmentPoint = f.TakePoint("align", Position)
        End Sub
    End Class

    Partial Public Class BlockReference
        Inherits Entity
        Private btrId As ObjectId
        Public Property Position As Point3d
        Public Property Rotation As Double
        ''' <summary>Uniform scale, kept for the drawing's text form.</summary>
        Friend Scale As Double = 1

        Friend Sub New()
        End Sub

        Public Sub New(position As Point3d, blockTableRecord As ObjectId)
            Me.Position = position : btrId = blockTableRecord
        End Sub

        Public ReadOnly Property BlockTableRecord As ObjectId
            Get
                Return btrId
            End Get
        End Property

        ''' <summary>Name of the block definition.</summary>
        Friend ReadOnly Property BlockName As String
            Get
                If Not btrId.IsValid Then Return ""
                Return DirectCast(btrId.Db.Objects(btrId.H), BlockTableRecord).Name
            End Get
        End Property

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "INSERT"
            End Get
        End Property

        Friend Overrides Sub WriteTo(f As DwgFields)
            f.Add("block", BlockName) : f.Add("pos", Position) : f.Add("rot", Rotation) : f.Add("scale", Scale)
            WriteAttributes(f)
        End Sub

        ''' <summary>A block not yet defined in the drawing is defined (empty) on the fly.</summary>
        Friend Overrides Sub ReadFrom(f As DwgFields)
            Dim name = f.Take("block")
            If String.IsNullOrEmpty(name) Then Throw New FormatException("INSERT needs block=")
            If Not f.Db.Blocks.Has(name) Then f.Db.Blocks.Add(New BlockTableRecord With {.Name = name})
            btrId = f.Db.Blocks(name)
            Position = f.TakePoint("pos") : Rotation = f.TakeNum("rot", 0) : Scale = f.TakeNum("scale", 1)
            ReadAttributes(f)
        End Sub
    End Class

    ''' <summary>A lightweight polyline: 2D vertices with bulge and widths, at an elevation.</summary>
    Partial Public Class Polyline
        Inherits Curve
        Friend Structure Vertex
            Friend Pt As Point2d
            Friend Bulge, StartWidth, EndWidth As Double
        End Structure
        Friend Vertices As New List(Of Vertex)
        Public Property Closed As Boolean
        Public Property Elevation As Double

        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            Vertices.Insert(index, New Vertex With {.Pt = pt, .Bulge = bulge, .StartWidth = startWidth, .EndWidth = endWidth})
        End Sub

        Public Sub SetStartWidthAt(index As Integer, startWidth As Double)
            Dim v = Vertices(index) : v.StartWidth = startWidth : Vertices(index) = v
        End Sub

        Public Sub SetEndWidthAt(index As Integer, endWidth As Double)
            Dim v = Vertices(index) : v.EndWidth = endWidth : Vertices(index) = v
        End Sub

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "LWPOLYLINE"
            End Get
        End Property

        ''' <summary>Fields: closed=0/1 elev=z, then one v=x,y,bulge,startwidth,endwidth per vertex.</summary>
        Friend Overrides Sub WriteTo(f As DwgFields)
            f.Add("closed", Closed) : f.Add("elev", Elevation)
            For Each v In Vertices
                f.Add("v", DwgFields.Num(v.Pt.X) & "," & DwgFields.Num(v.Pt.Y) & "," & DwgFields.Num(v.Bulge) & "," & DwgFields.Num(v.StartWidth) & "," & DwgFields.Num(v.EndWidth))
            Next
        End Sub

        Friend Overrides Sub ReadFrom(f As DwgFields)
            Closed = f.TakeNum("closed", 0) <> 0 : Elevation = f.TakeNum("elev", 0)
            For Each t In f.TakeAll("v")
                Dim n = t.Split(","c).Select(Function(s) DwgFields.ParseNum(s)).Concat({0.0, 0, 0}).ToArray()
                AddVertexAt(Vertices.Count, New Point2d(n(0), n(1)), n(2), n(3), n(4))
            Next
        End Sub
    End Class

End Namespace
