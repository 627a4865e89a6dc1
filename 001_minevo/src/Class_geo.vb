Option Explicit On
Imports Teigha.Geometry
Imports Teigha.GraphicsInterface
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Partial Public Class Class_geo
    Inherits DrawJig
    ''' <summary>
    ''' Previews a rectangle while the user drags a point. StartJig hands the jig to the editor's
    ''' Drag, which calls Sampler to read the moving point and WorldDraw to redraw the outline
    ''' between that point and BasePt. StartJig records the outcome in identifikator_kvadrat and
    ''' returns the prompt result.
    ''' </summary>
    Dim BasePt As Point3d
    Dim myPR As Bricscad.EditorInput.PromptPointResult

    Public Function StartJig() As Bricscad.EditorInput.PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ' Drag keeps sampling and redrawing until the user picks a point or cancels, and its
        ' result is kept in myPR.
        myPR = ed.Drag(Me)
        Dim myPRstatus As PromptStatus

        ' The body runs once: OK returns at once with identifikator_kvadrat set to 1; any other
        ' status ends the loop and sets it to 0.
        Do
            myPRstatus = myPR.Status
            If myPRstatus = PromptStatus.OK Then
                identifikator_kvadrat = 1
                Return myPR
            End If
        Loop While myPR.Status = PromptStatus.OK
        identifikator_kvadrat = 0
        Return myPR
    End Function

    Protected Overrides Function Sampler(prompts As JigPrompts) As SamplerStatus
        ' The SamplerStatus that tocka_jiga returns tells Drag whether to redraw.
        Return tocka_jiga(prompts, "Druga tocka :", BasePt, vrati_tocku_kvadrat)
    End Function

    Protected Overrides Function WorldDraw(ByVal draw As WorldDraw) As Boolean 

        ' Only X and Y are read from both corners, so any Z value is dropped.
        Dim ax As Double = posalji_tocku_kvadrat.X
        Dim ay As Double = posalji_tocku_kvadrat.Y
        Dim bx As Double = BasePt.X
        Dim by As Double = BasePt.Y

        ' Outline between opposite corners at Z = 0; corners (0,0) and (4,2) give (0,0), (0,2),
        ' (4,2), (4,0).
        draw.Geometry.WorldLine(New Point3d(ax, ay, 0), New Point3d(ax, by, 0))
        draw.Geometry.WorldLine(New Point3d(ax, by, 0), New Point3d(bx, by, 0))
        draw.Geometry.WorldLine(New Point3d(bx, by, 0), New Point3d(bx, ay, 0))
        draw.Geometry.WorldLine(New Point3d(bx, ay, 0), New Point3d(ax, ay, 0))
        Return True
    End Function
End Class
