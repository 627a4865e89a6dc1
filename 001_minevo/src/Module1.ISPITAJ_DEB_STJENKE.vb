' Fills the NumericUpDown7 field on the mypalleteWD palette from fixed lookup tables. Three inputs
' pick the value: the label text of CheckBox7, the global G_PODATAK4_CIJEV_ID string, and the
' value in NumericUpDown5. The routine first walks nested If blocks to choose one table, then
' compares the NumericUpDown5 value as text against each row of that table and writes the matching
' number. It keeps no state of its own, so the palette controls and the global must already be set
' before it is called. A size with no row leaves NumericUpDown7 as it was.
Imports System.Math
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports Teigha.Geometry

Partial Module Module1

    ''' <summary>
    ''' Every row of the chosen table is tested, even after a match. NumericUpDown5 holds only one
    ''' value, so at most one row per table can assign, and the order of the rows does not change
    ''' the result.
    ''' </summary>
    Public Sub ISPITAJ_DEB_STJENKE()

        ' With Resume Next, any exception is skipped silently and the following rows are still
        ' tested. For example, NumericUpDown7 rejecting a value outside its Minimum to Maximum
        ' range is ignored, and the caller gets no sign that an assignment failed.
        On Error Resume Next

        ' These two blocks test CheckBox7's label text, not its checked state, so the text the
        ' label currently shows selects the tables. A label equal to neither string leaves the
        ' field untouched. Each block is tested on its own, but one label can match at most one of
        ' them.
        If mypalleteWD.CheckBox7.Text = "DN/OD" Then
            ' Materials in this list get their own tables below. Any other material value,
            ' including an empty one, falls to the Else table further down.
            If G_PODATAK4_CIJEV_ID = "PE-HD KOR" Or G_PODATAK4_CIJEV_ID = "PP" Or G_PODATAK4_CIJEV_ID = "PEHD" Or G_PODATAK4_CIJEV_ID = "PE" Then
                ' Size keys are matched against the decimal's text, so a value of 160 yields "160"
                ' and hits the first row. A value carrying fractional digits, such as 160.00,
                ' renders with those digits and matches no row.
                If G_PODATAK4_CIJEV_ID = "PE-HD KOR" Then
                    If mypalleteWD.NumericUpDown5.Value.ToString = "160" Then mypalleteWD.NumericUpDown7.Value = 11
                    If mypalleteWD.NumericUpDown5.Value.ToString = "200" Then mypalleteWD.NumericUpDown7.Value = 14.5
                    If mypalleteWD.NumericUpDown5.Value.ToString = "250" Then mypalleteWD.NumericUpDown7.Value = 18
                    If mypalleteWD.NumericUpDown5.Value.ToString = "315" Then mypalleteWD.NumericUpDown7.Value = 22
                    If mypalleteWD.NumericUpDown5.Value.ToString = "400" Then mypalleteWD.NumericUpDown7.Value = 28.5
                    If mypalleteWD.NumericUpDown5.Value.ToString = "500" Then mypalleteWD.NumericUpDown7.Value = 34.5
                    If mypalleteWD.NumericUpDown5.Value.ToString = "630" Then mypalleteWD.NumericUpDown7.Value = 44
                    If mypalleteWD.NumericUpDown5.Value.ToString = "800" Then mypalleteWD.NumericUpDown7.Value = 56
                    If mypalleteWD.NumericUpDown5.Value.ToString = "1000" Then mypalleteWD.NumericUpDown7.Value = 74.5
                    If mypalleteWD.NumericUpDown5.Value.ToString = "1200" Then mypalleteWD.NumericUpDown7.Value = 85
                End If
                ' Example: with the label DN/OD, material PP and NumericUpDown5 at 250, the row
                ' that sets 9.5 is reached. Sizes above 500 have no row here, so they keep the
                ' previous value.
                If G_PODATAK4_CIJEV_ID = "PP" Then
                    If mypalleteWD.NumericUpDown5.Value.ToString = "160" Then mypalleteWD.NumericUpDown7.Value = 6.3
                    If mypalleteWD.NumericUpDown5.Value.ToString = "200" Then mypalleteWD.NumericUpDown7.Value = 7.9
                    If mypalleteWD.NumericUpDown5.Value.ToString = "250" Then mypalleteWD.NumericUpDown7.Value = 9.5
                    If mypalleteWD.NumericUpDown5.Value.ToString = "315" Then mypalleteWD.NumericUpDown7.Value = 12
                    If mypalleteWD.NumericUpDown5.Value.ToString = "400" Then mypalleteWD.NumericUpDown7.Value = 15.2
                    If mypalleteWD.NumericUpDown5.Value.ToString = "500" Then mypalleteWD.NumericUpDown7.Value = 19
                End If
                ' PE and PEHD share one table, the longest in this routine, running from 40 to
                ' 630. For instance, 110 sets 4.2.
                If G_PODATAK4_CIJEV_ID = "PE" Or G_PODATAK4_CIJEV_ID = "PEHD" Then
                    If mypalleteWD.NumericUpDown5.Value.ToString = "40" Then mypalleteWD.NumericUpDown7.Value = 1.8
                    If mypalleteWD.NumericUpDown5.Value.ToString = "50" Then mypalleteWD.NumericUpDown7.Value = 2
                    If mypalleteWD.NumericUpDown5.Value.ToString = "63" Then mypalleteWD.NumericUpDown7.Value = 2.5
                    If mypalleteWD.NumericUpDown5.Value.ToString = "75" Then mypalleteWD.NumericUpDown7.Value = 2.9
                    If mypalleteWD.NumericUpDown5.Value.ToString = "90" Then mypalleteWD.NumericUpDown7.Value = 3.5
                    If mypalleteWD.NumericUpDown5.Value.ToString = "110" Then mypalleteWD.NumericUpDown7.Value = 4.2
                    If mypalleteWD.NumericUpDown5.Value.ToString = "125" Then mypalleteWD.NumericUpDown7.Value = 4.8
                    If mypalleteWD.NumericUpDown5.Value.ToString = "140" Then mypalleteWD.NumericUpDown7.Value = 5.4
                    If mypalleteWD.NumericUpDown5.Value.ToString = "160" Then mypalleteWD.NumericUpDown7.Value = 6.2
                    If mypalleteWD.NumericUpDown5.Value.ToString = "180" Then mypalleteWD.NumericUpDown7.Value = 6.9
                    If mypalleteWD.NumericUpDown5.Value.ToString = "200" Then mypalleteWD.NumericUpDown7.Value = 7.7
                    If mypalleteWD.NumericUpDown5.Value.ToString = "225" Then mypalleteWD.NumericUpDown7.Value = 8.6
                    If mypalleteWD.NumericUpDown5.Value.ToString = "250" Then mypalleteWD.NumericUpDown7.Value = 9.6
                    If mypalleteWD.NumericUpDown5.Value.ToString = "280" Then mypalleteWD.NumericUpDown7.Value = 10.7
                    If mypalleteWD.NumericUpDown5.Value.ToString = "315" Then mypalleteWD.NumericUpDown7.Value = 12.1
                    If mypalleteWD.NumericUpDown5.Value.ToString = "355" Then mypalleteWD.NumericUpDown7.Value = 13.6
                    If mypalleteWD.NumericUpDown5.Value.ToString = "400" Then mypalleteWD.NumericUpDown7.Value = 15.3
                    If mypalleteWD.NumericUpDown5.Value.ToString = "500" Then mypalleteWD.NumericUpDown7.Value = 19.1
                    If mypalleteWD.NumericUpDown5.Value.ToString = "560" Then mypalleteWD.NumericUpDown7.Value = 21.4
                    If mypalleteWD.NumericUpDown5.Value.ToString = "630" Then mypalleteWD.NumericUpDown7.Value = 24.1
                End If
            Else
                ' This is the fallback for every DN/OD material not listed above. Its rows and
                ' numbers are the same as the PE-HD KOR table, but changing one table does not
                ' change the other.
                If mypalleteWD.NumericUpDown5.Value.ToString = "160" Then mypalleteWD.NumericUpDown7.Value = 11
                If mypalleteWD.NumericUpDown5.Value.ToString = "200" Then mypalleteWD.NumericUpDown7.Value = 14.5
                If mypalleteWD.NumericUpDown5.Value.ToString = "250" Then mypalleteWD.NumericUpDown7.Value = 18
                If mypalleteWD.NumericUpDown5.Value.ToString = "315" Then mypalleteWD.NumericUpDown7.Value = 22
                If mypalleteWD.NumericUpDown5.Value.ToString = "400" Then mypalleteWD.NumericUpDown7.Value = 28.5
                If mypalleteWD.NumericUpDown5.Value.ToString = "500" Then mypalleteWD.NumericUpDown7.Value = 34.5
                If mypalleteWD.NumericUpDown5.Value.ToString = "630" Then mypalleteWD.NumericUpDown7.Value = 44
                If mypalleteWD.NumericUpDown5.Value.ToString = "800" Then mypalleteWD.NumericUpDown7.Value = 56
                If mypalleteWD.NumericUpDown5.Value.ToString = "1000" Then mypalleteWD.NumericUpDown7.Value = 74.5
                If mypalleteWD.NumericUpDown5.Value.ToString = "1200" Then mypalleteWD.NumericUpDown7.Value = 85
            End If
        End If
        ' This is the second family of tables, used when the label reads DN/ID. Its size keys
        ' differ from the DN/OD keys; for example, 300 and 600 appear here but not in the DN/OD
        ' tables.
        If mypalleteWD.CheckBox7.Text = "DN/ID" Then
            ' PE-HD KOR appears in this list too, so it has a separate DN/ID table with only three
            ' sizes. Materials outside the list use the Else table at the end.
            If G_PODATAK4_CIJEV_ID = "PE KOR" Or G_PODATAK4_CIJEV_ID = "PP KOR" Or G_PODATAK4_CIJEV_ID = "PVC" Or G_PODATAK4_CIJEV_ID = "BC" Or G_PODATAK4_CIJEV_ID = "PE-HD KOR" Then
                If G_PODATAK4_CIJEV_ID = "PE-HD KOR" Then
                    If mypalleteWD.NumericUpDown5.Value.ToString = "250" Then mypalleteWD.NumericUpDown7.Value = 19
                    If mypalleteWD.NumericUpDown5.Value.ToString = "300" Then mypalleteWD.NumericUpDown7.Value = 24.5
                    If mypalleteWD.NumericUpDown5.Value.ToString = "400" Then mypalleteWD.NumericUpDown7.Value = 32.5
                End If
                ' PP KOR and PE KOR share this table; for example, 500 sets 32.85. The two-decimal
                ' numbers are Double literals that are converted to the Decimal Value on
                ' assignment.
                If G_PODATAK4_CIJEV_ID = "PP KOR" Or G_PODATAK4_CIJEV_ID = "PE KOR" Then
                    If mypalleteWD.NumericUpDown5.Value.ToString = "200" Then mypalleteWD.NumericUpDown7.Value = 12.85
                    If mypalleteWD.NumericUpDown5.Value.ToString = "250" Then mypalleteWD.NumericUpDown7.Value = 16.45
                    If mypalleteWD.NumericUpDown5.Value.ToString = "300" Then mypalleteWD.NumericUpDown7.Value = 19.7
                    If mypalleteWD.NumericUpDown5.Value.ToString = "400" Then mypalleteWD.NumericUpDown7.Value = 26.3
                    If mypalleteWD.NumericUpDown5.Value.ToString = "500" Then mypalleteWD.NumericUpDown7.Value = 32.85
                    If mypalleteWD.NumericUpDown5.Value.ToString = "600" Then mypalleteWD.NumericUpDown7.Value = 39.45
                    If mypalleteWD.NumericUpDown5.Value.ToString = "800" Then mypalleteWD.NumericUpDown7.Value = 53.15
                    If mypalleteWD.NumericUpDown5.Value.ToString = "1000" Then mypalleteWD.NumericUpDown7.Value = 67.15
                End If
                ' PVC rows run from 100 to 500, and a size of 125 sets 3.7. Values with no row,
                ' such as 160, leave the field unchanged.
                If G_PODATAK4_CIJEV_ID = "PVC" Then
                    If mypalleteWD.NumericUpDown5.Value.ToString = "100" Then mypalleteWD.NumericUpDown7.Value = 3.2
                    If mypalleteWD.NumericUpDown5.Value.ToString = "125" Then mypalleteWD.NumericUpDown7.Value = 3.7
                    If mypalleteWD.NumericUpDown5.Value.ToString = "150" Then mypalleteWD.NumericUpDown7.Value = 4.7
                    If mypalleteWD.NumericUpDown5.Value.ToString = "200" Then mypalleteWD.NumericUpDown7.Value = 5.9
                    If mypalleteWD.NumericUpDown5.Value.ToString = "250" Then mypalleteWD.NumericUpDown7.Value = 7.3
                    If mypalleteWD.NumericUpDown5.Value.ToString = "300" Then mypalleteWD.NumericUpDown7.Value = 9.2
                    If mypalleteWD.NumericUpDown5.Value.ToString = "400" Then mypalleteWD.NumericUpDown7.Value = 11.7
                    If mypalleteWD.NumericUpDown5.Value.ToString = "500" Then mypalleteWD.NumericUpDown7.Value = 12.3
                End If
                ' In the BC table, 800 sets 130, for example. These numbers are much larger than
                ' those in the other tables, so NumericUpDown7's Maximum must allow at least 220.
                ' Otherwise the assignment throws and is silently skipped under Resume Next.
                If G_PODATAK4_CIJEV_ID = "BC" Then
                    If mypalleteWD.NumericUpDown5.Value.ToString = "300" Then mypalleteWD.NumericUpDown7.Value = 65
                    If mypalleteWD.NumericUpDown5.Value.ToString = "400" Then mypalleteWD.NumericUpDown7.Value = 75
                    If mypalleteWD.NumericUpDown5.Value.ToString = "500" Then mypalleteWD.NumericUpDown7.Value = 85
                    If mypalleteWD.NumericUpDown5.Value.ToString = "600" Then mypalleteWD.NumericUpDown7.Value = 100
                    If mypalleteWD.NumericUpDown5.Value.ToString = "800" Then mypalleteWD.NumericUpDown7.Value = 130
                    If mypalleteWD.NumericUpDown5.Value.ToString = "1000" Then mypalleteWD.NumericUpDown7.Value = 160
                    If mypalleteWD.NumericUpDown5.Value.ToString = "1200" Then mypalleteWD.NumericUpDown7.Value = 190
                    If mypalleteWD.NumericUpDown5.Value.ToString = "1400" Then mypalleteWD.NumericUpDown7.Value = 220
                End If
            Else

                ' This is the DN/ID fallback for unlisted materials. It reuses the DN/OD fallback
                ' numbers on different keys: 300 sets 22 and 600 sets 44, where the DN/OD fallback
                ' used 315 and 630. There is no row for 1200 here, so that size keeps the previous
                ' value.
                If mypalleteWD.NumericUpDown5.Value.ToString = "200" Then mypalleteWD.NumericUpDown7.Value = 14.5
                If mypalleteWD.NumericUpDown5.Value.ToString = "250" Then mypalleteWD.NumericUpDown7.Value = 18
                If mypalleteWD.NumericUpDown5.Value.ToString = "300" Then mypalleteWD.NumericUpDown7.Value = 22
                If mypalleteWD.NumericUpDown5.Value.ToString = "400" Then mypalleteWD.NumericUpDown7.Value = 28.5
                If mypalleteWD.NumericUpDown5.Value.ToString = "500" Then mypalleteWD.NumericUpDown7.Value = 34.5
                If mypalleteWD.NumericUpDown5.Value.ToString = "600" Then mypalleteWD.NumericUpDown7.Value = 44
                If mypalleteWD.NumericUpDown5.Value.ToString = "800" Then mypalleteWD.NumericUpDown7.Value = 56
                If mypalleteWD.NumericUpDown5.Value.ToString = "1000" Then mypalleteWD.NumericUpDown7.Value = 74.5
            End If
        End If

    End Sub

End Module
