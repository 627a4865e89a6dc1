' Draws and moves temporary previews while the user picks points in BricsCAD. Two entity jigs move
' or turn a block reference that follows the cursor. Three draw jigs sketch a shaft outline or a
' frame around a base point. Two point-monitor handlers highlight the block or line under the
' cursor. No call returns results directly: each piece sets shared module-level flags and points
' (identifikator, identifikator1, identifikator_move, IDENTIFIKATOR_ISKOP, pokazatelj, objekt,
' vrati_tocku_PM, ES_LIN_PM_ID), and the calling commands read them after the drag or hover ends.
' Sizes are scaled by tempPi, which is 1 when ESS_SIT is "m" and 100 otherwise.
Imports System
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic


Imports System.Management
Imports System.Reflection.Assembly

Imports Teigha.Core
Imports Teigha.Runtime
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.Runtime
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports BrxDbg = Teigha.Runtime
Imports BrxApp = Bricscad.ApplicationServices.Application
Imports Teigha.GraphicsInterface
Imports Bricscad.PlottingServices
Imports Bricscad.Windows
Imports Application = Bricscad.ApplicationServices.Application

Imports System.Runtime.InteropServices.Marshal
Imports System.Security.Permissions

Imports Teigha.BoundaryRepresentation

Imports HWND = System.IntPtr


Partial Public Class Class1


End Class

''' <summary>
''' Entity jig that drags a block reference to a new insertion point; Sampler records the cursor and
''' Update moves the block there.
''' </summary>
Public Class insertBlock
    Inherits EntityJig


    ''' <summary>
    ''' Last accepted cursor point, written by Sampler and applied to the block by Update.
    ''' </summary>
    Private lastmousePosition As Point3d = New Point3d()

    Public Sub New(ent As Entity)
        MyBase.New(ent)

    End Sub

    ''' <summary>
    ''' Casts the jig's entity to BlockReference, so the jig must be built with a block reference.
    ''' </summary>
    Public Property jiggedBlockReference() As BlockReference
        Get
            Return Me.Entity
        End Get
        Set(ByVal Value As BlockReference)
        End Set
    End Property


    Public Property currentPosition() As Point3d
        Get
            Return Me.jiggedBlockReference.Position
        End Get
        Set(ByVal Value As Point3d)
        End Set
    End Property


    ''' <summary>
    ''' Enter or Esc gives a status other than OK, which cancels the drag and leaves identifikator
    ''' at 0 for the caller; an accepted point sets it to 1.
    ''' </summary>
    Protected Overrides Function Sampler(prompts As JigPrompts) As SamplerStatus
        Dim po As JigPromptPointOptions = New JigPromptPointOptions("Tocka ubacaja :")
        po.UserInputControls = (UserInputControls.Accept3dCoordinates Or UserInputControls.NullResponseAccepted)

        Dim ret As PromptPointResult = prompts.AcquirePoint(po)

        If ret.Status <> PromptStatus.OK Then
            identifikator = 0
            Return SamplerStatus.Cancel
        End If


        Dim point As New Point3d()
        point = ret.Value


        ' Update has already moved the block to the previous sample, so a cursor within 0.01 of
        ' that spot returns NoChange and skips a redraw.
        If point.IsEqualTo(Me.currentPosition, New Tolerance(0.01, 0.01)) Then
            Return SamplerStatus.NoChange
        End If

        Me.lastmousePosition = point

        identifikator = 1


        Return SamplerStatus.OK
    End Function


    ' Update pomice blockreference na koordinate koje je sampler uzeo
    Protected Overrides Function Update() As Boolean
        ' Moves the block to the sampled point; returning True tells the jig the entity changed.
        Me.jiggedBlockReference.Position = Me.lastmousePosition
        Return True
    End Function

End Class

