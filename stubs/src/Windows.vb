' Stand-in of the CAD program's managed API (Windows): the CAD's main window, here a hidden form made on
' first use, so that its handle is a real window of the X display.
#If ACAD Then
Namespace Autodesk.AutoCAD.Windows
#Else
Namespace Bricscad.Windows
#End If

    Partial Public Class Window
        Private form As System.Windows.Forms.Form

        Public ReadOnly Property Handle As IntPtr
            Get
                If form Is Nothing Then form = New System.Windows.Forms.Form With {.Text = "CAD stand-in", .ShowInTaskbar = False}
                Return form.Handle
            End Get
        End Property
    End Class

End Namespace
