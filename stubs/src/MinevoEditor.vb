' Stand-in of the CAD program's managed API (EditorInput, GraphicsInterface), the part that 001's sewer
' network needs beyond 005's: jigs that draw their own preview (DrawJig and WorldDraw), and the point
' monitor. A DrawJig takes one point line like an EntityJig: its Sampler acquires the point, then its
' WorldDraw draws the preview, which the host keeps as transient lines and circles (nothing is added to
' the drawing). Each point an Editor prompt takes is also the cursor's point: the point monitor's handlers
' run with it, with the entities within the pick box around it, and their tool tip text is echoed.
#If ACAD Then
Namespace Autodesk.AutoCAD.GraphicsInterface
#Else
Namespace Teigha.GraphicsInterface
#End If

    ''' <summary>The preview geometry of one WorldDraw: what was drawn, as lines and circles.</summary>
    Partial Public Class WorldGeometry
        Friend ReadOnly Lines As New List(Of Tuple(Of Point3d, Point3d))
        Friend ReadOnly Circles As New List(Of Tuple(Of Point3d, Double))

        Public Function WorldLine(startPoint As Point3d, endPoint As Point3d) As Boolean
            Lines.Add(Tuple.Create(startPoint, endPoint))
            Return True
        End Function

        Public Function Circle(center As Point3d, radius As Double, normal As Vector3d) As Boolean
            Circles.Add(Tuple.Create(center, radius))
            Return True
        End Function
    End Class

    Partial Public Class WorldDraw
        Public ReadOnly Property Geometry As New WorldGeometry
    End Class

End Namespace

#If ACAD Then
Namespace Autodesk.AutoCAD.EditorInput
#Else
Namespace Bricscad.EditorInput
#End If

    Partial Public MustInherit Class DrawJig
        Protected MustOverride Function Sampler(prompts As JigPrompts) As SamplerStatus
        Protected MustOverride Function WorldDraw(draw As WorldDraw) As Boolean

        ''' <summary>The preview of the last sample.</summary>
        Friend Property Preview As WorldDraw

        ''' <summary>As the mouse would, the cursor first samples where it rests (the last point typed),
        ''' then the point of the line.</summary>
        Friend Function Run(prompts As JigPrompts) As PromptStatus
            prompts.Kursor = Editor.Kursor
            Sampler(prompts)
            prompts.Kursor = Nothing
            Dim s = Sampler(prompts)
            If s = SamplerStatus.Cancel Then Return PromptStatus.Cancel
            If prompts.LastStatus <> PromptStatus.OK Then Return prompts.LastStatus
            Preview = New WorldDraw
            WorldDraw(Preview)
            prompts.MonitorAgain()
            Return PromptStatus.OK
        End Function
    End Class

    Partial Public Class JigPrompts
        ''' <summary>The status of the last AcquirePoint (None for an accepted Enter).</summary>
        Friend Property LastStatus As PromptStatus = PromptStatus.OK
        Friend Property LastPoint As Point3d
        ''' <summary>A point the next AcquirePoint answers without asking: the cursor where it rests.</summary>
        Friend Property Kursor As Point3d?

        ''' <summary>The cursor rests on the point once the preview is drawn: the monitor runs again and sees what it computed.</summary>
        Friend Sub MonitorAgain()
            ed.MonitorPoint(LastPoint)
        End Sub
    End Class

    Public Class InputPointContext
        Public ReadOnly Property RawPoint As Point3d
        Public ReadOnly Property DrawContext As New WorldDraw
        Private ReadOnly picked As FullSubentityPath()

        Friend Sub New(point As Point3d, picked As FullSubentityPath())
            RawPoint = point
            Me.picked = picked
        End Sub

        Public Function GetPickedEntities() As FullSubentityPath()
            Return CType(picked.Clone(), FullSubentityPath())
        End Function
    End Class

    Public Class PointMonitorEventArgs
        Inherits EventArgs
        Public ReadOnly Property Context As InputPointContext
        Friend ReadOnly ToolTip As New Text.StringBuilder

        Friend Sub New(context As InputPointContext)
            Me.Context = context
        End Sub

        Public Sub AppendToolTipText(value As String)
            ToolTip.Append(value)
        End Sub
    End Class

    Public Delegate Sub PointMonitorEventHandler(sender As Object, e As PointMonitorEventArgs)

    Partial Public Class Editor
        Public Event PointMonitor As PointMonitorEventHandler
        ''' <summary>Where the one mouse of the program rests: the last point typed.</summary>
        Friend Shared Kursor As Point3d

        ''' <summary>The pick box: entities whose geometry passes within this distance of the point.</summary>
        Friend Const PickBox = 0.5

        ''' <summary>The result is a PromptPointResult with the point the jig took, as the jigs read it.</summary>
        Public Function Drag(jig As DrawJig) As PromptResult
            Dim prompts As New JigPrompts(Me)
            Dim status = jig.Run(prompts)
            Return New PromptPointResult(status, prompts.LastPoint)
        End Function

        ''' <summary>Runs the point monitor's handlers for the cursor at pt and echoes their tool tip.</summary>
        Friend Sub MonitorPoint(pt As Point3d)
            If PointMonitorEvent Is Nothing Then Return
            Dim db = doc.Database
            Dim near = ModelSpace().Where(Function(e) e.Visible AndAlso e.DistanceTo(pt) <= PickBox).Select(Function(e) New FullSubentityPath(e.ObjectId)).ToArray()
            Dim args As New PointMonitorEventArgs(New InputPointContext(pt, near))
            RaiseEvent PointMonitor(Me, args)
            If args.ToolTip.Length > 0 Then WriteMessage(args.ToolTip.ToString() & vbLf)
        End Sub
    End Class

End Namespace

#If ACAD Then
Namespace Autodesk.AutoCAD.DatabaseServices
#Else
Namespace Teigha.DatabaseServices
#End If

    Public Structure SubentityId
        Public ReadOnly Property Index As Long
    End Structure

    ''' <summary>The path to one picked entity of the model space (no nesting here: one id).</summary>
    Partial Public Class FullSubentityPath
        Private ReadOnly ids As ObjectId()

        Friend Sub New(id As ObjectId)
            ids = {id}
        End Sub

        Public Function GetObjectIds() As ObjectId()
            Return CType(ids.Clone(), ObjectId())
        End Function

        Public ReadOnly Property SubentId As SubentityId
    End Class

    ''' <summary>How far an entity lies from a point in plan (the pick box of the point monitor).</summary>
    Partial Public MustInherit Class Entity
        Friend Overridable Function DistanceTo(pt As Point3d) As Double
            Return Double.MaxValue
        End Function

        Friend Shared Function SegmentDistance(pt As Point3d, a As Point3d, b As Point3d) As Double
            Dim dx = b.X - a.X, dy = b.Y - a.Y, l2 = dx * dx + dy * dy
            Dim t = If(l2 = 0, 0, Math.Max(0, Math.Min(1, ((pt.X - a.X) * dx + (pt.Y - a.Y) * dy) / l2)))
            Return Math.Sqrt((a.X + t * dx - pt.X) ^ 2 + (a.Y + t * dy - pt.Y) ^ 2)
        End Function

        Friend Shared Function PlanDistance(pt As Point3d, p As Point3d) As Double
            Return Math.Sqrt((p.X - pt.X) ^ 2 + (p.Y - pt.Y) ^ 2)
        End Function
    End Class

    Partial Public Class Line
        Friend Overrides Function DistanceTo(pt As Point3d) As Double
            Return SegmentDistance(pt, StartPoint, EndPoint)
        End Function
    End Class

    Partial Public Class Circle
        Friend Overrides Function DistanceTo(pt As Point3d) As Double
            Return Math.Abs(PlanDistance(pt, Center) - Radius)
        End Function
    End Class

    Partial Public Class DBPoint
        Friend Overrides Function DistanceTo(pt As Point3d) As Double
            Return PlanDistance(pt, Position)
        End Function
    End Class

    Partial Public Class DBText
        Friend Overrides Function DistanceTo(pt As Point3d) As Double
            Return PlanDistance(pt, Position)
        End Function
    End Class

    Partial Public Class BlockReference
        Friend Overrides Function DistanceTo(pt As Point3d) As Double
            Return PlanDistance(pt, Position)
        End Function
    End Class

    Partial Public Class Polyline
        Friend Overrides Function DistanceTo(pt As Point3d) As Double
            Dim d = Double.MaxValue
            Dim n = Vertices.Count
            For i = 0 To n - If(Closed, 1, 2)
                Dim a = Vertices(i).Pt, b = Vertices((i + 1) Mod n).Pt
                d = Math.Min(d, SegmentDistance(pt, New Point3d(a.X, a.Y, 0), New Point3d(b.X, b.Y, 0)))
            Next
            Return d
        End Function
    End Class

End Namespace