''' <summary>
''' Entity jig that turns a block around its fixed insertion point toward the cursor; its outcome is
''' reported through identifikator1.
''' </summary>
Public Class rotateBlockJig
    Inherits EntityJig


    Private lastmousePosition As Point3d = New Point3d()

    Public Sub New(ent As Entity)
        MyBase.New(ent)

    End Sub

    Public Property jiggedBlockReference() As BlockReference
        Get
            Return Entity
        End Get
        Set(ByVal Value As BlockReference)
        End Set
    End Property


    Public Property currentPosition() As Point3d
        Get
            Return jiggedBlockReference.Position
        End Get
        Set(ByVal Value As Point3d)
        End Set
    End Property


    ''' <summary>
    ''' Ortho mode applies here, so with ortho on the cursor snaps to horizontal or vertical
    ''' directions from the base point.
    ''' </summary>
    Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
        Dim opts As JigPromptPointOptions = New JigPromptPointOptions("Rotacija :")
        opts.UserInputControls = _
        UserInputControls.Accept3dCoordinates Or _
        UserInputControls.NullResponseAccepted Or _
                UserInputControls.GovernedByOrthoMode

        Dim ret As PromptPointResult = prompts.AcquirePoint(opts)

        If ret.Status <> PromptStatus.OK Then ' slicno insert block jigu
            identifikator1 = 0
            Return SamplerStatus.Cancel
        End If


        Dim point As New Point3d()
        point = ret.Value


        ' The block's position never moves in this jig, so points within 0.05 of it are ignored;
        ' that keeps Update from taking the angle of a near-zero vector.
        If point.IsEqualTo(Me.currentPosition, New Tolerance(0.05, 0.05)) Then
            Return SamplerStatus.NoChange
        End If

        Me.lastmousePosition = point

        identifikator1 = 1

        Return SamplerStatus.OK
    End Function

    ''' <summary>
    ''' Works only in XY: the angle runs from the insertion point to the cursor, minus π/2, so a
    ''' cursor straight above the block gives rotation 0. A cursor directly to the right gives an
    ''' angle of 0 and a rotation of −π/2.
    ''' </summary>
    Protected Overrides Function Update() As Boolean

        Dim p1 As Point2d = New Point2d(Me.currentPosition.X, Me.currentPosition.Y)
        Dim p2 As Point2d = New Point2d(Me.lastmousePosition.X, Me.lastmousePosition.Y)

        Me.jiggedBlockReference.Rotation = p1.GetVectorTo(p2).Angle - Math.PI / 2
        Return True
    End Function

End Class
''' <summary>
''' Point-monitor handler that marks the block reference under the cursor with a small circle and
''' stores it in objekt.
''' </summary>
Class EditorSample
    Public Shared Sub OnPointMonitor(ByVal sender As Object, ByVal eventArgs As PointMonitorEventArgs)

        Dim id As ObjectId = ObjectId.Null
        Dim ed As Editor = CType(sender, Editor)
        Dim db As Document = ed.Document


        Dim tempPi As Integer

        ' With ESS_SIT "m" and ESS_POINTER 1, the marker radius is 0.1; any other unit setting
        ' makes it 10.
        If ESS_SIT = "m" Then
            tempPi = 1
        Else
            tempPi = 100
        End If


        Dim ctx As InputPointContext = eventArgs.Context
        ' Ovim se dobave entiteti koji su obuhvaceni pointerom
        Try


            Dim ipoints As String = Nothing
            Dim pickedEntities As FullSubentityPath() = eventArgs.Context.GetPickedEntities()

            Using tr As Transaction = db.TransactionManager.StartTransaction()

                ' Reset on every cursor move so the flag is 1 only while a block is actually under
                ' the cursor; objekt keeps the last block found.
                pokazatelj = 0
                ' Sorted by subentity index so the first block found is taken in a stable order.
                Array.Sort(Of FullSubentityPath)(pickedEntities, AddressOf EditorSample.sortByIds)
                For Each myEntityPath As FullSubentityPath In pickedEntities

                    Dim myIds As ObjectId() = myEntityPath.GetObjectIds()

                    If myIds.Length > 0 Then
                        ' Only the first ObjectId of each path is opened; entities other than
                        ' block references give Nothing and are skipped.
                        Dim myBlockReference As BlockReference = TryCast(tr.GetObject(myIds(myIds.GetLowerBound(0)), Teigha.DatabaseServices.OpenMode.ForRead), BlockReference)

                        If Not myBlockReference Is Nothing Then

                            pokazatelj = 1

                            ' 'ctx' stvara krugić na tocki

                            ctx.DrawContext.Geometry.Circle(myBlockReference.Position, 0.1 * ESS_POINTER * tempPi, Vector3d.ZAxis)

                            objekt = myBlockReference

                            ' Stops after the first block so just one marker is drawn per cursor
                            ' move.
                            Exit For

                        End If
                    End If
                Next
                tr.Commit()

            End Using

            eventArgs.AppendToolTipText(ipoints)

        Catch ex As System.Exception
            ' Failures are written to the command line rather than thrown, because an exception
            ' escaping a point-monitor event would interrupt the drag.
            ed.WriteMessage(vbLf & "Error: {0}" & vbLf & "StackTrace: {1}", ex.Message, ex.StackTrace)
        End Try
    End Sub



    ''' <summary>
    ''' Comparison used by Array.Sort; it orders paths by ascending subentity index.
    ''' </summary>
    Public Shared Function sortByIds(ByVal a As FullSubentityPath, ByVal b As FullSubentityPath) As Integer

        Return a.SubentId.Index.CompareTo(b.SubentId.Index)

    End Function
