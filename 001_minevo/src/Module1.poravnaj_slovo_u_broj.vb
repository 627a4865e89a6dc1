' Parses a numeric string into a Double and returns 0.0 with ispitaj_broj set to 1 when parsing
' fails.
Imports BrxMgd = Teigha.BoundaryRepresentation
Imports BrGe = Teigha.Geometry
Imports BrDb = Teigha.DatabaseServices
Imports BrRx = Teigha.Runtime
Imports System.Management
Imports Bricscad.ApplicationServices
Imports Bricscad.Windows
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports Teigha.Geometry
Imports Teigha.DatabaseServices


Partial Module Module1

    Function poravnaj_slovo_u_broj(broj_zapisan_u_stringu As String) As Double
        On Error Resume Next
        ' Clearing first keeps an earlier error from being read as a CDbl failure.
        Err.Number = 0
        poravnaj_slovo_u_broj = CDbl(broj_zapisan_u_stringu)
        ' On success ispitaj_broj is left untouched, so callers must reset it themselves.
        If Err.Number <> 0 Then
            poravnaj_slovo_u_broj = 0.0
            ispitaj_broj = 1
        End If
        ' Leaves no error number behind for the caller.
        Err.Number = 0
    End Function


End Module
