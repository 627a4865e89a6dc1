Public Class f_brisprof

    ''' <summary>
    ''' The chosen row reads "Kanal n"; n goes to SELEKTIRANI_BR_KANALA_PUBLIC and mode 1 tells
    ''' bris_uzduzni to erase that channel's profile once the dialog is closed.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If ListView1.SelectedItems.Count = 0 Then Exit Sub
        SELEKTIRANI_BR_KANALA_PUBLIC = CInt(Microsoft.VisualBasic.Right(ListView1.SelectedItems(0).Text, ListView1.SelectedItems(0).Text.Length - 6))
        PROMJENI_NAREDBU_BR_KANALA_PUBLIC = 1
        Me.Close()
    End Sub

End Class
