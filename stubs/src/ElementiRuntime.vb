' Stand-in of the CAD program's managed API (Runtime), the part that 005's node elements need beyond the
' core: the LISP data type codes, an enum whose values also carry plain DXF group codes (1000, 1001).
#If ACAD Then
Namespace Autodesk.AutoCAD.Runtime
#Else
Namespace Teigha.Runtime
#End If

    Public Enum LispDataType As Short
        None = 5000
        Text = 5005
    End Enum

End Namespace
