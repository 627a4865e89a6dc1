Imports Bricscad.ApplicationServices
Imports Teigha.Runtime

' The commands of this part; 001's ispisterena_sub and UPISterena_sub queue them by name.
Public Class Class_gt

    ' Lists terrain points: Forma_tocke picks points, blocks or texts and opens the list.
    <CommandMethod("ESSISPISTERENA")>
    Public Shared Sub ESSISPISTERENA()
        Application.ShowModalDialog(frm_tocke)
    End Sub

    ' Enters terrain points: the list form with its import, sort and draw buttons.
    <CommandMethod("ESSUPISTERENA")>
    Public Shared Sub ESSUPISTERENA()
        Application.ShowModelessDialog(New Form_ispis_tocaka)
    End Sub

End Class
