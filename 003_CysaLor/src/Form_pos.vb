' Collects hydraulic calculation settings from the form's controls into shared variables and, when
' the form first loads, fills three parallel 160-entry tables, ODNOS_Q, ODNOS_H and ODNOS_V. Load
' runs first: it selects RadioButton1 and rebuilds the tables from scratch. Button2 hides the
' form, copies every control value into the shared variables and, unless mjesovita is True, opens
' Form_h1 as an AutoCAD modal dialog. Button1 only clears mjesovita and hides. Because both
' buttons hide instead of closing, the same instance and its control values survive between
' showings, and entry i of each table belongs to the same row.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' The Load event fires once per instance, the first time the form is shown. Re-showing this hidden
''' instance does not run Form_pos_Load again, so the radio default and the tables are set only once
''' per instance.
''' </summary>
Public Class Form_pos
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' Hides rather than closes. The instance stays alive with its control values, and none of
        ' the hydraulic settings are written on this path; H_OB_SAN ends here too.
        mjesovita = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Applies the entered settings. All shared variables are written before Form_h1 is created, so
    ''' anything Form_h1 reads from them already holds the new values when it opens.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click

        ' Hiding first keeps this form off screen while Form_h1 is modal. The hidden controls
        ' still return their values to the reads below.
        Me.Hide()

        ' NumericUpDown.Value is a Decimal, and each assignment converts it to the type of the
        ' target variable.
        H_HRAPAVOST = Me.NumericUpDown2.Value
        ' Both the initial and the working minimum profile take NumericUpDown3, so right after
        ' this click they are equal. If only MINIMALNI_PROFIL_CIJEVI is changed afterwards, the
        ' entered value remains available in the other one.
        MINIMALNI_PROFIL_CIJEVI_POCETNI = Me.NumericUpDown3.Value
        MINIMALNI_PROFIL_CIJEVI = Me.NumericUpDown3.Value
        ISPUNJENOST_PROFILA = Me.NumericUpDown4.Value

        ' The checkbox is stored as the integer 1 or 0 rather than a Boolean, so readers of
        ' KORISITI_AUTOMATSKO_DIMENZIONIRANJE compare against those numbers.
        If CheckBox1.Checked Then
            KORISITI_AUTOMATSKO_DIMENZIONIRANJE = 1
        Else
            KORISITI_AUTOMATSKO_DIMENZIONIRANJE = 0
        End If

        ' Only RadioButton1 maps to 0; any other state of the group, including none checked, gives
        ' 1. Since Load checks RadioButton1, an unchanged form stores 0.
        If RadioButton1.Checked = True Then
            tip_proracuna = 0
        Else
            tip_proracuna = 1
        End If


        ' Each value is copied as entered. The range each one can take is set only by its
        ' control's Minimum and Maximum.
        H_INTENZITET_OB = Me.NumericUpDown1.Value
        H_HRAPAVOST = Me.NumericUpDown2.Value
        H_min_brzina = Me.NumericUpDown6.Value
        H_max_brzina = Me.NumericUpDown7.Value
        H_N = Me.NumericUpDown8.Value


        ' When mjesovita is True the settings are still written, but Form_h1 is skipped and
        ' control returns to the caller with this form hidden.
        If mjesovita Then Exit Sub
        ' A new Form_h1 is built on each click, so it keeps nothing from an earlier run. Using
        ' disposes it once the dialog closes.
        Using form As New Form_h1()
            ' AutoCAD's ShowModalDialog shows the form modally over the AutoCAD main window and
            ' blocks until it closes, so Button2_Click does not return until then.
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(form)
        End Using
    End Sub

    ''' <summary>
    ''' Sets the default calculation type and rebuilds the three tables. The lists are shared, so
    ''' this replaces whatever they held, including data put there by an earlier instance.
    ''' </summary>
    Private Sub Form_pos_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' Checking RadioButton1 unchecks the other radio buttons in the same container, so
        ' tip_proracuna defaults to 0 unless the user changes the choice before pressing Button2.
        RadioButton1.Checked = True

        '**************************************************************************
        '                          Završeno
        'Relacije za proracun sirine i visine kolektora
        '*************************************************************************

        ODNOS_Q.Clear()
        ' Clearing first keeps each list at exactly 160 entries. Without it, a second load would
        ' append another 160 zeros, giving 320 entries whose upper half stays 0, because the
        ' assignments below reach only indices 0 to 159.
        ODNOS_V.Clear()
        ODNOS_H.Clear()


        ' Item(i) only replaces an existing entry and does not grow the list, so each list is
        ' padded with 160 zeros before the indexed assignments. Changing the number of rows means
        ' changing this bound and all three tables together.
        For i = 0 To 159
            ODNOS_Q.Add(0)
            ODNOS_H.Add(0)
            ODNOS_V.Add(0)
        Next

        ' ODNOS_Q rises strictly from 0.001 to 1 in uneven steps: 0.001 for indices 0-19 (to
        ' 0.02), 0.002 for 20-29 (to 0.04), 0.005 for 30-57 (to 0.18), 0.01 for 58-119 (to 0.8)
        ' and 0.005 again for 120-159 (to 1). The finer spacing near both ends gives more rows
        ' there. For example, index 89 holds 0.5.
        ODNOS_Q.Item(0) = 0.001
        ODNOS_Q.Item(1) = 0.002
        ODNOS_Q.Item(2) = 0.003
        ODNOS_Q.Item(3) = 0.004
        ODNOS_Q.Item(4) = 0.005
        ODNOS_Q.Item(5) = 0.006
        ODNOS_Q.Item(6) = 0.007
        ODNOS_Q.Item(7) = 0.008
        ODNOS_Q.Item(8) = 0.009
        ODNOS_Q.Item(9) = 0.01
        ODNOS_Q.Item(10) = 0.011
        ODNOS_Q.Item(11) = 0.012
        ODNOS_Q.Item(12) = 0.013
        ODNOS_Q.Item(13) = 0.014
        ODNOS_Q.Item(14) = 0.015
        ODNOS_Q.Item(15) = 0.016
        ODNOS_Q.Item(16) = 0.017
        ODNOS_Q.Item(17) = 0.018
        ODNOS_Q.Item(18) = 0.019
        ODNOS_Q.Item(19) = 0.02
        ODNOS_Q.Item(20) = 0.022
        ODNOS_Q.Item(21) = 0.024
        ODNOS_Q.Item(22) = 0.026
        ODNOS_Q.Item(23) = 0.028
        ODNOS_Q.Item(24) = 0.03
        ODNOS_Q.Item(25) = 0.032
        ODNOS_Q.Item(26) = 0.034
        ODNOS_Q.Item(27) = 0.036
        ODNOS_Q.Item(28) = 0.038
        ODNOS_Q.Item(29) = 0.04
        ODNOS_Q.Item(30) = 0.045
        ODNOS_Q.Item(31) = 0.05
        ODNOS_Q.Item(32) = 0.055
        ODNOS_Q.Item(33) = 0.06
        ODNOS_Q.Item(34) = 0.065
        ODNOS_Q.Item(35) = 0.07
        ODNOS_Q.Item(36) = 0.075
        ODNOS_Q.Item(37) = 0.08
        ODNOS_Q.Item(38) = 0.085
        ODNOS_Q.Item(39) = 0.09
        ODNOS_Q.Item(40) = 0.095
        ODNOS_Q.Item(41) = 0.1
        ODNOS_Q.Item(42) = 0.105
        ODNOS_Q.Item(43) = 0.11
        ODNOS_Q.Item(44) = 0.115
        ODNOS_Q.Item(45) = 0.12
        ODNOS_Q.Item(46) = 0.125
        ODNOS_Q.Item(47) = 0.13
        ODNOS_Q.Item(48) = 0.135
        ODNOS_Q.Item(49) = 0.14
        ODNOS_Q.Item(50) = 0.145
        ODNOS_Q.Item(51) = 0.15
        ODNOS_Q.Item(52) = 0.155
        ODNOS_Q.Item(53) = 0.16
        ODNOS_Q.Item(54) = 0.165
        ODNOS_Q.Item(55) = 0.17
        ODNOS_Q.Item(56) = 0.175
        ODNOS_Q.Item(57) = 0.18
        ODNOS_Q.Item(58) = 0.19
        ODNOS_Q.Item(59) = 0.2
        ODNOS_Q.Item(60) = 0.21
        ODNOS_Q.Item(61) = 0.22
        ODNOS_Q.Item(62) = 0.23
        ODNOS_Q.Item(63) = 0.24
        ODNOS_Q.Item(64) = 0.25
        ODNOS_Q.Item(65) = 0.26
        ODNOS_Q.Item(66) = 0.27
        ODNOS_Q.Item(67) = 0.28
        ODNOS_Q.Item(68) = 0.29
        ODNOS_Q.Item(69) = 0.3
        ODNOS_Q.Item(70) = 0.31
        ODNOS_Q.Item(71) = 0.32
        ODNOS_Q.Item(72) = 0.33
        ODNOS_Q.Item(73) = 0.34
        ODNOS_Q.Item(74) = 0.35
        ODNOS_Q.Item(75) = 0.36
        ODNOS_Q.Item(76) = 0.37
        ODNOS_Q.Item(77) = 0.38
        ODNOS_Q.Item(78) = 0.39
        ODNOS_Q.Item(79) = 0.4
        ODNOS_Q.Item(80) = 0.41
        ODNOS_Q.Item(81) = 0.42
        ODNOS_Q.Item(82) = 0.43
        ODNOS_Q.Item(83) = 0.44
        ODNOS_Q.Item(84) = 0.45
        ODNOS_Q.Item(85) = 0.46
        ODNOS_Q.Item(86) = 0.47
        ODNOS_Q.Item(87) = 0.48
        ODNOS_Q.Item(88) = 0.49
        ODNOS_Q.Item(89) = 0.5
        ODNOS_Q.Item(90) = 0.51
        ODNOS_Q.Item(91) = 0.52
        ODNOS_Q.Item(92) = 0.53
        ODNOS_Q.Item(93) = 0.54
        ODNOS_Q.Item(94) = 0.55
        ODNOS_Q.Item(95) = 0.56
        ODNOS_Q.Item(96) = 0.57
        ODNOS_Q.Item(97) = 0.58
        ODNOS_Q.Item(98) = 0.59
        ODNOS_Q.Item(99) = 0.6
        ODNOS_Q.Item(100) = 0.61
        ODNOS_Q.Item(101) = 0.62
        ODNOS_Q.Item(102) = 0.63
        ODNOS_Q.Item(103) = 0.64
        ODNOS_Q.Item(104) = 0.65
        ODNOS_Q.Item(105) = 0.66
        ODNOS_Q.Item(106) = 0.67
        ODNOS_Q.Item(107) = 0.68
        ODNOS_Q.Item(108) = 0.69
        ODNOS_Q.Item(109) = 0.7
        ODNOS_Q.Item(110) = 0.71
        ODNOS_Q.Item(111) = 0.72
        ODNOS_Q.Item(112) = 0.73
        ODNOS_Q.Item(113) = 0.74
        ODNOS_Q.Item(114) = 0.75
        ODNOS_Q.Item(115) = 0.76
        ODNOS_Q.Item(116) = 0.77
        ODNOS_Q.Item(117) = 0.78
        ODNOS_Q.Item(118) = 0.79
        ODNOS_Q.Item(119) = 0.8
        ODNOS_Q.Item(120) = 0.805
        ODNOS_Q.Item(121) = 0.81
        ODNOS_Q.Item(122) = 0.815
        ODNOS_Q.Item(123) = 0.82
        ODNOS_Q.Item(124) = 0.825
        ODNOS_Q.Item(125) = 0.83
        ODNOS_Q.Item(126) = 0.835
        ODNOS_Q.Item(127) = 0.84
        ODNOS_Q.Item(128) = 0.845
        ODNOS_Q.Item(129) = 0.85
        ODNOS_Q.Item(130) = 0.855
        ODNOS_Q.Item(131) = 0.86
        ODNOS_Q.Item(132) = 0.865
        ODNOS_Q.Item(133) = 0.87
        ODNOS_Q.Item(134) = 0.875
        ODNOS_Q.Item(135) = 0.88
        ODNOS_Q.Item(136) = 0.885
        ODNOS_Q.Item(137) = 0.89
        ODNOS_Q.Item(138) = 0.895
        ODNOS_Q.Item(139) = 0.9
        ODNOS_Q.Item(140) = 0.905
        ODNOS_Q.Item(141) = 0.91
        ODNOS_Q.Item(142) = 0.915
        ODNOS_Q.Item(143) = 0.92
        ODNOS_Q.Item(144) = 0.925
        ODNOS_Q.Item(145) = 0.93
        ODNOS_Q.Item(146) = 0.935
        ODNOS_Q.Item(147) = 0.94
        ODNOS_Q.Item(148) = 0.945
        ODNOS_Q.Item(149) = 0.95
        ODNOS_Q.Item(150) = 0.955
        ODNOS_Q.Item(151) = 0.96
        ODNOS_Q.Item(152) = 0.965
        ODNOS_Q.Item(153) = 0.97
        ODNOS_Q.Item(154) = 0.975
        ODNOS_Q.Item(155) = 0.98
        ODNOS_Q.Item(156) = 0.985
        ODNOS_Q.Item(157) = 0.99
        ODNOS_Q.Item(158) = 0.995
        ODNOS_Q.Item(159) = 1

        ' ODNOS_H also rises strictly, from 0.023 at index 0 to 1 at index 159, so each index
        ' pairs one Q entry with one H entry. At index 89 both tables hold 0.5, and at index 0 the
        ' pair is 0.001 and 0.023.
        ODNOS_H.Item(0) = 0.023
        ODNOS_H.Item(1) = 0.032
        ODNOS_H.Item(2) = 0.038
        ODNOS_H.Item(3) = 0.044
        ODNOS_H.Item(4) = 0.049
        ODNOS_H.Item(5) = 0.053
        ODNOS_H.Item(6) = 0.057
        ODNOS_H.Item(7) = 0.061
        ODNOS_H.Item(8) = 0.065
        ODNOS_H.Item(9) = 0.068
        ODNOS_H.Item(10) = 0.071
        ODNOS_H.Item(11) = 0.074
        ODNOS_H.Item(12) = 0.077
        ODNOS_H.Item(13) = 0.08
        ODNOS_H.Item(14) = 0.083
        ODNOS_H.Item(15) = 0.086
        ODNOS_H.Item(16) = 0.088
        ODNOS_H.Item(17) = 0.091
        ODNOS_H.Item(18) = 0.093
        ODNOS_H.Item(19) = 0.095
        ODNOS_H.Item(20) = 0.1
        ODNOS_H.Item(21) = 0.104
        ODNOS_H.Item(22) = 0.108
        ODNOS_H.Item(23) = 0.112
        ODNOS_H.Item(24) = 0.116
        ODNOS_H.Item(25) = 0.12
        ODNOS_H.Item(26) = 0.123
        ODNOS_H.Item(27) = 0.127
        ODNOS_H.Item(28) = 0.13
        ODNOS_H.Item(29) = 0.134
        ODNOS_H.Item(30) = 0.141
        ODNOS_H.Item(31) = 0.149
        ODNOS_H.Item(32) = 0.156
        ODNOS_H.Item(33) = 0.163
        ODNOS_H.Item(34) = 0.17
        ODNOS_H.Item(35) = 0.176
        ODNOS_H.Item(36) = 0.182
        ODNOS_H.Item(37) = 0.188
        ODNOS_H.Item(38) = 0.194
        ODNOS_H.Item(39) = 0.2
        ODNOS_H.Item(40) = 0.205
        ODNOS_H.Item(41) = 0.211
        ODNOS_H.Item(42) = 0.216
        ODNOS_H.Item(43) = 0.221
        ODNOS_H.Item(44) = 0.226
        ODNOS_H.Item(45) = 0.231
        ODNOS_H.Item(46) = 0.236
        ODNOS_H.Item(47) = 0.241
        ODNOS_H.Item(48) = 0.245
        ODNOS_H.Item(49) = 0.25
        ODNOS_H.Item(50) = 0.255
        ODNOS_H.Item(51) = 0.259
        ODNOS_H.Item(52) = 0.263
        ODNOS_H.Item(53) = 0.268
        ODNOS_H.Item(54) = 0.272
        ODNOS_H.Item(55) = 0.276
        ODNOS_H.Item(56) = 0.281
        ODNOS_H.Item(57) = 0.285
        ODNOS_H.Item(58) = 0.293
        ODNOS_H.Item(59) = 0.301
        ODNOS_H.Item(60) = 0.309
        ODNOS_H.Item(61) = 0.316
        ODNOS_H.Item(62) = 0.324
        ODNOS_H.Item(63) = 0.331
        ODNOS_H.Item(64) = 0.339
        ODNOS_H.Item(65) = 0.346
        ODNOS_H.Item(66) = 0.353
        ODNOS_H.Item(67) = 0.36
        ODNOS_H.Item(68) = 0.367
        ODNOS_H.Item(69) = 0.374
        ODNOS_H.Item(70) = 0.381
        ODNOS_H.Item(71) = 0.387
        ODNOS_H.Item(72) = 0.397
        ODNOS_H.Item(73) = 0.401
        ODNOS_H.Item(74) = 0.407
        ODNOS_H.Item(75) = 0.414
        ODNOS_H.Item(76) = 0.42
        ODNOS_H.Item(77) = 0.426
        ODNOS_H.Item(78) = 0.433
        ODNOS_H.Item(79) = 0.439
        ODNOS_H.Item(80) = 0.445
        ODNOS_H.Item(81) = 0.451
        ODNOS_H.Item(82) = 0.458
        ODNOS_H.Item(83) = 0.464
        ODNOS_H.Item(84) = 0.47
        ODNOS_H.Item(85) = 0.476
        ODNOS_H.Item(86) = 0.482
        ODNOS_H.Item(87) = 0.488
        ODNOS_H.Item(88) = 0.494
        ODNOS_H.Item(89) = 0.5
        ODNOS_H.Item(90) = 0.506
        ODNOS_H.Item(91) = 0.512
        ODNOS_H.Item(92) = 0.519
        ODNOS_H.Item(93) = 0.525
        ODNOS_H.Item(94) = 0.531
        ODNOS_H.Item(95) = 0.537
        ODNOS_H.Item(96) = 0.543
        ODNOS_H.Item(97) = 0.55
        ODNOS_H.Item(98) = 0.556
        ODNOS_H.Item(99) = 0.562
        ODNOS_H.Item(100) = 0.568
        ODNOS_H.Item(101) = 0.575
        ODNOS_H.Item(102) = 0.581
        ODNOS_H.Item(103) = 0.587
        ODNOS_H.Item(104) = 0.594
        ODNOS_H.Item(105) = 0.6
        ODNOS_H.Item(106) = 0.607
        ODNOS_H.Item(107) = 0.613
        ODNOS_H.Item(108) = 0.62
        ODNOS_H.Item(109) = 0.626
        ODNOS_H.Item(110) = 0.633
        ODNOS_H.Item(111) = 0.64
        ODNOS_H.Item(112) = 0.646
        ODNOS_H.Item(113) = 0.653
        ODNOS_H.Item(114) = 0.66
        ODNOS_H.Item(115) = 0.667
        ODNOS_H.Item(116) = 0.675
        ODNOS_H.Item(117) = 0.682
        ODNOS_H.Item(118) = 0.689
        ODNOS_H.Item(119) = 0.697
        ODNOS_H.Item(120) = 0.701
        ODNOS_H.Item(121) = 0.705
        ODNOS_H.Item(122) = 0.709
        ODNOS_H.Item(123) = 0.713
        ODNOS_H.Item(124) = 0.717
        ODNOS_H.Item(125) = 0.721
        ODNOS_H.Item(126) = 0.725
        ODNOS_H.Item(127) = 0.729
        ODNOS_H.Item(128) = 0.734
        ODNOS_H.Item(129) = 0.738
        ODNOS_H.Item(130) = 0.742
        ODNOS_H.Item(131) = 0.747
        ODNOS_H.Item(132) = 0.751
        ODNOS_H.Item(133) = 0.756
        ODNOS_H.Item(134) = 0.761
        ODNOS_H.Item(135) = 0.766
        ODNOS_H.Item(136) = 0.77
        ODNOS_H.Item(137) = 0.775
        ODNOS_H.Item(138) = 0.781
        ODNOS_H.Item(139) = 0.786
        ODNOS_H.Item(140) = 0.791
        ODNOS_H.Item(141) = 0.797
        ODNOS_H.Item(142) = 0.803
        ODNOS_H.Item(143) = 0.808
        ODNOS_H.Item(144) = 0.814
        ODNOS_H.Item(145) = 0.821
        ODNOS_H.Item(146) = 0.827
        ODNOS_H.Item(147) = 0.834
        ODNOS_H.Item(148) = 0.841
        ODNOS_H.Item(149) = 0.849
        ODNOS_H.Item(150) = 0.856
        ODNOS_H.Item(151) = 0.865
        ODNOS_H.Item(152) = 0.874
        ODNOS_H.Item(153) = 0.883
        ODNOS_H.Item(154) = 0.894
        ODNOS_H.Item(155) = 0.905
        ODNOS_H.Item(156) = 0.919
        ODNOS_H.Item(157) = 0.935
        ODNOS_H.Item(158) = 0.956
        ODNOS_H.Item(159) = 1

        ' Unlike the other two, ODNOS_V does not rise steadily. It climbs from 0.17 to a peak of
        ' 1.08 at indices 120-126, then falls back to 1 at index 159. Many values repeat, for
        ' example 1.07 at indices 111-119 and again at 127-141, and 1 at 88-90 and 159, so a
        ' search by V value can match more than one row.
        ODNOS_V.Item(0) = 0.17
        ODNOS_V.Item(1) = 0.21
        ODNOS_V.Item(2) = 0.24
        ODNOS_V.Item(3) = 0.26
        ODNOS_V.Item(4) = 0.28
        ODNOS_V.Item(5) = 0.29
        ODNOS_V.Item(6) = 0.3
        ODNOS_V.Item(7) = 0.32
        ODNOS_V.Item(8) = 0.33
        ODNOS_V.Item(9) = 0.34
        ODNOS_V.Item(10) = 0.35
        ODNOS_V.Item(11) = 0.36
        ODNOS_V.Item(12) = 0.36
        ODNOS_V.Item(13) = 0.37
        ODNOS_V.Item(14) = 0.38
        ODNOS_V.Item(15) = 0.39
        ODNOS_V.Item(16) = 0.39
        ODNOS_V.Item(17) = 0.4
        ODNOS_V.Item(18) = 0.41
        ODNOS_V.Item(19) = 0.41
        ODNOS_V.Item(20) = 0.42
        ODNOS_V.Item(21) = 0.43
        ODNOS_V.Item(22) = 0.45
        ODNOS_V.Item(23) = 0.45
        ODNOS_V.Item(24) = 0.46
        ODNOS_V.Item(25) = 0.47
        ODNOS_V.Item(26) = 0.48
        ODNOS_V.Item(27) = 0.49
        ODNOS_V.Item(28) = 0.5
        ODNOS_V.Item(29) = 0.5
        ODNOS_V.Item(30) = 0.52
        ODNOS_V.Item(31) = 0.54
        ODNOS_V.Item(32) = 0.55
        ODNOS_V.Item(33) = 0.57
        ODNOS_V.Item(34) = 0.58
        ODNOS_V.Item(35) = 0.59
        ODNOS_V.Item(36) = 0.6
        ODNOS_V.Item(37) = 0.61
        ODNOS_V.Item(38) = 0.62
        ODNOS_V.Item(39) = 0.63
        ODNOS_V.Item(40) = 0.64
        ODNOS_V.Item(41) = 0.65
        ODNOS_V.Item(42) = 0.66
        ODNOS_V.Item(43) = 0.67
        ODNOS_V.Item(44) = 0.68
        ODNOS_V.Item(45) = 0.69
        ODNOS_V.Item(46) = 0.69
        ODNOS_V.Item(47) = 0.7
        ODNOS_V.Item(48) = 0.71
        ODNOS_V.Item(49) = 0.72
        ODNOS_V.Item(50) = 0.72
        ODNOS_V.Item(51) = 0.73
        ODNOS_V.Item(52) = 0.74
        ODNOS_V.Item(53) = 0.74
        ODNOS_V.Item(54) = 0.75
        ODNOS_V.Item(55) = 0.76
        ODNOS_V.Item(56) = 0.76
        ODNOS_V.Item(57) = 0.77
        ODNOS_V.Item(58) = 0.78
        ODNOS_V.Item(59) = 0.79
        ODNOS_V.Item(60) = 0.8
        ODNOS_V.Item(61) = 0.81
        ODNOS_V.Item(62) = 0.82
        ODNOS_V.Item(63) = 0.83
        ODNOS_V.Item(64) = 0.84
        ODNOS_V.Item(65) = 0.85
        ODNOS_V.Item(66) = 0.86
        ODNOS_V.Item(67) = 0.86
        ODNOS_V.Item(68) = 0.87
        ODNOS_V.Item(69) = 0.88
        ODNOS_V.Item(70) = 0.89
        ODNOS_V.Item(71) = 0.89
        ODNOS_V.Item(72) = 0.9
        ODNOS_V.Item(73) = 0.91
        ODNOS_V.Item(74) = 0.92
        ODNOS_V.Item(75) = 0.92
        ODNOS_V.Item(76) = 0.93
        ODNOS_V.Item(77) = 0.93
        ODNOS_V.Item(78) = 0.94
        ODNOS_V.Item(79) = 0.95
        ODNOS_V.Item(80) = 0.95
        ODNOS_V.Item(81) = 0.96
        ODNOS_V.Item(82) = 0.96
        ODNOS_V.Item(83) = 0.97
        ODNOS_V.Item(84) = 0.97
        ODNOS_V.Item(85) = 0.98
        ODNOS_V.Item(86) = 0.99
        ODNOS_V.Item(87) = 0.99
        ODNOS_V.Item(88) = 1
        ODNOS_V.Item(89) = 1
        ODNOS_V.Item(90) = 1
        ODNOS_V.Item(91) = 1.01
        ODNOS_V.Item(92) = 1.01
        ODNOS_V.Item(93) = 1.02
        ODNOS_V.Item(94) = 1.02
        ODNOS_V.Item(95) = 1.02
        ODNOS_V.Item(96) = 1.03
        ODNOS_V.Item(97) = 1.03
        ODNOS_V.Item(98) = 1.03
        ODNOS_V.Item(99) = 1.04
        ODNOS_V.Item(100) = 1.04
        ODNOS_V.Item(101) = 1.04
        ODNOS_V.Item(102) = 1.05
        ODNOS_V.Item(103) = 1.05
        ODNOS_V.Item(104) = 1.05
        ODNOS_V.Item(105) = 1.05
        ODNOS_V.Item(106) = 1.06
        ODNOS_V.Item(107) = 1.06
        ODNOS_V.Item(108) = 1.06
        ODNOS_V.Item(109) = 1.06
        ODNOS_V.Item(110) = 1.06
        ODNOS_V.Item(111) = 1.07
        ODNOS_V.Item(112) = 1.07
        ODNOS_V.Item(113) = 1.07
        ODNOS_V.Item(114) = 1.07
        ODNOS_V.Item(115) = 1.07
        ODNOS_V.Item(116) = 1.07
        ODNOS_V.Item(117) = 1.07
        ODNOS_V.Item(118) = 1.07
        ODNOS_V.Item(119) = 1.07
        ODNOS_V.Item(120) = 1.08
        ODNOS_V.Item(121) = 1.08
        ODNOS_V.Item(122) = 1.08
        ODNOS_V.Item(123) = 1.08
        ODNOS_V.Item(124) = 1.08
        ODNOS_V.Item(125) = 1.08
        ODNOS_V.Item(126) = 1.08
        ODNOS_V.Item(127) = 1.07
        ODNOS_V.Item(128) = 1.07
        ODNOS_V.Item(129) = 1.07
        ODNOS_V.Item(130) = 1.07
        ODNOS_V.Item(131) = 1.07
        ODNOS_V.Item(132) = 1.07
        ODNOS_V.Item(133) = 1.07
        ODNOS_V.Item(134) = 1.07
        ODNOS_V.Item(135) = 1.07
        ODNOS_V.Item(136) = 1.07
        ODNOS_V.Item(137) = 1.07
        ODNOS_V.Item(138) = 1.07
        ODNOS_V.Item(139) = 1.07
        ODNOS_V.Item(140) = 1.07
        ODNOS_V.Item(141) = 1.07
        ODNOS_V.Item(142) = 1.06
        ODNOS_V.Item(143) = 1.06
        ODNOS_V.Item(144) = 1.06
        ODNOS_V.Item(145) = 1.06
        ODNOS_V.Item(146) = 1.06
        ODNOS_V.Item(147) = 1.05
        ODNOS_V.Item(148) = 1.05
        ODNOS_V.Item(149) = 1.05
        ODNOS_V.Item(150) = 1.05
        ODNOS_V.Item(151) = 1.04
        ODNOS_V.Item(152) = 1.04
        ODNOS_V.Item(153) = 1.04
        ODNOS_V.Item(154) = 1.03
        ODNOS_V.Item(155) = 1.03
        ODNOS_V.Item(156) = 1.02
        ODNOS_V.Item(157) = 1.02
        ODNOS_V.Item(158) = 1.01
        ' The last row is 1 in all three tables, and index 89 reads 0.5, 0.5 and 1. Editing a
        ' value in one list changes only that list's entry for the row; the matching entries in
        ' the other two lists are not adjusted.
        ODNOS_V.Item(159) = 1

    End Sub

End Class
