Imports System.Windows.Forms
Imports Newtonsoft.Json
Partial Public Class tablicaro1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Item i of each list pairs with row i of ListView1.
    ''' </summary>
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox3 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox4 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox5 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox6 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox7 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox8 As System.Windows.Forms.ListBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ' Any statement that throws is skipped and the next one still runs, so one failing
        ' RemoveAt does not stop the other lists.
        On Error Resume Next

        If (ListView1.Items.Count > 0) AndAlso (ListView1.SelectedItems.Count > 0) Then
            Dim ab As Integer
            ab = 0
            ' Only the first selected row is removed. Its index is read before Remove.
            ab = ListView1.SelectedItems.Item(0).Index
            ListView1.Items.Item(ab).Remove()

            Me.ListBox1.Items.RemoveAt(ab)

            Me.ListBox2.Items.RemoveAt(ab)

            Me.ListBox3.Items.RemoveAt(ab)

            Me.ListBox4.Items.RemoveAt(ab)

            Me.ListBox5.Items.RemoveAt(ab)

            Me.ListBox6.Items.RemoveAt(ab)

            Me.ListBox7.Items.RemoveAt(ab)

            Me.ListBox8.Items.RemoveAt(ab)

        End If

    End Sub

    Private Sub Button2_ClientSizeChanged(sender As System.Object, e As System.EventArgs)
    End Sub

End Class
