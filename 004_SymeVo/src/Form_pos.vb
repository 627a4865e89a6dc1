''' <summary>
''' Collects settings from numeric fields, radio buttons and a check box into shared variables
''' declared outside this class, then opens Form_h1 modally. On load it rebuilds three parallel
''' 160-entry tables, ODNOS_Q, ODNOS_H and ODNOS_V, in which the same index in each list forms one
''' row. The radio-button handlers enable one input of each pair and disable the other. Disabling
''' only affects editing: Button2_Click still copies every field, enabled or not, so the *_IDENT
''' flags are what tell the rest of the program which value of a pair applies. The tables must be
''' filled, by Load, before Form_h1 or any other reader uses them.
''' </summary>
Public Class Form_pos

    ''' <summary>
    ''' Hides the form without copying any field, so every shared setting keeps the value it had
    ''' before the dialog was shown.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Hides this form first, so that while Form_h1 is open this form is no longer shown alongside
    ''' it. It then writes the current field values into the shared variables and only afterwards
    ''' opens Form_h1, which therefore sees the new settings.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Hide()
        H_HRAPAVOST = NumericUpDown2.Value

        ' Copied on every click, independent of the RadioButton1 choice made just below.
        koeficijent_neravnomjernosti_IND = (NumericUpDown12.Value)


        ' A checked RadioButton1 stores flag 1 and leaves koeficijent_neravnomjernosti untouched,
        ' so that variable keeps whatever value it held before this click. Only the unchecked case
        ' reads NumericUpDown11 into it.
        If RadioButton1.Checked = True Then
            koeficijent_neravnomjernosti_ident = 1

        Else

            koeficijent_neravnomjernosti_ident = 0
            koeficijent_neravnomjernosti = NumericUpDown11.Value
        End If
        ' Stored as the integer flags 1 and 0 rather than a Boolean. RadioButton2 checked gives 1,
        ' and any other state gives 0.
        If RadioButton2.Checked = True Then
            BROJ_STAN_IDENT = 1
        Else
            BROJ_STAN_IDENT = 0
        End If
        ' Same 1/0 scheme as above. The flag records whether the NumericUpDown10 value or the
        ' NumericUpDown4 value is the one that applies.
        If RadioButton4.Checked = True Then
            POSTOTAK_TUDE_VODE_IDENT = 1
        Else
            POSTOTAK_TUDE_VODE_IDENT = 0
        End If
        ' Copied regardless of the RadioButton4 choice, even when its control is disabled. Readers
        ' must consult POSTOTAK_TUDE_VODE_IDENT to know whether this value counts.
        H_POSTOTAK_TUDE_VODE = NumericUpDown10.Value

        ' Both values are copied no matter which one the RadioButton2/RadioButton3 pair enabled.
        ' BROJ_STAN_IDENT tells which of the two applies.
        H_BROJ_STANOVNIKA = NumericUpDown5.Value
        H_GUSTOCA_ST = NumericUpDown1.Value
        H_SPEC_POTROSNJA = NumericUpDown3.Value
        H_spec_dot_tude_vode = NumericUpDown4.Value

        ' Both variables receive the same NumericUpDown8 value here.
        MINIMALNI_PROFIL_CIJEVI_POCETNI = NumericUpDown8.Value
        MINIMALNI_PROFIL_CIJEVI = NumericUpDown8.Value

        ISPUNJENOST_PROFILA = NumericUpDown9.Value
        ' Checked gives flag 1 and unchecked gives 0, following the same integer convention as the
        ' IDENT flags.
        If CheckBox1.Checked = True Then
            KORISITI_AUTOMATSKO_DIMENZIONIRANJE = 1
        Else
            KORISITI_AUTOMATSKO_DIMENZIONIRANJE = 0
        End If

        H_min_brzina = NumericUpDown6.Value
        H_max_brzina = NumericUpDown7.Value


        ' A new Form_h1 instance is created for each click. ShowModalDialog blocks until that form
        ' closes, and only then does Dispose release it, so the instance is never reused.
        Dim f As Form_h1 = New SymeVo.Form_h1()
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(f)
        f.Dispose()

    End Sub

    ''' <summary>
    ''' Clears the three shared lists and refills them on every load. Without the Clear, repeated
    ''' loads would keep adding zero entries and the lists would grow past 160. The rows are paired
    ''' by index: for example, index 20 holds 0.022 in ODNOS_Q, 0.1 in ODNOS_H and 0.42 in ODNOS_V.
    ''' </summary>
    Private Sub Form_pos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ODNOS_Q.Clear()
        ODNOS_V.Clear()
        ODNOS_H.Clear()
        Dim i As Integer
        ' Pre-fills indices 0 to 159 with zeros. The indexed assignments below can only overwrite
        ' items that already exist, so this fill must come first.
        For i = 0 To 159
            ODNOS_Q.Add(0.0)
            ODNOS_H.Add(0.0)
            ODNOS_V.Add(0.0)
        Next i

        ' ODNOS_Q rises strictly from 0.001 to 1.0, but the step is not uniform. It is 0.001 up to
        ' index 19 (0.02) and 0.002 up to index 29 (0.04).
        ODNOS_Q(0) = 0.001
        ODNOS_Q(1) = 0.002
        ODNOS_Q(2) = 0.003
        ODNOS_Q(3) = 0.004
        ODNOS_Q(4) = 0.005
        ODNOS_Q(5) = 0.006
        ODNOS_Q(6) = 0.007
        ODNOS_Q(7) = 0.008
        ODNOS_Q(8) = 0.009
        ODNOS_Q(9) = 0.01
        ODNOS_Q(10) = 0.011
        ODNOS_Q(11) = 0.012
        ODNOS_Q(12) = 0.013
        ODNOS_Q(13) = 0.014
        ODNOS_Q(14) = 0.015
        ODNOS_Q(15) = 0.016
        ODNOS_Q(16) = 0.017
        ODNOS_Q(17) = 0.018
        ODNOS_Q(18) = 0.019
        ODNOS_Q(19) = 0.02
        ODNOS_Q(20) = 0.022
        ODNOS_Q(21) = 0.024
        ODNOS_Q(22) = 0.026
        ODNOS_Q(23) = 0.028
        ODNOS_Q(24) = 0.03
        ODNOS_Q(25) = 0.032
        ODNOS_Q(26) = 0.034
        ODNOS_Q(27) = 0.036
        ODNOS_Q(28) = 0.038
        ODNOS_Q(29) = 0.04
        ' From index 30 the step becomes 0.005, up to index 57 (0.18). A single step of 0.01 then
        ' reaches index 58 (0.19).
        ODNOS_Q(30) = 0.045
        ODNOS_Q(31) = 0.05
        ODNOS_Q(32) = 0.055
        ODNOS_Q(33) = 0.06
        ODNOS_Q(34) = 0.065
        ODNOS_Q(35) = 0.07
        ODNOS_Q(36) = 0.075
        ODNOS_Q(37) = 0.08
        ODNOS_Q(38) = 0.085
        ODNOS_Q(39) = 0.09
        ODNOS_Q(40) = 0.095
        ODNOS_Q(41) = 0.1
        ODNOS_Q(42) = 0.105
        ODNOS_Q(43) = 0.11
        ODNOS_Q(44) = 0.115
        ODNOS_Q(45) = 0.12
        ODNOS_Q(46) = 0.125
        ODNOS_Q(47) = 0.13
        ODNOS_Q(48) = 0.135
        ODNOS_Q(49) = 0.14
        ODNOS_Q(50) = 0.145
        ODNOS_Q(51) = 0.15
        ODNOS_Q(52) = 0.155
        ODNOS_Q(53) = 0.16
        ODNOS_Q(54) = 0.165
        ODNOS_Q(55) = 0.17
        ODNOS_Q(56) = 0.175
        ODNOS_Q(57) = 0.18
        ODNOS_Q(58) = 0.19
        ODNOS_Q(59) = 0.2
        ' From 0.2 at index 59, the step is 0.01 up to index 119 (0.8).
        ODNOS_Q(60) = 0.21
        ODNOS_Q(61) = 0.22
        ODNOS_Q(62) = 0.23
        ODNOS_Q(63) = 0.24
        ODNOS_Q(64) = 0.25
        ODNOS_Q(65) = 0.26
        ODNOS_Q(66) = 0.27
        ODNOS_Q(67) = 0.28
        ODNOS_Q(68) = 0.29
        ODNOS_Q(69) = 0.3
        ODNOS_Q(70) = 0.31
        ODNOS_Q(71) = 0.32
        ODNOS_Q(72) = 0.33
        ODNOS_Q(73) = 0.34
        ODNOS_Q(74) = 0.35
        ODNOS_Q(75) = 0.36
        ODNOS_Q(76) = 0.37
        ODNOS_Q(77) = 0.38
        ODNOS_Q(78) = 0.39
        ODNOS_Q(79) = 0.4
        ODNOS_Q(80) = 0.41
        ODNOS_Q(81) = 0.42
        ODNOS_Q(82) = 0.43
        ODNOS_Q(83) = 0.44
        ODNOS_Q(84) = 0.45
        ODNOS_Q(85) = 0.46
        ODNOS_Q(86) = 0.47
        ODNOS_Q(87) = 0.48
        ODNOS_Q(88) = 0.49
        ODNOS_Q(89) = 0.5
        ODNOS_Q(90) = 0.51
        ODNOS_Q(91) = 0.52
        ODNOS_Q(92) = 0.53
        ODNOS_Q(93) = 0.54
        ODNOS_Q(94) = 0.55
        ODNOS_Q(95) = 0.56
        ODNOS_Q(96) = 0.57
        ODNOS_Q(97) = 0.58
        ODNOS_Q(98) = 0.59
        ODNOS_Q(99) = 0.6
        ODNOS_Q(100) = 0.61
        ODNOS_Q(101) = 0.62
        ODNOS_Q(102) = 0.63
        ODNOS_Q(103) = 0.64
        ODNOS_Q(104) = 0.65
        ODNOS_Q(105) = 0.66
        ODNOS_Q(106) = 0.67
        ODNOS_Q(107) = 0.68
        ODNOS_Q(108) = 0.69
        ODNOS_Q(109) = 0.7
        ODNOS_Q(110) = 0.71
        ODNOS_Q(111) = 0.72
        ODNOS_Q(112) = 0.73
        ODNOS_Q(113) = 0.74
        ODNOS_Q(114) = 0.75
        ODNOS_Q(115) = 0.76
        ODNOS_Q(116) = 0.77
        ODNOS_Q(117) = 0.78
        ODNOS_Q(118) = 0.79
        ODNOS_Q(119) = 0.8
        ' From index 120 the step drops back to 0.005 and continues to 1.0 at index 159. Because
        ' the spacing is uneven, any mapping between a value and an index has to search the list
        ' rather than compute the index from the value.
        ODNOS_Q(120) = 0.805
        ODNOS_Q(121) = 0.81
        ODNOS_Q(122) = 0.815
        ODNOS_Q(123) = 0.82
        ODNOS_Q(124) = 0.825
        ODNOS_Q(125) = 0.83
        ODNOS_Q(126) = 0.835
        ODNOS_Q(127) = 0.84
        ODNOS_Q(128) = 0.845
        ODNOS_Q(129) = 0.85
        ODNOS_Q(130) = 0.855
        ODNOS_Q(131) = 0.86
        ODNOS_Q(132) = 0.865
        ODNOS_Q(133) = 0.87
        ODNOS_Q(134) = 0.875
        ODNOS_Q(135) = 0.88
        ODNOS_Q(136) = 0.885
        ODNOS_Q(137) = 0.89
        ODNOS_Q(138) = 0.895
        ODNOS_Q(139) = 0.9
        ODNOS_Q(140) = 0.905
        ODNOS_Q(141) = 0.91
        ODNOS_Q(142) = 0.915
        ODNOS_Q(143) = 0.92
        ODNOS_Q(144) = 0.925
        ODNOS_Q(145) = 0.93
        ODNOS_Q(146) = 0.935
        ODNOS_Q(147) = 0.94
        ODNOS_Q(148) = 0.945
        ODNOS_Q(149) = 0.95
        ODNOS_Q(150) = 0.955
        ODNOS_Q(151) = 0.96
        ODNOS_Q(152) = 0.965
        ODNOS_Q(153) = 0.97
        ODNOS_Q(154) = 0.975
        ODNOS_Q(155) = 0.98
        ODNOS_Q(156) = 0.985
        ODNOS_Q(157) = 0.99
        ODNOS_Q(158) = 0.995
        ODNOS_Q(159) = 1.0

        ' ODNOS_H also rises strictly with the index, from 0.023 at index 0 to 1.0 at index 159.
        ' Each entry therefore pairs with exactly one ODNOS_Q entry, and both lists end at 1.0
        ' together.
        ODNOS_H(0) = 0.023
        ODNOS_H(1) = 0.032
        ODNOS_H(2) = 0.038
        ODNOS_H(3) = 0.044
        ODNOS_H(4) = 0.049
        ODNOS_H(5) = 0.053
        ODNOS_H(6) = 0.057
        ODNOS_H(7) = 0.061
        ODNOS_H(8) = 0.065
        ODNOS_H(9) = 0.068
        ODNOS_H(10) = 0.071
        ODNOS_H(11) = 0.074
        ODNOS_H(12) = 0.077
        ODNOS_H(13) = 0.08
        ODNOS_H(14) = 0.083
        ODNOS_H(15) = 0.086
        ODNOS_H(16) = 0.088
        ODNOS_H(17) = 0.091
        ODNOS_H(18) = 0.093
        ODNOS_H(19) = 0.095
        ODNOS_H(20) = 0.1
        ODNOS_H(21) = 0.104
        ODNOS_H(22) = 0.108
        ODNOS_H(23) = 0.112
        ODNOS_H(24) = 0.116
        ODNOS_H(25) = 0.12
        ODNOS_H(26) = 0.123
        ODNOS_H(27) = 0.127
        ODNOS_H(28) = 0.13
        ODNOS_H(29) = 0.134
        ODNOS_H(30) = 0.141
        ODNOS_H(31) = 0.149
        ODNOS_H(32) = 0.156
        ODNOS_H(33) = 0.163
        ODNOS_H(34) = 0.17
        ODNOS_H(35) = 0.176
        ODNOS_H(36) = 0.182
        ODNOS_H(37) = 0.188
        ODNOS_H(38) = 0.194
        ODNOS_H(39) = 0.2
        ODNOS_H(40) = 0.205
        ODNOS_H(41) = 0.211
        ODNOS_H(42) = 0.216
        ODNOS_H(43) = 0.221
        ODNOS_H(44) = 0.226
        ODNOS_H(45) = 0.231
        ODNOS_H(46) = 0.236
        ODNOS_H(47) = 0.241
        ODNOS_H(48) = 0.245
        ODNOS_H(49) = 0.25
        ODNOS_H(50) = 0.255
        ODNOS_H(51) = 0.259
        ODNOS_H(52) = 0.263
        ODNOS_H(53) = 0.268
        ODNOS_H(54) = 0.272
        ODNOS_H(55) = 0.276
        ODNOS_H(56) = 0.281
        ODNOS_H(57) = 0.285
        ODNOS_H(58) = 0.293
        ODNOS_H(59) = 0.301
        ODNOS_H(60) = 0.309
        ODNOS_H(61) = 0.316
        ODNOS_H(62) = 0.324
        ODNOS_H(63) = 0.331
        ODNOS_H(64) = 0.339
        ODNOS_H(65) = 0.346
        ODNOS_H(66) = 0.353
        ODNOS_H(67) = 0.36
        ODNOS_H(68) = 0.367
        ODNOS_H(69) = 0.374
        ODNOS_H(70) = 0.381
        ODNOS_H(71) = 0.387
        ODNOS_H(72) = 0.397
        ODNOS_H(73) = 0.401
        ODNOS_H(74) = 0.407
        ODNOS_H(75) = 0.414
        ODNOS_H(76) = 0.42
        ODNOS_H(77) = 0.426
        ODNOS_H(78) = 0.433
        ODNOS_H(79) = 0.439
        ODNOS_H(80) = 0.445
        ODNOS_H(81) = 0.451
        ODNOS_H(82) = 0.458
        ODNOS_H(83) = 0.464
        ODNOS_H(84) = 0.47
        ODNOS_H(85) = 0.476
        ODNOS_H(86) = 0.482
        ODNOS_H(87) = 0.488
        ODNOS_H(88) = 0.494
        ODNOS_H(89) = 0.5
        ODNOS_H(90) = 0.506
        ODNOS_H(91) = 0.512
        ODNOS_H(92) = 0.519
        ODNOS_H(93) = 0.525
        ODNOS_H(94) = 0.531
        ODNOS_H(95) = 0.537
        ODNOS_H(96) = 0.543
        ODNOS_H(97) = 0.55
        ODNOS_H(98) = 0.556
        ODNOS_H(99) = 0.562
        ODNOS_H(100) = 0.568
        ODNOS_H(101) = 0.575
        ODNOS_H(102) = 0.581
        ODNOS_H(103) = 0.587
        ODNOS_H(104) = 0.594
        ODNOS_H(105) = 0.6
        ODNOS_H(106) = 0.607
        ODNOS_H(107) = 0.613
        ODNOS_H(108) = 0.62
        ODNOS_H(109) = 0.626
        ODNOS_H(110) = 0.633
        ODNOS_H(111) = 0.64
        ODNOS_H(112) = 0.646
        ODNOS_H(113) = 0.653
        ODNOS_H(114) = 0.66
        ODNOS_H(115) = 0.667
        ODNOS_H(116) = 0.675
        ODNOS_H(117) = 0.682
        ODNOS_H(118) = 0.689
        ODNOS_H(119) = 0.697
        ODNOS_H(120) = 0.701
        ODNOS_H(121) = 0.705
        ODNOS_H(122) = 0.709
        ODNOS_H(123) = 0.713
        ODNOS_H(124) = 0.717
        ODNOS_H(125) = 0.721
        ODNOS_H(126) = 0.725
        ODNOS_H(127) = 0.729
        ODNOS_H(128) = 0.734
        ODNOS_H(129) = 0.738
        ODNOS_H(130) = 0.742
        ODNOS_H(131) = 0.747
        ODNOS_H(132) = 0.751
        ODNOS_H(133) = 0.756
        ODNOS_H(134) = 0.761
        ODNOS_H(135) = 0.766
        ODNOS_H(136) = 0.77
        ODNOS_H(137) = 0.775
        ODNOS_H(138) = 0.781
        ODNOS_H(139) = 0.786
        ODNOS_H(140) = 0.791
        ODNOS_H(141) = 0.797
        ODNOS_H(142) = 0.803
        ODNOS_H(143) = 0.808
        ODNOS_H(144) = 0.814
        ODNOS_H(145) = 0.821
        ODNOS_H(146) = 0.827
        ODNOS_H(147) = 0.834
        ODNOS_H(148) = 0.841
        ODNOS_H(149) = 0.849
        ODNOS_H(150) = 0.856
        ODNOS_H(151) = 0.865
        ODNOS_H(152) = 0.874
        ODNOS_H(153) = 0.883
        ODNOS_H(154) = 0.894
        ODNOS_H(155) = 0.905
        ODNOS_H(156) = 0.919
        ODNOS_H(157) = 0.935
        ODNOS_H(158) = 0.956
        ODNOS_H(159) = 1.0

        ' ODNOS_V is not monotonic. It rises from 0.17 to a maximum of 1.08 at indices 120 to 126,
        ' then falls back to 1.0 at index 159. A value such as 1.05 therefore appears at both
        ' index 102 and index 147, so a search by ODNOS_V alone can match two different rows.
        ODNOS_V(0) = 0.17
        ODNOS_V(1) = 0.21
        ODNOS_V(2) = 0.24
        ODNOS_V(3) = 0.26
        ODNOS_V(4) = 0.28
        ODNOS_V(5) = 0.29
        ODNOS_V(6) = 0.3
        ODNOS_V(7) = 0.32
        ODNOS_V(8) = 0.33
        ODNOS_V(9) = 0.34
        ODNOS_V(10) = 0.35
        ODNOS_V(11) = 0.36
        ODNOS_V(12) = 0.36
        ODNOS_V(13) = 0.37
        ODNOS_V(14) = 0.38
        ODNOS_V(15) = 0.39
        ODNOS_V(16) = 0.39
        ODNOS_V(17) = 0.4
        ODNOS_V(18) = 0.41
        ODNOS_V(19) = 0.41
        ODNOS_V(20) = 0.42
        ODNOS_V(21) = 0.43
        ODNOS_V(22) = 0.45
        ODNOS_V(23) = 0.45
        ODNOS_V(24) = 0.46
        ODNOS_V(25) = 0.47
        ODNOS_V(26) = 0.48
        ODNOS_V(27) = 0.49
        ODNOS_V(28) = 0.5
        ODNOS_V(29) = 0.5
        ODNOS_V(30) = 0.52
        ODNOS_V(31) = 0.54
        ODNOS_V(32) = 0.55
        ODNOS_V(33) = 0.57
        ODNOS_V(34) = 0.58
        ODNOS_V(35) = 0.59
        ODNOS_V(36) = 0.6
        ODNOS_V(37) = 0.61
        ODNOS_V(38) = 0.62
        ODNOS_V(39) = 0.63
        ODNOS_V(40) = 0.64
        ODNOS_V(41) = 0.65
        ODNOS_V(42) = 0.66
        ODNOS_V(43) = 0.67
        ODNOS_V(44) = 0.68
        ODNOS_V(45) = 0.69
        ODNOS_V(46) = 0.69
        ODNOS_V(47) = 0.7
        ODNOS_V(48) = 0.71
        ODNOS_V(49) = 0.72
        ODNOS_V(50) = 0.72
        ODNOS_V(51) = 0.73
        ODNOS_V(52) = 0.74
        ODNOS_V(53) = 0.74
        ODNOS_V(54) = 0.75
        ODNOS_V(55) = 0.76
        ODNOS_V(56) = 0.76
        ODNOS_V(57) = 0.77
        ODNOS_V(58) = 0.78
        ODNOS_V(59) = 0.79
        ODNOS_V(60) = 0.8
        ODNOS_V(61) = 0.81
        ODNOS_V(62) = 0.82
        ODNOS_V(63) = 0.83
        ODNOS_V(64) = 0.84
        ODNOS_V(65) = 0.85
        ODNOS_V(66) = 0.86
        ODNOS_V(67) = 0.86
        ODNOS_V(68) = 0.87
        ODNOS_V(69) = 0.88
        ODNOS_V(70) = 0.89
        ODNOS_V(71) = 0.89
        ODNOS_V(72) = 0.9
        ODNOS_V(73) = 0.91
        ODNOS_V(74) = 0.92
        ODNOS_V(75) = 0.92
        ODNOS_V(76) = 0.93
        ODNOS_V(77) = 0.93
        ODNOS_V(78) = 0.94
        ODNOS_V(79) = 0.95
        ODNOS_V(80) = 0.95
        ODNOS_V(81) = 0.96
        ODNOS_V(82) = 0.96
        ODNOS_V(83) = 0.97
        ODNOS_V(84) = 0.97
        ODNOS_V(85) = 0.98
        ODNOS_V(86) = 0.99
        ODNOS_V(87) = 0.99
        ODNOS_V(88) = 1.0
        ODNOS_V(89) = 1.0
        ODNOS_V(90) = 1.0
        ODNOS_V(91) = 1.01
        ODNOS_V(92) = 1.01
        ODNOS_V(93) = 1.02
        ODNOS_V(94) = 1.02
        ODNOS_V(95) = 1.02
        ODNOS_V(96) = 1.03
        ODNOS_V(97) = 1.03
        ODNOS_V(98) = 1.03
        ODNOS_V(99) = 1.04
        ODNOS_V(100) = 1.04
        ODNOS_V(101) = 1.04
        ODNOS_V(102) = 1.05
        ODNOS_V(103) = 1.05
        ODNOS_V(104) = 1.05
        ODNOS_V(105) = 1.05
        ODNOS_V(106) = 1.06
        ODNOS_V(107) = 1.06
        ODNOS_V(108) = 1.06
        ODNOS_V(109) = 1.06
        ODNOS_V(110) = 1.06
        ODNOS_V(111) = 1.07
        ODNOS_V(112) = 1.07
        ODNOS_V(113) = 1.07
        ODNOS_V(114) = 1.07
        ODNOS_V(115) = 1.07
        ODNOS_V(116) = 1.07
        ODNOS_V(117) = 1.07
        ODNOS_V(118) = 1.07
        ODNOS_V(119) = 1.07
        ODNOS_V(120) = 1.08
        ODNOS_V(121) = 1.08
        ODNOS_V(122) = 1.08
        ODNOS_V(123) = 1.08
        ODNOS_V(124) = 1.08
        ODNOS_V(125) = 1.08
        ODNOS_V(126) = 1.08
        ' From here the values start to fall, so the rows past index 126 have lower ODNOS_V values
        ' than the peak rows before them.
        ODNOS_V(127) = 1.07
        ODNOS_V(128) = 1.07
        ODNOS_V(129) = 1.07
        ODNOS_V(130) = 1.07
        ODNOS_V(131) = 1.07
        ODNOS_V(132) = 1.07
        ODNOS_V(133) = 1.07
        ODNOS_V(134) = 1.07
        ODNOS_V(135) = 1.07
        ODNOS_V(136) = 1.07
        ODNOS_V(137) = 1.07
        ODNOS_V(138) = 1.07
        ODNOS_V(139) = 1.07
        ODNOS_V(140) = 1.07
        ODNOS_V(141) = 1.07
        ODNOS_V(142) = 1.06
        ODNOS_V(143) = 1.06
        ODNOS_V(144) = 1.06
        ODNOS_V(145) = 1.06
        ODNOS_V(146) = 1.06
        ODNOS_V(147) = 1.05
        ODNOS_V(148) = 1.05
        ODNOS_V(149) = 1.05
        ODNOS_V(150) = 1.05
        ODNOS_V(151) = 1.04
        ODNOS_V(152) = 1.04
        ODNOS_V(153) = 1.04
        ODNOS_V(154) = 1.03
        ODNOS_V(155) = 1.03
        ODNOS_V(156) = 1.02
        ODNOS_V(157) = 1.02
        ODNOS_V(158) = 1.01
        ODNOS_V(159) = 1.0

    End Sub

    ''' <summary>
    ''' RadioButton2 checked enables NumericUpDown5 and its label and disables NumericUpDown1.
    ''' RadioButton3_CheckedChanged sets the mirror-image state, so the two handlers agree whenever
    ''' exactly one of the pair is checked.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If RadioButton2.Checked = True Then
            Label1.Enabled = False
            NumericUpDown1.Enabled = False
            Label5.Enabled = True
            NumericUpDown5.Enabled = True
        Else
            Label1.Enabled = True
            NumericUpDown1.Enabled = True
            Label5.Enabled = False
            NumericUpDown5.Enabled = False
        End If
        
    End Sub

    ''' <summary>
    ''' Mirror of RadioButton2_CheckedChanged: a checked RadioButton3 enables NumericUpDown1 and
    ''' disables NumericUpDown5. The shared BROJ_STAN_IDENT flag is not changed here; Button2_Click
    ''' sets it from RadioButton2 alone.
    ''' </summary>
    Private Sub RadioButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.CheckedChanged
        If RadioButton3.Checked = True Then
            Label1.Enabled = True
            NumericUpDown1.Enabled = True
            Label5.Enabled = False
            NumericUpDown5.Enabled = False
        Else
            Label1.Enabled = False
            NumericUpDown1.Enabled = False
            Label5.Enabled = True
            NumericUpDown5.Enabled = True
        End If
       
    End Sub

    ''' <summary>
    ''' RadioButton4 checked enables NumericUpDown10 and disables NumericUpDown4, matching
    ''' POSTOTAK_TUDE_VODE_IDENT = 1 in Button2_Click.
    ''' </summary>
    Private Sub RadioButton4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton4.CheckedChanged
        If RadioButton4.Checked = True Then
            Label10.Enabled = True
            NumericUpDown10.Enabled = True
            Label4.Enabled = False
            NumericUpDown4.Enabled = False
        Else
            Label10.Enabled = False
            NumericUpDown10.Enabled = False
            Label4.Enabled = True
            NumericUpDown4.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Mirror of RadioButton4_CheckedChanged. A checked RadioButton5 enables NumericUpDown4, and
    ''' Button2_Click then stores POSTOTAK_TUDE_VODE_IDENT = 0 because RadioButton4 is unchecked.
    ''' </summary>
    Private Sub RadioButton5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton5.CheckedChanged
        If RadioButton5.Checked = True Then
            Label10.Enabled = False
            NumericUpDown10.Enabled = False
            Label4.Enabled = True
            NumericUpDown4.Enabled = True
        Else
            Label10.Enabled = True
            NumericUpDown10.Enabled = True
            Label4.Enabled = False
            NumericUpDown4.Enabled = False
        End If
    End Sub

End Class
