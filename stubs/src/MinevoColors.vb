' Stand-in of the CAD program's managed API (Colors), the part that 001's sewer network needs: a colour
' given by its AutoCAD Color Index (ACI), as layers carry it.
#If ACAD Then
Namespace Autodesk.AutoCAD.Colors
#Else
Namespace Teigha.Colors
#End If

    Public Enum ColorMethod
        ByAci = 195
    End Enum

    Public NotInheritable Class Color
        Private ReadOnly aci As Short
        Private Shared ReadOnly Names As String() = {"ByBlock", "red", "yellow", "green", "cyan", "blue", "magenta", "white"}

        Private Sub New(aci As Short)
            Me.aci = aci
        End Sub

        Public Shared Function FromColorIndex(colorMethod As ColorMethod, colorIndex As Short) As Color
            Return New Color(colorIndex)
        End Function

        Friend ReadOnly Property ColorIndex As Short
            Get
                Return aci
            End Get
        End Property

        ''' <summary>The name the CAD shows: red ... white for 1-7, ByBlock / ByLayer for 0 / 256, else the index.</summary>
        Public ReadOnly Property ColorNameForDisplay As String
            Get
                If aci >= 0 AndAlso aci < Names.Length Then Return Names(aci)
                Return If(aci = 256, "ByLayer", aci.ToString())
            End Get
        End Property
    End Class

End Namespace
