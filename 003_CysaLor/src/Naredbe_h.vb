Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The start of the stormwater sizing: H_OB (the command of 001's palette button with the h_ob
''' image) shows step 1, the one Form_pos instance that Module1_h keeps.
''' </summary>
Public Class Naredbe_h

    <CommandMethod("H_OB")>
    Public Shared Sub H_OB()
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frm_HP)
    End Sub

End Class
