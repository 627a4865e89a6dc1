' Deletes one record from a form that keeps a ListView and eight ListBoxes in step, where position
' N in each control belongs to the same record. The click handler reads the selected row's index,
' then removes that position from every control so all nine stay aligned.
Imports System.Windows.Forms
Imports Newtonsoft.Json
Partial Public Class tablicaro1
    Inherits System.Windows.Forms.Form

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
        ' Any failing step, such as an index past the end of a shorter ListBox, is skipped and the
        ' remaining removals still run.
        On Error Resume Next

        ' With an empty list or no selection, nothing is removed.
        If (ListView1.Items.Count > 0) AndAlso (ListView1.SelectedItems.Count > 0) Then
            Dim indeks_odabranog As Integer
            indeks_odabranog = 0
            ' Only the first selected row counts; selecting the third row gives 2, and position 2
            ' is removed from the ListView and each ListBox.
            indeks_odabranog = ListView1.SelectedItems.Item(0).Index
            ListView1.Items.Item(indeks_odabranog).Remove()

            Me.ListBox1.Items.RemoveAt(indeks_odabranog)

            Me.ListBox2.Items.RemoveAt(indeks_odabranog)

            Me.ListBox3.Items.RemoveAt(indeks_odabranog)

            Me.ListBox4.Items.RemoveAt(indeks_odabranog)

            Me.ListBox5.Items.RemoveAt(indeks_odabranog)

            Me.ListBox6.Items.RemoveAt(indeks_odabranog)

            Me.ListBox7.Items.RemoveAt(indeks_odabranog)

            Me.ListBox8.Items.RemoveAt(indeks_odabranog)

        End If

    End Sub

    Private Sub Button2_ClientSizeChanged(sender As System.Object, e As System.EventArgs)
    End Sub

End Class
