' Lets the user pick a point by dragging in the active document's editor and records the outcome
' in Base.identifikator_uzduzni. During StartJig's drag the editor repeatedly calls Sampler, which
' hands the prompt, BasePt and Base.vrati_tocku_uzduzni to tocka_jiga.
Imports Base = minevo.crtanje_uzduznog_module
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports Teigha.GraphicsInterface

Public Class crtanje_uzduznog_draw_jig
    Inherits Bricscad.EditorInput.DrawJig
    Private BasePt As Point3d
    Private myPR As Bricscad.EditorInput.PromptPointResult

    Public Function StartJig() As Bricscad.EditorInput.PromptPointResult

        Dim ed As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

        myPR = CType(ed.Drag(Me), Bricscad.EditorInput.PromptPointResult)

        Select Case myPR.Status
            Case Bricscad.EditorInput.PromptStatus.OK
                Base.identifikator_uzduzni = 1
                Return myPR

        End Select

        ' Any status other than OK, such as a cancel, clears the flag to 0; the result is still
        ' returned so callers can inspect it.
        Base.identifikator_uzduzni = 0
        Return myPR

    End Function

    Protected Overrides Function Sampler(prompts As JigPrompts) As SamplerStatus
        Return tocka_jiga(prompts, "Tocka ubacaja uzduznog profila :", BasePt, Base.vrati_tocku_uzduzni)
    End Function

    Protected Overrides Function WorldDraw(ByVal draw As Teigha.GraphicsInterface.WorldDraw) As Boolean
        ' Returning True without drawing anything means the drag shows no preview geometry.
        Return True
    End Function
End Class
