' Stand-in of the CAD program's managed API (EditorInput), the part that 005's node elements need beyond
' the core: picking a point or one entity on the command line, and dragging an entity with a jig. As in
' the core, prompts take the host's input lines (Host.vb: Ask): a point is x,y or x,y,z, an entity its
' handle, ESC cancels. A jig takes one point line: its Sampler acquires that point, then Update moves
' the entity there.
#If ACAD Then
Namespace Autodesk.AutoCAD.EditorInput
#Else
Namespace Bricscad.EditorInput
#End If

    Public Enum SamplerStatus
        OK
        NoChange
        Cancel
    End Enum

    <Flags>
    Public Enum UserInputControls
        GovernedByOrthoMode = 1
        NullResponseAccepted = 8
        Accept3dCoordinates = 128
    End Enum

    Partial Public Class PromptResult
        Public ReadOnly Property Status As PromptStatus

        Friend Sub New(status As PromptStatus)
            Me.Status = status
        End Sub
    End Class

    Partial Public Class PromptPointResult
        Inherits PromptResult
        Public ReadOnly Property Value As Point3d

        Friend Sub New(status As PromptStatus, value As Point3d)
            MyBase.New(status)
            Me.Value = value
        End Sub
    End Class

    Partial Public Class PromptEntityResult
        Inherits PromptResult
        Public ReadOnly Property ObjectId As ObjectId

        Friend Sub New(status As PromptStatus, id As ObjectId)
            MyBase.New(status)
            ObjectId = id
        End Sub
    End Class

    ''' <summary>The base point only draws a rubber band line in the CAD, which has no use here.</summary>
    Partial Public Class PromptPointOptions
        Public Property Message As String
        Public Property UseBasePoint As Boolean
        Public Property BasePoint As Point3d

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Partial Public Class PromptEntityOptions
        Public Property Message As String
        Private rejectMessage As String = ""
        Private ReadOnly allowed As New List(Of KeyValuePair(Of Type, Boolean))

        Public Sub New(message As String)
            Me.Message = message
        End Sub

        Public Sub SetRejectMessage(message As String)
            rejectMessage = message
        End Sub

        ''' <summary>Once a class is added, only entities of the added classes can be picked (of exactly that
        ''' class when exactMatch, else also of classes derived from it).</summary>
        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            allowed.Add(New KeyValuePair(Of Type, Boolean)(type, exactMatch))
        End Sub

        Friend Function Allows(e As Entity) As Boolean
            Return allowed.Count = 0 OrElse allowed.Any(Function(a) e.GetType() Is a.Key OrElse (Not a.Value AndAlso a.Key.IsInstanceOfType(e)))
        End Function

        Friend ReadOnly Property Reject As String
            Get
                Return rejectMessage
            End Get
        End Property
    End Class

    Partial Public Class JigPromptPointOptions
        Public Property Message As String
        Public Property UserInputControls As UserInputControls

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    ''' <summary>What a jig's Sampler asks through: the point of the line the jig was given.</summary>
    Partial Public Class JigPrompts
        Private ReadOnly ed As Editor

        Friend Sub New(ed As Editor)
            Me.ed = ed
        End Sub

        ''' <summary>Without Accept3dCoordinates a typed Z is dropped (the point lies in the XY plane).</summary>
        Public Function AcquirePoint(options As JigPromptPointOptions) As PromptPointResult
            Dim r = If(Kursor.HasValue, New PromptPointResult(PromptStatus.OK, Kursor.Value), ed.AskPoint(options.Message, (options.UserInputControls And UserInputControls.NullResponseAccepted) <> 0))
            LastStatus = r.Status : LastPoint = r.Value
            If r.Status = PromptStatus.OK AndAlso (options.UserInputControls And UserInputControls.Accept3dCoordinates) = 0 Then
                Return New PromptPointResult(PromptStatus.OK, New Point3d(r.Value.X, r.Value.Y, 0))
            End If
            Return r
        End Function
    End Class

    Partial Public MustInherit Class EntityJig
        Private ReadOnly ent As Entity

        Protected Sub New(entity As Entity)
            ent = entity
        End Sub

        Protected ReadOnly Property Entity As Entity
            Get
                Return ent
            End Get
        End Property

        Protected MustOverride Function Sampler(prompts As JigPrompts) As SamplerStatus
        Protected MustOverride Function Update() As Boolean

        ''' <summary>One sample: Update runs when the Sampler moved the entity; Cancel ends the drag.</summary>
        Friend Function Run(prompts As JigPrompts) As PromptStatus
            Dim s = Sampler(prompts)
            If s = SamplerStatus.Cancel Then Return PromptStatus.Cancel
            If s = SamplerStatus.OK Then Update()
            Return PromptStatus.OK
        End Function
    End Class

    Partial Public Class Editor
        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Return AskPoint(options.Message)
        End Function

        ''' <summary>Asks until a point is typed; ESC or the end of input cancels.</summary>
        ''' <summary>With allowNone, an empty line (Enter) gives None. The point taken is also the cursor's
        ''' point: the point monitor's handlers run with it.</summary>
        Friend Function AskPoint(message As String, Optional allowNone As Boolean = False) As PromptPointResult
            Do
                Dim answer = Host.HostProgram.Ask(message.Trim())
                If answer Is Nothing Then Return New PromptPointResult(PromptStatus.Cancel, Point3d.Origin)
                If allowNone AndAlso answer.Trim() = "" Then Return New PromptPointResult(PromptStatus.None, Point3d.Origin)
                Try
                    Dim pt = DwgFields.ParsePoint(answer.Trim())
                    Kursor = pt
                    MonitorPoint(pt)
                    Return New PromptPointResult(PromptStatus.OK, pt)
                Catch ex As FormatException
                    WriteMessage("Invalid point." & vbLf)
                End Try
            Loop
        End Function

        ''' <summary>Asks until a visible entity of the model space, of an allowed class, is named by its
        ''' handle (else the reject message); ESC or the end of input cancels.</summary>
        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Do
                Dim answer = Host.HostProgram.Ask(options.Message.Trim())
                If answer Is Nothing Then Return New PromptEntityResult(PromptStatus.Cancel, ObjectId.Null)
                Dim e = TryCast(doc.Database.FromHandle(answer.Trim()), Entity)
                If e Is Nothing OrElse e.IsErased OrElse Not e.Visible OrElse e.Owner <> doc.Database.CurrentSpaceId Then
                    WriteMessage("Nothing selected." & vbLf)
                ElseIf Not options.Allows(e) Then
                    WriteMessage(options.Reject)
                Else
                    Return New PromptEntityResult(PromptStatus.OK, e.ObjectId)
                End If
            Loop
        End Function

        Public Function Drag(jig As EntityJig) As PromptResult
            Return New PromptResult(jig.Run(New JigPrompts(Me)))
        End Function
    End Class

End Namespace
