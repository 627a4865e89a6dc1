' Stand-in of the CAD program's managed API (Runtime): the CommandMethod attribute the host looks for when
' it loads a plug-in, and the exception the stand-in throws where the CAD reports an error status.
#If ACAD Then
Namespace Autodesk.AutoCAD.Runtime
#Else
Namespace Teigha.Runtime
#End If

    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Partial Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    ''' <summary>An error of the CAD; the message starts with its status name (eKeyNotFound, ...).</summary>
    Partial Public Class Exception
        Inherits System.Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Friend Module Errors
        ''' <summary>For the Bricscad-named files, where Runtime is not this namespace.</summary>
        Friend Function CadError(message As String) As Exception
            Return New Exception(message)
        End Function
    End Module

End Namespace
