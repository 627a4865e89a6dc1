' Stand-in of the CAD program's managed API (ApplicationServices.Core, AutoCAD names only): the same
' application's documents, reached under the Core name.
#If ACAD Then
Namespace Autodesk.AutoCAD.ApplicationServices.Core

    Partial Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return ApplicationServices.Application.DocumentManager
            End Get
        End Property
    End Class

End Namespace
#End If
