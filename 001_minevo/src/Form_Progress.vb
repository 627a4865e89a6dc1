Imports Bricscad.ApplicationServices
Imports Teigha.Geometry

''' <summary>
''' Shown after the terrain has changed while the 3D terrain is on: the terrain's faces are read
''' into memory again (Class_tri keeps them per drawing name, so the names are cleared first),
''' existing terrain first, then the designed one, with the bar following. It closes itself.
''' </summary>
Public Class Form_Progress

    Private Sub Form_Progress_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        ProgressBar1.Value = 0
        Me.Refresh()
        ' A modeless dialog works outside the command, so the drawing is locked for the reads.
        Using doc.LockDocument()
            ime_dwga_3d_PT = ""
            Class_tri.visina_POSTOJECEG_terena_3d(Point3d.Origin)
            ProgressBar1.Value = 50
            Me.Refresh()
            ime_dwga_3d_UT = ""
            Class_tri.visina_uredenog_terena_3d(Point3d.Origin)
            ProgressBar1.Value = 100
            Me.Refresh()
        End Using
        doc.Editor.WriteMessage(vbLf & "3D teren u memoriji: postojeci " & lista_PT_point1_3d.Count & ", uredeni " & lista_UT_point1_3d.Count & " trokuta." & vbLf)
        Me.Close()
    End Sub

End Class
