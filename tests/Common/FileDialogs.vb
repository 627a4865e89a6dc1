Imports System.Windows.Forms

' Plays the user's part at the forms that the code under test shows modally.
Public Module FileDialogs
    ' Runs the action on the first visible form that the test picks, once it shows.
    Public Sub WhenShown(pick As Func(Of Form, Boolean), action As Action(Of Form))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim shown = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso pick(f))
                If shown Is Nothing Then Return
                timer.Stop()
                timer.Dispose()
                ' The action may open a modal form of its own: it runs after this tick has ended.
                shown.BeginInvoke(action, shown)
            End Sub
        timer.Start()
    End Sub

    ' Answers the next open or save file dialog: the path typed into the file name box and
    ' Save/Open clicked (Nothing clicks Cancel).
    Public Sub AnswerNext(path As String)
        WhenShown(Function(f) f.GetType().Name = "DialogForm",
            Sub(dialog)
                Dim buttons = dialog.Controls.OfType(Of Button)()
                If path Is Nothing Then
                    buttons.First(Function(b) b.Text = "Cancel").PerformClick()
                Else
                    dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = path
                    buttons.First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                End If
            End Sub)
    End Sub
End Module