End Class
''' <summary>
''' Draw jig for moving an object: it draws the shaft outline and rubber-band lines around BasePt
''' while the user picks the new position.
''' </summary>
Public Class AU_DrawJig
    Inherits DrawJig


    Private BasePt As Point3d
    Private myPR As PromptPointResult


    ''' <summary>
    ''' The Do loop runs its body once. An OK drag sets identifikator_move to 1 and returns; any
    ''' other status falls out of the loop and sets it to 0, so callers can tell whether to keep the
    ''' first part of the insert.
    ''' </summary>
    Public Function StartJig() As PromptPointResult
        Dim ed As Editor = BrxApp.DocumentManager.MdiActiveDocument.Editor
        myPR = ed.Drag(Me)

        Do

            If myPR.Status = PromptStatus.OK Then
                identifikator_move = 1 ' ovo SET DA SE NE PONISTI PRVI DIO INSERTA
                Return myPR
            End If
        Loop While myPR.Status = PromptStatus.OK
        identifikator_move = 0

        Return myPR

    End Function

    Protected Overrides Function Sampler(prompts As JigPrompts) As SamplerStatus
        ' Sampling is delegated to tocka_jiga with the prompt, BasePt and vrati_tocku_move;
        ' WorldDraw then draws around whatever BasePt holds.
        Return tocka_jiga(prompts, "Nova pozicija :", BasePt, vrati_tocku_move)
    End Function

    Protected Overrides Function WorldDraw(draw As WorldDraw) As Boolean


        Dim tempPi As Integer

        If ESS_SIT = "m" Then
            tempPi = 1
        Else
            tempPi = 100
        End If


        If podatak2_move = "REVIZIJSKO OKNO" Then
            If podatak17_move = "OKRUGLO" Then
                ' podatak11_move is a diameter divided by 100 and scaled by tempPi. For "80" in
                ' metres the inner radius is 0.4 and the outer circle drawn next is 0.4 + 0.06 =
                ' 0.46; with tempPi 100 the radii are 40 and 46.
                draw.Geometry.Circle(BasePt, (CDec(podatak11_move) / 100 * tempPi) / 2, Vector3d.ZAxis)

                draw.Geometry.Circle(BasePt, (CDec(podatak11_move) / 100 * tempPi / 2) + (0.06 * tempPi), Vector3d.ZAxis)
            Else

                ' The rectangular shaft is built as a chain of PolarPoint calls, each offset by
                ' rotacija1_move; 1.57079633, 3.14159265 and 4.71238898 are π/2, π and 3π/2. The
                ' first two calls go half the depth (podatak12) and half the width (podatak11)
                ' from BasePt to reach the first corner. The next three calls walk the full width,
                ' full depth and full width back.
                Dim mpoint1 = PolarPoint(BasePt, 1.57079633 + rotacija1_move, CDec(podatak12_move) / 100 * tempPi / 2)
                Dim dlocation As Point3d = CType(mpoint1, Point3d)


                Dim mpoint2 = PolarPoint(dlocation, 3.14159265 + rotacija1_move, CDec(podatak11_move) / 100 * tempPi / 2)
                Dim kut1 As Point3d = CType(mpoint2, Point3d)

                Dim mpoint3 = PolarPoint(kut1, 0.0 + rotacija1_move, CDec(podatak11_move) / 100 * tempPi)
                Dim kut2 As Point3d = CType(mpoint3, Point3d)

                Dim mpoint4 = PolarPoint(kut2, 4.71238898 + rotacija1_move, CDec(podatak12_move) / 100 * tempPi)
                Dim kut3 As Point3d = CType(mpoint4, Point3d)

                Dim mpoint5 = PolarPoint(kut3, 3.14159265 + rotacija1_move, CDec(podatak11_move) / 100 * tempPi)
                Dim kut4 As Point3d = CType(mpoint5, Point3d)


                ' The four lines close the inner outline kut1→kut2→kut3→kut4→kut1.
                draw.Geometry.WorldLine(kut1, kut2)
                draw.Geometry.WorldLine(kut2, kut3)
                draw.Geometry.WorldLine(kut3, kut4)
                draw.Geometry.WorldLine(kut4, kut1)


                ' The outer outline repeats the chain with 0.1·tempPi added to each half-size,
                ' which is 0.2·tempPi on each full side. A 1.0 × 0.6 m inner rectangle gets a 1.2
                ' × 0.8 outer one.
                Dim mpoint6 = PolarPoint(BasePt, 1.57079633 + rotacija1_move, (CDec(podatak12_move) / 100 * tempPi / 2) + (0.1 * tempPi))
                Dim dlocation2 As Point3d = CType(mpoint6, Point3d)

                Dim mpoint7 = PolarPoint(dlocation2, 3.14159265 + rotacija1_move, (CDec(podatak11_move) / 100 * tempPi / 2) + (0.1 * tempPi))
                Dim kut5 As Point3d = CType(mpoint7, Point3d)

                Dim mpoint8 = PolarPoint(kut5, 0.0 + rotacija1_move, (CDec(podatak11_move) / 100 * tempPi) + (0.2 * tempPi))
                Dim kut6 As Point3d = CType(mpoint8, Point3d)

                Dim mpoint9 = PolarPoint(kut6, 4.71238898 + rotacija1_move, (CDec(podatak12_move) / 100 * tempPi) + (0.2 * tempPi))
                Dim kut7 As Point3d = CType(mpoint9, Point3d)

                Dim mpoint10 = PolarPoint(kut7, 3.14159265 + rotacija1_move, (CDec(podatak11_move) / 100 * tempPi) + (0.2 * tempPi))
                Dim kut8 As Point3d = CType(mpoint10, Point3d)


                draw.Geometry.WorldLine(kut5, kut6)
                draw.Geometry.WorldLine(kut6, kut7)
                draw.Geometry.WorldLine(kut7, kut8)
                draw.Geometry.WorldLine(kut8, kut5)

            End If

        End If

        ' VARIJABLA_MOVE holds "x;y" pairs separated by "/", for example "1;2/3;4". Each pair gets
        ' a rubber-band line from (x, y, 0) to BasePt; an empty string draws none.
        If Not VARIJABLA_MOVE = "" Then

            Dim split As String() = VARIJABLA_MOVE.Split("/")


            For i As Integer = 0 To UBound(split)
                Dim zapis_tocke As String = split(i)
                Dim koordinate_tocke As String() = zapis_tocke.Split(";")

                Dim variablaloc As Point3d = New Point3d(koordinate_tocke(0), koordinate_tocke(1), 0)

                draw.Geometry.WorldLine(variablaloc, BasePt)

            Next
        End If


        Return True

    End Function


End Class

''' <summary>
''' Point-monitor handler for lines. It reports the line under the cursor in ES_LIN_PM_ID and, when
''' an endpoint is near the cursor, snaps to it through vrati_tocku_PM and POKAZATELJ_LIN_KRAJA.
''' </summary>
Class EditorSample_LIN
    Public Shared Sub OnPointMonitor(ByVal sender As Object, ByVal eventArgs As PointMonitorEventArgs)

        Dim id As ObjectId = ObjectId.Null
        Dim ed As Editor = CType(sender, Editor)
        Dim db As Document = ed.Document


        Dim tempPi As Integer

        If ESS_SIT = "m" Then
            tempPi = 1
        Else
            tempPi = 100
        End If


        Dim ctx As InputPointContext = eventArgs.Context
        Try


            Dim ipoints As String = Nothing
            Dim pickedEntities As FullSubentityPath() = eventArgs.Context.GetPickedEntities()

            Using tr As Transaction = db.TransactionManager.StartTransaction()


                pokazatelj_LIN = 0
                ' Reuses EditorSample's comparison, which orders paths by ascending subentity
                ' index.
                Array.Sort(Of FullSubentityPath)(pickedEntities, AddressOf EditorSample.sortByIds)
                For Each myEntityPath As FullSubentityPath In pickedEntities

                    Dim myIds As ObjectId() = myEntityPath.GetObjectIds()

                    If myIds.Length > 0 Then
                        Dim myLine As Line = TryCast(tr.GetObject(myIds(myIds.GetLowerBound(0)), Teigha.DatabaseServices.OpenMode.ForRead), Line)


                        If Not myLine Is Nothing Then

                            pokazatelj_LIN = 1


                            'kontrola po x i y za pozicija relativno
                            If myLine.EndPoint.Y < ctx.RawPoint.Y + 0.03 * tempPi And myLine.EndPoint.Y > ctx.RawPoint.Y - 0.03 * tempPi And myLine.EndPoint.X < ctx.RawPoint.X + 0.03 * tempPi And myLine.EndPoint.X > ctx.RawPoint.X - 0.03 * tempPi Or _
                               myLine.StartPoint.Y < ctx.RawPoint.Y + 0.03 * tempPi And myLine.StartPoint.Y > ctx.RawPoint.Y - 0.03 * tempPi And myLine.StartPoint.X < ctx.RawPoint.X + 0.03 * tempPi And myLine.StartPoint.X > ctx.RawPoint.X - 0.03 * tempPi Then


                                POKAZATELJ_LIN_KRAJA = 1

                                ' Both endpoints are tested separately. If both fall inside the
                                ' square, the start point is tested second and wins in
                                ' vrati_tocku_PM, and two small markers are drawn.
                                If myLine.EndPoint.Y < ctx.RawPoint.Y + 0.03 * tempPi And myLine.EndPoint.Y > ctx.RawPoint.Y - 0.03 * tempPi And myLine.EndPoint.X < ctx.RawPoint.X + 0.03 * tempPi And myLine.EndPoint.X > ctx.RawPoint.X - 0.03 * tempPi Then

                                    vrati_tocku_PM = myLine.EndPoint
                                    POKAZATELJ_LIN_KRAJA = 1

                                    ctx.DrawContext.Geometry.Circle(myLine.EndPoint, 0.05 * ESS_POINTER * tempPi, Vector3d.ZAxis)

                                End If

                                If myLine.StartPoint.Y < ctx.RawPoint.Y + 0.03 * tempPi And myLine.StartPoint.Y > ctx.RawPoint.Y - 0.03 * tempPi And myLine.StartPoint.X < ctx.RawPoint.X + 0.03 * tempPi And myLine.StartPoint.X > ctx.RawPoint.X - 0.03 * tempPi Then

                                    vrati_tocku_PM = myLine.StartPoint
                                    POKAZATELJ_LIN_KRAJA = 1

                                    ctx.DrawContext.Geometry.Circle(myLine.StartPoint, 0.05 * ESS_POINTER * tempPi, Vector3d.ZAxis)


                                End If

                            Else

                                ' No endpoint is near, so a larger circle (radius
                                ' 0.1·ESS_POINTER·tempPi, twice the endpoint marker) is drawn at
                                ' the cursor and the end flag is cleared.
                                ctx.DrawContext.Geometry.Circle(ctx.RawPoint, 0.1 * ESS_POINTER * tempPi, Vector3d.ZAxis)
                                POKAZATELJ_LIN_KRAJA = 0

                            End If

                            ' Stored whether or not an endpoint matched, so the caller always
                            ' knows which line was hovered last.
                            ES_LIN_PM_ID = myLine.ObjectId


                            Exit For

                        End If
                    End If

                Next
                tr.Commit()

            End Using

            eventArgs.AppendToolTipText(ipoints)

        Catch ex As System.Exception
            ed.WriteMessage(vbLf & "Error: {0}" & vbLf & "StackTrace: {1}", ex.Message, ex.StackTrace)
        End Try
    End Sub

    Public Shared Function sortByIds(ByVal a As FullSubentityPath, ByVal b As FullSubentityPath) As Integer

        Return a.SubentId.Index.CompareTo(b.SubentId.Index)

    End Function
End Class
''' <summary>
''' Draw jig that previews a rectangular frame hanging right and down from the picked insertion
''' point; its result is reported through IDENTIFIKATOR_ISKOP.
''' </summary>
Public Class ISkop_DrawJig
    Inherits DrawJig


    Private BasePt As Point3d
    Private myPR As PromptPointResult


    ''' <summary>
    ''' Same single-pass pattern as AU_DrawJig.StartJig: OK sets IDENTIFIKATOR_ISKOP to 1, and any
    ''' other status sets it to 0.
    ''' </summary>
    Public Function StartJig() As PromptPointResult
        Dim ed As Editor = BrxApp.DocumentManager.MdiActiveDocument.Editor
        myPR = ed.Drag(Me)
        Do

            If myPR.Status = PromptStatus.OK Then
                IDENTIFIKATOR_ISKOP = 1 ' ovo SET DA SE NE PONISTI PRVI DIO INSERTA
                Return myPR
            End If
        Loop While myPR.Status = PromptStatus.OK
        IDENTIFIKATOR_ISKOP = 0

        Return myPR

    End Function

    Protected Overrides Function Sampler(prompts As JigPrompts) As SamplerStatus
        Return tocka_jiga(prompts, "Tocka ubacaja :", BasePt, VRATI_TOCKU_ISKOPA)
    End Function

    Protected Overrides Function WorldDraw(draw As WorldDraw) As Boolean
        ' Pravokutni okvir
        Dim ZP As New Point3d(BasePt.X, BasePt.Y, 0)

        ' The width is 29.7 per unit of broj_zaglavlja_PUBLIC and the height a fixed 21, drawn
        ' downward at 3π/2. For a value of 3 the frame is 89.1 × 21.
        Dim ZP_T1 = PolarPoint(ZP, 0.0, 29.7 * broj_zaglavlja_PUBLIC)
        Dim ZP_T1poly As Point3d = CType(ZP_T1, Point3d)
        draw.Geometry.WorldLine(ZP, ZP_T1poly)


        Dim ZP_T2 = PolarPoint(ZP, 4.71238898, 21)

        Dim ZP_T2poly As Point3d = CType(ZP_T2, Point3d)
        draw.Geometry.WorldLine(ZP, ZP_T2poly)


        Dim ZP_T3 = PolarPoint(ZP_T2poly, 0.0, 29.7 * broj_zaglavlja_PUBLIC)
        Dim ZP_T3poly As Point3d = CType(ZP_T3, Point3d)


        ' Bottom edge, then right edge; together with the two lines above they close the frame.
        draw.Geometry.WorldLine(ZP_T3poly, ZP_T2poly)

        draw.Geometry.WorldLine(ZP_T3poly, ZP_T1poly)

        Return True

    End Function


End Class
''' <summary>
''' Same frame preview as ISkop_DrawJig, but 42 wide per unit of broj_zaglavlja_PUBLIC and 29.7
''' high. It also sets IDENTIFIKATOR_ISKOP and samples into VRATI_TOCKU_ISKOPA.
''' </summary>
Public Class Tablica_ro_DrawJig
    Inherits DrawJig


    Private BasePt As Point3d
    Private myPR As PromptPointResult


    Public Function StartJig() As PromptPointResult
        Dim ed As Editor = BrxApp.DocumentManager.MdiActiveDocument.Editor
        myPR = ed.Drag(Me)
        Do

            If myPR.Status = PromptStatus.OK Then
                IDENTIFIKATOR_ISKOP = 1 ' ovo SET DA SE NE PONISTI PRVI DIO INSERTA
                Return myPR
            End If
        Loop While myPR.Status = PromptStatus.OK
        IDENTIFIKATOR_ISKOP = 0

        Return myPR

    End Function

    Protected Overrides Function Sampler(prompts As JigPrompts) As SamplerStatus
        Return tocka_jiga(prompts, "Tocka ubacaja :", BasePt, VRATI_TOCKU_ISKOPA)
    End Function

    Protected Overrides Function WorldDraw(draw As WorldDraw) As Boolean
        ' Pravokutni okvir
        Dim ZP As New Point3d(BasePt.X, BasePt.Y, 0)

        ' For broj_zaglavlja_PUBLIC = 2 the frame is 84 × 29.7, drawn right and down from ZP.
        Dim ZP_T1 = PolarPoint(ZP, 0.0, 42 * broj_zaglavlja_PUBLIC)
        Dim ZP_T1poly As Point3d = CType(ZP_T1, Point3d)
        draw.Geometry.WorldLine(ZP, ZP_T1poly)


        Dim ZP_T2 = PolarPoint(ZP, 4.71238898, 29.7)

        Dim ZP_T2poly As Point3d = CType(ZP_T2, Point3d)
        draw.Geometry.WorldLine(ZP, ZP_T2poly)


        Dim ZP_T3 = PolarPoint(ZP_T2poly, 0.0, 42 * broj_zaglavlja_PUBLIC)
        Dim ZP_T3poly As Point3d = CType(ZP_T3, Point3d)


        draw.Geometry.WorldLine(ZP_T3poly, ZP_T2poly)

        draw.Geometry.WorldLine(ZP_T3poly, ZP_T1poly)

        Return True

    End Function


End Class
