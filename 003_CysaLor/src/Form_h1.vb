''' <summary>
''' Second step of the stormwater sizing. It lists the drawing's channels, shows the pipes of the
''' chosen one in channel order and takes each pipe's own catchment area A [ha] and runoff
''' coefficient c. Dimenzioniraj turns them into rational-method flows with the settings Form_pos
''' stored and sizes the pipes, writing the sizes into the drawing. The sanitary step (SymeVo)
''' is this form with its own flows.
''' </summary>
Public Class Form_h1

    ''' <summary>What column 8 of a new row holds: c = 1 here.</summary>
    Protected pocetno_8 As String = "1"

    Private Sub Form_h1_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ispuni_LISTE_kanalima()
        ComboBox1.Items.AddRange(LISTA_IMENA.ToArray())
        If ComboBox1.Items.Count > 0 Then ComboBox1.SelectedIndex = 0
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ispuni_cijevi_kanala(DataGridView1, LISTA_BROJEVA(ComboBox1.SelectedIndex), pocetno_8)
    End Sub

    Private Sub DataGridView1_SelectionChanged(sender As System.Object, e As System.EventArgs) Handles DataGridView1.SelectionChanged
        oznaci_cijev(DataGridView1)
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        racunaj_protoke()
        dimenzioniraj_kanal(DataGridView1)
    End Sub

    ''' <summary>
    ''' Each pipe carries the flow of its own area and of every area upstream (column 9):
    ''' Q = i * sum(A * c), and with tip_proracuna 1 also times the delay coefficient
    ''' psi = A^(-1/n) of the summed area (at most 1). The list runs from the outlet upstream, so
    ''' the sums run from its last pipe to its first.
    ''' </summary>
    Protected Overridable Sub racunaj_protoke()
        Dim A As Double = 0
        Dim Ac As Double = 0
        For Each red As DataGridViewRow In DataGridView1.Rows.Cast(Of DataGridViewRow).Reverse()
            A += broj(red.Cells(7).Value)
            Ac += broj(red.Cells(7).Value) * broj(red.Cells(8).Value)
            Dim psi As Double = 1
            If tip_proracuna = 1 And A > 0 Then psi = Math.Min(1, A ^ (-1 / H_N))
            red.Cells(9).Value = Format(H_INTENZITET_OB * Ac * psi, "0.00")
        Next
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        brisi_POLY()
        Me.Close()
    End Sub

End Class
