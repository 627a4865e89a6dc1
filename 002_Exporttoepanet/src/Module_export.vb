Public Module Module_export
    ' Focus goes back to the drawing window before a selection, as in the other parts.
    Public Declare Auto Function SetFocus Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr

    ' Export of the drawn network to EPANET: the dialog does the work (Izvoz).
    <Teigha.Runtime.CommandMethod("ESSEPANET")>
    Public Sub ESSEPANET()
        Bricscad.ApplicationServices.Application.ShowModalDialog(New For_export1)
    End Sub
End Module
