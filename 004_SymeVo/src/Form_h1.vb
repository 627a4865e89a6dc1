''' <summary>
''' Second step of the sanitary sizing: CysaLor's step with each pipe's own area A [ha] and
''' industrial waste-water flow Qind [l/s] in column 8, and flows from the population data
''' Form_pos stored; the sizing and the drawing's update are CysaLor's.
''' </summary>
Public Class Form_h1
    Inherits CysaLor.Form_h1

    Public Sub New()
        Text = "HIDRAULIKA I RELACIJE (2/3) - sanitarna odvodnja"
        Stupac8.HeaderText = "Qind [l/s]"
        pocetno_8 = "0"
        If mjesovita Then Text = "HIDRAULIKA I RELACIJE (2/3) - mjesovita odvodnja" : Stupac8.HeaderText = "c" : pocetno_8 = "1"
    End Sub

    ''' <summary>
    ''' Each pipe carries what its own stretch and everything upstream gives (the list's later
    ''' pipes: it runs from the outlet upstream). Population: the whole H_BROJ_STANOVNIKA spread
    ''' over the channel by pipe length, or H_GUSTOCA_ST per hectare.
    ''' Q = P * specific consumption / 86400 * k + Qind * k_ind + foreign water, where k is
    ''' koeficijent_neravnomjernosti or, automatic, Harmon's 1 + 14 / (4 + sqrt(P / 1000)), and the
    ''' foreign water is a percentage of the mean waste water or a flow per hectare.
    ''' </summary>
    Protected Overrides Sub racunaj_protoke()
        ' Combined sewer: column 8 is c, the stormwater flows come first and are added; no Qind.
        Dim Qob As New List(Of Double)
        If mjesovita Then
            MyBase.racunaj_protoke()
            For Each red As DataGridViewRow In DataGridView1.Rows
                Qob.Add(broj(red.Cells(9).Value))
            Next
        End If
        Dim L_ukupno As Double = 0
        For Each red As DataGridViewRow In DataGridView1.Rows
            L_ukupno += broj(red.Cells(5).Value)
        Next
        Dim L As Double = 0
        Dim A As Double = 0
        Dim Qind As Double = 0
        For Each red As DataGridViewRow In DataGridView1.Rows.Cast(Of DataGridViewRow).Reverse()
            L += broj(red.Cells(5).Value)
            A += broj(red.Cells(7).Value)
            If Not mjesovita Then Qind += broj(red.Cells(8).Value)
            Dim P As Double = H_GUSTOCA_ST * A
            If BROJ_STAN_IDENT = 1 Then P = H_BROJ_STANOVNIKA * L / L_ukupno
            Dim Qsr As Double = P * H_SPEC_POTROSNJA / 86400
            Dim k As Double = koeficijent_neravnomjernosti
            If koeficijent_neravnomjernosti_ident = 1 Then k = 1 + 14 / (4 + Math.Sqrt(P / 1000))
            Dim Qtuda As Double = H_spec_dot_tude_vode * A
            If POSTOTAK_TUDE_VODE_IDENT = 1 Then Qtuda = H_POSTOTAK_TUDE_VODE / 100 * (Qsr + Qind)
            red.Cells(9).Value = Format(Qsr * k + Qind * koeficijent_neravnomjernosti_IND + Qtuda + If(mjesovita, Qob(red.Index), 0), "0.00")
        Next
    End Sub

End Class
