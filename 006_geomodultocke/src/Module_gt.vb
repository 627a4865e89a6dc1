' Module_gt: the module the forms of this part name (Module_gt.poravnaj_slovo_u_broj, LIST_x/y/z).
' Written here in the form of 001's Module1.poravnaj_slovo_u_broj, since 001 is another assembly.
Module Module_gt
    ' Coordinates of the rows Form_ispis_tocaka draws (Button8), as text.
    Public LIST_x As New List(Of String)
    Public LIST_y As New List(Of String)
    Public LIST_z As New List(Of String)
    ' Forma_tocke hides rather than closes, so the commands keep one instance.
    Public frm_tocke As New Forma_tocke

    Function poravnaj_slovo_u_broj(broj_zapisan_u_stringu As String) As Double
        On Error Resume Next
        Err.Number = 0
        ' CDbl parses using the current culture's decimal separator; text that is no number gives 0.
        poravnaj_slovo_u_broj = CDbl(broj_zapisan_u_stringu)
        If Err.Number <> 0 Then
            poravnaj_slovo_u_broj = 0.0
        End If
        Err.Number = 0
    End Function

End Module
