' Stand-in of the CAD program's managed API (ApplicationServices), the part that 001's sewer network
' needs beyond 005's: repainting the screen, a document's transactions, opening a drawing (its text form,
' see DrawingText.vb) and the event of another document becoming the active one.
#If ACAD Then
Namespace Autodesk.AutoCAD.ApplicationServices
#Else
Namespace Bricscad.ApplicationServices
#End If

    Partial Public NotInheritable Class Application
        ''' <summary>Repaints the windows shown (the drawing itself has no view here).</summary>
        Public Shared Sub UpdateScreen()
            For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                f.Refresh()
            Next
        End Sub
    End Class

    Partial Public Class Document
        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return db.TransactionManager
            End Get
        End Property
    End Class

    Public Class DocumentCollectionEventArgs
        Inherits EventArgs
        Public ReadOnly Property Document As Document

        Friend Sub New(document As Document)
            Me.Document = document
        End Sub
    End Class

    Public Delegate Sub DocumentCollectionEventHandler(sender As Object, e As DocumentCollectionEventArgs)

    Partial Public Class DocumentCollection
        Public Event DocumentBecameCurrent As DocumentCollectionEventHandler

        ''' <summary>Opens the drawing as a new document, which becomes the active one (the stand-in
        ''' never writes to an open drawing's file, so read-only changes nothing).</summary>
        Public Function Open(fileName As String, forReadOnly As Boolean) As Document
            Return Host.HostProgram.Open(fileName)
        End Function

        Private Sub OnBecameCurrent(doc As Document)
            RaiseEvent DocumentBecameCurrent(Me, New DocumentCollectionEventArgs(doc))
        End Sub
    End Class

End Namespace
