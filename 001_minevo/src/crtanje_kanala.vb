' Runs a BricsCAD drag jig that previews one line segment from the previous point to the cursor,
' with circular or rectangular double outlines at its ends, and then adds the segment length to a
' running total. StartJig calls Editor.Drag, which calls Sampler for each cursor move to turn the
' cursor into the endpoint v_tocka_kanala and kut_kanal, and then calls WorldDraw to render from
' those values. All state passes through shared variables of the wider program, such as
' stara_v_tocka_kanala, v_tocka_kanala, kut_kanal, brojac_sahti, dulj and xxx_kanal, and through
' the palette controls on mypalleteWD. One StartJig call handles one pick, and the picked endpoint
' becomes the start point of the next call.
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.DatabaseServices
Imports Teigha.DatabaseServices
Imports Teigha.GraphicsInterface

''' <summary>
''' As a DrawJig, Editor.Drag calls Sampler on each cursor move and calls WorldDraw only when
''' Sampler returns OK, so a NoChange result keeps the previous preview on screen.
''' </summary>
Public Class crtanje_kanala
    Inherits Bricscad.EditorInput.DrawJig


    ''' <summary>
    ''' The last raw cursor point accepted by Sampler. It is the reference for the 0.01 no-change
    ''' test and for the fixed-angle projection, and it stays at the cursor even when v_tocka_kanala
    ''' is moved away from it.
    ''' </summary>
    Dim BasePt As Point3d
    ''' <summary>
    ''' Result of the last drag, returned by StartJig so the caller can tell a picked point from
    ''' Enter or cancel.
    ''' </summary>
    Dim myPR As PromptPointResult
    ''' <summary>
    ''' Runs one drag and, on a picked point, moves the endpoints along and adds the segment length
    ''' to dulj. The While returns inside its first pass, so it works as a single If.
    ''' </summary>
    Public Function StartJig() As PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ' Blocks until the user picks a point, presses Enter (allowed by NullResponseAccepted in
        ' Sampler) or cancels, while Sampler and WorldDraw run for every cursor move.
        myPR = ed.Drag(Me)
        Dim stara_v_tr As Point3d
        Dim dx As Double
        Dim dy As Double
        Dim dxy As Double
        Dim faktor_jedinice As Integer
        While myPR.Status = Bricscad.EditorInput.PromptStatus.OK
            ' The old start point is saved in stara_v_tr before the new endpoint becomes the start
            ' of the next segment. The length below is measured between these two points, so this
            ' shift must come first.
            identifikator_kanal = 1
            stara_v_tr = stara_v_tocka_kanala
            stara_v_tocka_kanala = v_tocka_kanala
            ' Only X and Y enter the distance, so a Z difference between the points is ignored.
            Dim dx_quadrat As Double = (v_tocka_kanala.X - stara_v_tr.X) ^ 2
            Dim dy_quadrat As Double = (v_tocka_kanala.Y - stara_v_tr.Y) ^ 2
            Dim distance As Double = Math.Sqrt(dx_quadrat + dy_quadrat)
            ' Sdistanca keeps the unscaled distance in drawing units, rounded to 2 decimals, and
            ' ignores faktor_jedinice.
            Sdistanca = Math.Round(distance, 2)
            ' Any ESS_SIT other than "m" gives a factor of 100, which shrinks each length before
            ' it is summed.
            If ESS_SIT = "m" Then
                faktor_jedinice = 1
            Else
                faktor_jedinice = 100

            End If
            ' Repeats the planar distance so that the scaled total is built from the same rounded
            ' value as Sdistanca.
            dx = ((v_tocka_kanala.X - stara_v_tr.X) ^ 2)
            dy = ((v_tocka_kanala.Y - stara_v_tr.Y) ^ 2)
            dxy = Math.Sqrt(dx + dy)
            distance = Math.Round(dxy, 2)
            ' With faktor_jedinice 100, a raw distance of 123.456 rounds to 123.46, then divides to 1.2346
            ' and rounds to 1.23 before it is added to dulj.
            distance = Math.Round(distance * 1 / faktor_jedinice, 2)

            ' dulj is shared, so it keeps growing across calls to StartJig until the reset below.
            dulj += distance


            ' On the first accepted pick xxx_kanal is still 0, so the distance just added,
            ' measured from whatever stara_v_tocka_kanala held before, is discarded and the total
            ' starts at zero.
            If xxx_kanal = 0 Then
                dulj = 0
            End If
            ' Counts accepted picks; from the second pick on, lengths stay in dulj.
            xxx_kanal += 1
            ' Returning here ends the loop after one pass.
            Return myPR
        End While
        ' Reached only when the drag ends without a point, for example on Enter or cancel.
        ' identifikator_kanal goes back to 0 and x_kanala is set to 1, the opposite of the
        ' picked-point path.
        identifikator_kanal = 0
        x_kanala = 1
        Return myPR
    End Function


    ''' <summary>
    ''' Turns the cursor into v_tocka_kanala in one of three ways: it follows the cursor freely, it
    ''' takes a fixed length along the cursor direction, or it is projected onto the fixed angle
    ''' from NumericUpDown1. Afterwards kut_kanal is refreshed from the result.
    ''' </summary>
    Protected Overrides Function Sampler(prompts As Bricscad.EditorInput.JigPrompts) As Bricscad.EditorInput.SamplerStatus
        Dim jpo As New Bricscad.EditorInput.JigPromptPointOptions("Tocka ubacaja :")
        ' NullResponseAccepted lets Enter end the drag with a non-OK status, which is how StartJig
        ' stops.
        jpo.UserInputControls = Bricscad.EditorInput.UserInputControls.NullResponseAccepted Or Bricscad.EditorInput.UserInputControls.Accept3dCoordinates
        Dim res As Bricscad.EditorInput.PromptPointResult = prompts.AcquirePoint(jpo)
        Dim BasePt2 As Point3d = res.Value
        Dim res2 = BasePt
        ' A move of under 0.01 from the last sample returns NoChange. BasePt and v_tocka_kanala
        ' stay as they were, and WorldDraw is not rerun.
        If BasePt2.IsEqualTo(res2, New Tolerance(0.01, 0.01)) Then
            Return SamplerStatus.NoChange
        End If


        ' With CheckBox1 unchecked the direction is free, and the endpoint follows the cursor.
        If mypalleteWD.CheckBox1.Checked = False Then
            BasePt = res.Value
            v_tocka_kanala = BasePt
            ' With CheckBox2 checked, only the cursor's direction is kept and the length comes
            ' from NumericUpDown2. Example: start (0,0), cursor (3,4) and length 10 give kut_kanal
            ' of about 0.927 rad and an endpoint at (6,8).
            If mypalleteWD.CheckBox2.Checked = True Then
                ' The fixed length applies only once brojac_sahti is above 0. Before that the
                ' endpoint is the raw cursor.
                If brojac_sahti > 0 Then
                    Dim _2dPoint1 As New Point2d(stara_v_tocka_kanala.X, stara_v_tocka_kanala.Y)
                    Dim _2dPoint2 As New Point2d(v_tocka_kanala.X, v_tocka_kanala.Y)
                    Dim _2dVector As Vector2d = _2dPoint1.GetVectorTo(_2dPoint2)
                    kut_kanal = _2dVector.Angle
                    v_tocka_kanala = PolarPoint(stara_v_tocka_kanala, kut_kanal, mypalleteWD.NumericUpDown2.Value)

                End If
            End If

        Else
            ' Before brojac_sahti counts anything, fixed-angle mode also just follows the cursor.
            If brojac_sahti = 0 Then
                BasePt = res.Value
                v_tocka_kanala = BasePt

            Else
                BasePt = res.Value
                ' NumericUpDown1 is in degrees. Each branch below reduces it to kut1, the angle
                ' within its quadrant, takes the absolute cursor offsets from the start point, and
                ' turns one of them into duzina, the length along the fixed direction.
                Dim kut As Double = (mypalleteWD.NumericUpDown1.Value) * Math.PI / 180
                Dim kut1 As Double = kut
                Dim kut2 As Double = mypalleteWD.NumericUpDown1.Value
                Dim dx As Double
                Dim dy As Double
                Dim duzina As Double
                ' First quadrant: the X offset is divided by cos, or the Y offset by sin. Example:
                ' angle 30, start (0,0), cursor (10,3), with kut below kut45, gives duzina = 10 /
                ' cos 30° ≈ 11.55 and an endpoint at (10, 5.77), which keeps the cursor's X and
                ' ignores its Y.
                If mypalleteWD.NumericUpDown1.Value <= 90 Then
                    kut1 = (mypalleteWD.NumericUpDown1.Value) * Math.PI / 180
                    kut2 = mypalleteWD.NumericUpDown1.Value
                    dx = (stara_v_tocka_kanala.X - BasePt.X)
                    dy = (stara_v_tocka_kanala.Y - BasePt.Y)
                    If dx < 0 Then
                        dx = dx * -1
                    End If
                    If dy < 0 Then
                        dy = dy * -1
                    End If
                    duzina = dx / Math.Cos(kut1)
                    If kut >= kut45 Then
                        duzina = dy / Math.Sin(kut1)
                    End If
                    ' When kut equals the threshold exactly, both Ifs match and this second one
                    ' decides the length.
                    If kut <= kut45 Then
                        duzina = dx / Math.Cos(kut1)
                    End If
                ElseIf mypalleteWD.NumericUpDown1.Value <= 180 Then
                    kut1 = (mypalleteWD.NumericUpDown1.Value - 90) * Math.PI / 180
                    kut2 = mypalleteWD.NumericUpDown1.Value - 90
                    dx = (stara_v_tocka_kanala.X - BasePt.X)
                    dy = (stara_v_tocka_kanala.Y - BasePt.Y)
                    If dx < 0 Then
                        dx = dx * -1
                    End If
                    If dy < 0 Then
                        dy = dy * -1
                    End If
                    duzina = dx / Math.Cos(kut1)
                    If kut >= kut135 Then
                        duzina = dx / Math.Sin(kut1)
                    End If
                    If kut <= kut135 Then
                        duzina = dy / Math.Cos(kut1)
                    End If
                ElseIf mypalleteWD.NumericUpDown1.Value <= 270 Then
                    kut1 = (mypalleteWD.NumericUpDown1.Value - 180) * Math.PI / 180
                    kut2 = mypalleteWD.NumericUpDown1.Value - 180
                    dx = (stara_v_tocka_kanala.X - BasePt.X)
                    dy = (stara_v_tocka_kanala.Y - BasePt.Y)
                    If dx < 0 Then
                        dx = dx * -1
                    End If
                    If dy < 0 Then
                        dy = dy * -1
                    End If

                    duzina = dx / Math.Cos(kut1)
                    If kut >= kut225 Then
                        duzina = dy / Math.Sin(kut1)
                    End If
                    If kut <= kut225 Then
                        duzina = dx / Math.Cos(kut1)
                    End If
                Else
                    kut1 = (mypalleteWD.NumericUpDown1.Value - 270) * Math.PI / 180
                    kut2 = mypalleteWD.NumericUpDown1.Value - 270
                    dx = (stara_v_tocka_kanala.X - BasePt.X)
                    dy = (stara_v_tocka_kanala.Y - BasePt.Y)
                    If dx < 0 Then
                        dx = dx * -1
                    End If
                    If dy < 0 Then
                        dy = dy * -1
                    End If

                    duzina = dx / Math.Cos(kut1)
                    If kut >= kut315 Then
                        duzina = dx / Math.Sin(kut1)
                    End If
                    If kut <= kut315 Then
                        duzina = dy / Math.Cos(kut1)
                    End If
                End If


                ' The general projection applies only when kut2 is below 90 and the angle is
                ' positive. This leaves out 0, 90, 180 and 270, which the axis cases below handle,
                ' as well as values of 360 or more and negative values.
                If kut2 < 90 And mypalleteWD.NumericUpDown1.Value > 0 Then
                    v_tocka_kanala = PolarPoint(stara_v_tocka_kanala, kut, duzina)
                    ' CheckBox2 keeps the fixed direction but replaces the projected length with
                    ' NumericUpDown2.
                    If mypalleteWD.CheckBox2.Checked = True Then
                        v_tocka_kanala = PolarPoint(stara_v_tocka_kanala, kut, mypalleteWD.NumericUpDown2.Value)
                    End If
                End If

                ' Along the X axis the length is just the absolute X offset, so the cursor's Y has
                ' no effect.
                If mypalleteWD.NumericUpDown1.Value = 0 Then
                    Dim duzina1 As Double = BasePt.X - stara_v_tocka_kanala.X
                    If duzina1 < 0 Then
                        duzina1 = duzina1 * -1
                    End If
                    v_tocka_kanala = PolarPoint(stara_v_tocka_kanala, 0, duzina1)
                    If mypalleteWD.CheckBox2.Checked = True Then
                        v_tocka_kanala = PolarPoint(stara_v_tocka_kanala, 0, mypalleteWD.NumericUpDown2.Value)
                    End If
                End If

                ' 1.57079633 is π/2 to eight decimals, and the length is the absolute Y offset.
                ' The 180 and 270 cases below use π and 3π/2 in the same way.
                If mypalleteWD.NumericUpDown1.Value = 90 Then
                    Dim duzina1 As Double = BasePt.Y - stara_v_tocka_kanala.Y
                    If duzina1 < 0 Then
                        duzina1 = duzina1 * -1
                    End If
                    v_tocka_kanala = PolarPoint(stara_v_tocka_kanala, 1.57079633, duzina1)
                    If mypalleteWD.CheckBox2.Checked = True Then
                        v_tocka_kanala = PolarPoint(stara_v_tocka_kanala, 1.57079633, mypalleteWD.NumericUpDown2.Value)
                    End If
                End If

                If mypalleteWD.NumericUpDown1.Value = 180 Then
                    Dim duzina1 As Double = BasePt.X - stara_v_tocka_kanala.X
                    If duzina1 < 0 Then
                        duzina1 = duzina1 * -1
                    End If
                    v_tocka_kanala = PolarPoint(stara_v_tocka_kanala, 3.14159265, duzina1)
                    If mypalleteWD.CheckBox2.Checked = True Then
                        v_tocka_kanala = PolarPoint(stara_v_tocka_kanala, 3.14159265, mypalleteWD.NumericUpDown2.Value)
                    End If
                End If

                If mypalleteWD.NumericUpDown1.Value = 270 Then
                    Dim duzina1 As Double = BasePt.Y - stara_v_tocka_kanala.Y
                    If duzina1 < 0 Then
                        duzina1 = duzina1 * -1
                    End If
                    v_tocka_kanala = PolarPoint(stara_v_tocka_kanala, 4.71238898, duzina1)
                    If mypalleteWD.CheckBox2.Checked = True Then
                        v_tocka_kanala = PolarPoint(stara_v_tocka_kanala, 4.71238898, mypalleteWD.NumericUpDown2.Value)
                    End If
                End If

            End If

        End If
        ' kut_kanal is recomputed from the final endpoint after every OK sample in every mode, and
        ' WorldDraw uses it to turn the start outline's rectangle.
        Dim _2dPoint11 As New Point2d(stara_v_tocka_kanala.X, stara_v_tocka_kanala.Y)
        Dim _2dPoint21 As New Point2d(v_tocka_kanala.X, v_tocka_kanala.Y)
        Dim _2dVector1 As Vector2d = _2dPoint11.GetVectorTo(_2dPoint21)
        kut_kanal = _2dVector1.Angle

        ' Returning OK makes the jig call WorldDraw with the values just set.
        Return SamplerStatus.OK
    End Function

    ''' <summary>
    ''' Draws from shared state only. Before brojac_sahti counts anything it shows a single outline
    ''' at the cursor; afterwards it shows the segment line plus outlines at both ends.
    ''' </summary>
    Protected Overrides Function WorldDraw(draw As Teigha.GraphicsInterface.WorldDraw) As Boolean
        Dim faktor_jedinice As Integer

        If ESS_SIT = "m" Then
            faktor_jedinice = 1
        Else
            faktor_jedinice = 100

        End If

        ' The radio buttons choose circle or rectangle and copy the two sizes as strings.
        ' RadioButton1 and RadioButton4 both give a circle, and if none of the three is checked
        ' the values from earlier calls remain.
        If mypalleteWD.RadioButton1.Checked = True Then
            podatak17_kanal = "OKRUGLO"
            podatak11_kanal = mypalleteWD.NumericUpDown3.Value.ToString()
            podatak12_kanal = mypalleteWD.NumericUpDown4.Value.ToString()
        End If

        If mypalleteWD.RadioButton2.Checked = True Then
            podatak17_kanal = "CETVRTASTO"
            podatak11_kanal = mypalleteWD.NumericUpDown3.Value.ToString()
            podatak12_kanal = mypalleteWD.NumericUpDown4.Value.ToString()
        End If

        If mypalleteWD.RadioButton4.Checked = True Then
            podatak17_kanal = "OKRUGLO"
            podatak11_kanal = mypalleteWD.NumericUpDown3.Value.ToString()
            podatak12_kanal = mypalleteWD.NumericUpDown4.Value.ToString()
        End If

        Dim tmp, tmp1, tmp2, tmp3, tmp4, tmp5, tmp6, tmp7, tmp8, dulj1, duzina3, duzina1, duzina2 As Double

        Dim pointProjekcija, pointProjekcija2, pointProjekcija3, pointProjekcija4, pointProjekcija5, pointProjekcija7, pointProjekcija8, pointProjekcija9, pointProjekcija10, pointProjekcija11, pointProjekcija12 As Point3d
        Dim point1, point2, point3, point4, point5, point6, point7, point8, point9, _kut_izmedju_dva_ugla, pointProjekcija13, pointProjekcija14, pointProjekcija15, pointProjekcija16, pointProjekcija17, pointProjekcija18, pointProjekcija19 As Point3d
        Dim point10, point11, point12, point13, point14, point15, point16, point17, point18 As Point3d
        Dim pointProjekcija20, pointProjekcija21, pointProjekcija22, pointProjekcija23, pointProjekcija24, pointProjekcija26, pointProjekcija27, pointProjekcija28, pointProjekcija29, pointProjekcija30, pointProjekcija31, pointProjekcija32 As Point3d


        ' With brojac_sahti at 0 no line is drawn, and an outline is drawn only when
        ' podatak2_kanal is "REVIZIJSKO OKNO".
        If brojac_sahti = 0 Then
            If podatak2_kanal = "REVIZIJSKO OKNO" Then
                If podatak17_kanal = "OKRUGLO" Then
                    ' The size is divided by 100 and then scaled by faktor_jedinice. A size of 80 gives
                    ' radius 0.4 with faktor_jedinice 1 and 40 with faktor_jedinice 100. The outer ring sits 0.06 *
                    ' faktor_jedinice further out.
                    draw.Geometry.Circle(BasePt, (CDec(podatak11_kanal) / 100 * faktor_jedinice) / 2, Vector3d.ZAxis)
                    draw.Geometry.Circle(BasePt, (CDec(podatak11_kanal) / 100 * faktor_jedinice) / 2 + 0.06 * faktor_jedinice, Vector3d.ZAxis)
                Else
                    ' The rectangle is found by walking from the centre: up half the height, left
                    ' half the width to the top-left corner, then right, down and left around it.
                    ' For 100 by 60 with faktor_jedinice 1, the corners are (±0.5, ±0.3) about the centre.
                    ' point1 is only a waypoint and is not drawn.
                    pointProjekcija = PolarPoint(BasePt, 1.57079633, CDec(podatak12_kanal) / 100 * faktor_jedinice / 2)
                    point1 = pointProjekcija
                    pointProjekcija2 = PolarPoint(point1, 3.14159265, CDec(podatak11_kanal) / 100 * faktor_jedinice / 2)
                    point2 = pointProjekcija2
                    pointProjekcija3 = PolarPoint(point2, 0, CDec(podatak11_kanal) / 100 * faktor_jedinice)
                    point3 = pointProjekcija3
                    pointProjekcija4 = PolarPoint(point3, 4.71238898, CDec(podatak12_kanal) / 100 * faktor_jedinice)
                    point4 = pointProjekcija4
                    pointProjekcija5 = PolarPoint(point4, 3.14159265, CDec(podatak11_kanal) / 100 * faktor_jedinice)
                    point5 = pointProjekcija5

                    draw.Geometry.WorldLine(point2, point3)
                    draw.Geometry.WorldLine(point3, point4)
                    draw.Geometry.WorldLine(point4, point5)
                    draw.Geometry.WorldLine(point5, point2)

                    ' The outer rectangle is 0.1 * faktor_jedinice larger on every side, so its width and
                    ' height grow by 0.2 * faktor_jedinice.
                    pointProjekcija7 = PolarPoint(BasePt, 1.57079633, CDec(podatak12_kanal) / 100 * faktor_jedinice / 2 + 0.1 * faktor_jedinice)
                    point7 = pointProjekcija7
                    pointProjekcija2 = PolarPoint(point7, 3.14159265, CDec(podatak11_kanal) / 100 * faktor_jedinice / 2 + 0.1 * faktor_jedinice)
                    point8 = pointProjekcija2
                    pointProjekcija3 = PolarPoint(point8, 0, CDec(podatak11_kanal) / 100 * faktor_jedinice + 0.2 * faktor_jedinice)
                    point9 = pointProjekcija3
                    pointProjekcija4 = PolarPoint(point9, 4.71238898, CDec(podatak12_kanal) / 100 * faktor_jedinice + 0.2 * faktor_jedinice)
                    ' _kut_izmedju_dva_ugla holds a corner point of the outer rectangle here; it
                    ' is used as a Point3d like the others.
                    _kut_izmedju_dva_ugla = pointProjekcija4
                    pointProjekcija5 = PolarPoint(_kut_izmedju_dva_ugla, 3.14159265, CDec(podatak11_kanal) / 100 * faktor_jedinice + 0.2 * faktor_jedinice)
                    pointProjekcija13 = pointProjekcija5


                    draw.Geometry.WorldLine(point8, point9)
                    draw.Geometry.WorldLine(point9, _kut_izmedju_dva_ugla)
                    draw.Geometry.WorldLine(_kut_izmedju_dva_ugla, pointProjekcija13)
                    draw.Geometry.WorldLine(pointProjekcija13, point8)

                End If

            End If
        End If

        ' Once brojac_sahti is above 0, the line and both end outlines are drawn on each redraw.
        If brojac_sahti > 0 Then

            If mypalleteWD.CheckBox1.Checked = False Then
                ' The free-direction preview runs to v_tocka_kanala, where the end manhole below
                ' is drawn.
                draw.Geometry.WorldLine(stara_v_tocka_kanala, v_tocka_kanala)
            Else
                ' Recomputes the fixed-angle length from BasePt into dulj1 with the same quadrant
                ' rules as Sampler. The NumericUpDown2 length is not applied in this block.
                Dim kut As Double = (mypalleteWD.NumericUpDown1.Value) * Math.PI / 180
                Dim kut1 As Double = kut
                Dim kut2 As Double = mypalleteWD.NumericUpDown1.Value

                If mypalleteWD.NumericUpDown1.Value <= 90 Then
                    kut1 = (mypalleteWD.NumericUpDown1.Value) * Math.PI / 180
                    kut2 = mypalleteWD.NumericUpDown1.Value
                    duzina1 = (stara_v_tocka_kanala.X - BasePt.X)
                    duzina2 = (stara_v_tocka_kanala.Y - BasePt.Y)
                    If duzina1 < 0 Then
                        duzina1 = duzina1 * -1
                    End If
                    If duzina2 < 0 Then
                        duzina2 = duzina2 * -1
                    End If

                    duzina3 = duzina1
                    dulj1 = duzina3 / Math.Cos(kut1)
                    If kut >= kut45 Then
                        duzina3 = duzina2
                        dulj1 = duzina3 / Math.Sin(kut1)
                    End If
                    If kut <= kut45 Then
                        duzina3 = duzina1
                        dulj1 = duzina3 / Math.Cos(kut1)
                    End If
                ElseIf mypalleteWD.NumericUpDown1.Value <= 180 Then
                    ' tmp2 takes the X offset at or above kut135 and the Y offset at or below it,
                    ' matching Sampler's second quadrant.
                    kut1 = (mypalleteWD.NumericUpDown1.Value - 90) * Math.PI / 180
                    kut2 = mypalleteWD.NumericUpDown1.Value - 90
                    tmp = (stara_v_tocka_kanala.X - BasePt.X)
                    tmp1 = (stara_v_tocka_kanala.Y - BasePt.Y)
                    If tmp < 0 Then
                        tmp = tmp * -1
                    End If
                    If tmp1 < 0 Then
                        tmp1 = tmp1 * -1
                    End If


                    tmp2 = tmp
                    dulj1 = tmp2 / Math.Cos(kut1)
                    If kut >= kut135 Then
                        tmp2 = tmp
                        dulj1 = tmp2 / Math.Sin(kut1)
                    End If
                    If kut <= kut135 Then
                        tmp2 = tmp1
                        dulj1 = tmp2 / Math.Cos(kut1)
                    End If
                ElseIf mypalleteWD.NumericUpDown1.Value <= 270 Then
                    ' Uses the X offset over cos below kut225 and the Y offset over sin above it,
                    ' like Sampler's third quadrant.
                    kut1 = (mypalleteWD.NumericUpDown1.Value - 180) * Math.PI / 180
                    kut2 = mypalleteWD.NumericUpDown1.Value - 180
                    tmp3 = (stara_v_tocka_kanala.X - BasePt.X)
                    tmp4 = (stara_v_tocka_kanala.Y - BasePt.Y)
                    If tmp3 < 0 Then
                        tmp3 = tmp3 * -1
                    End If
                    If tmp4 < 0 Then
                        tmp4 = tmp4 * -1
                    End If

                    tmp5 = tmp3

                    dulj1 = tmp5 / Math.Cos(kut1)
                    If kut >= kut225 Then
                        tmp5 = tmp4
                        dulj1 = tmp5 / Math.Sin(kut1)
                    End If
                    If kut <= kut225 Then
                        tmp5 = tmp3
                        dulj1 = tmp5 / Math.Cos(kut1)
                    End If

                Else
                    ' Mirrors Sampler's fourth quadrant: the X offset over sin at or above kut315,
                    ' the Y offset over cos at or below it.
                    kut1 = (mypalleteWD.NumericUpDown1.Value - 270) * Math.PI / 180
                    kut2 = mypalleteWD.NumericUpDown1.Value - 270
                    tmp6 = (stara_v_tocka_kanala.X - BasePt.X)
                    tmp7 = (stara_v_tocka_kanala.Y - BasePt.Y)
                    If tmp6 < 0 Then
                        tmp6 = tmp6 * -1
                    End If
                    If tmp7 < 0 Then
                        tmp7 = tmp7 * -1
                    End If

                    tmp8 = tmp6
                    dulj1 = tmp8 / Math.Cos(kut1)
                    If kut >= kut315 Then
                        tmp8 = tmp6
                        dulj1 = tmp8 / Math.Sin(kut1)
                    End If
                    If kut <= kut315 Then
                        tmp8 = tmp7
                        dulj1 = tmp8 / Math.Cos(kut1)
                    End If

                End If

                ' Same gate as in Sampler, so only angles strictly between the axis directions
                ' draw the projected line.
                If kut2 < 90 And mypalleteWD.NumericUpDown1.Value > 0 Then
                    pointProjekcija = PolarPoint(stara_v_tocka_kanala, kut, dulj1)
                    point1 = pointProjekcija
                    draw.Geometry.WorldLine(stara_v_tocka_kanala, point1)
                End If

                ' Axis angles draw the line with the plain X or Y offset instead of a projection.
                If mypalleteWD.NumericUpDown1.Value = 0 Then
                    Dim duzina10 As Double = BasePt.X - stara_v_tocka_kanala.X
                    If duzina10 < 0 Then
                        duzina10 = duzina10 * -1
                    End If

                    pointProjekcija = PolarPoint(stara_v_tocka_kanala, 0, duzina10)
                    point2 = pointProjekcija
                    draw.Geometry.WorldLine(stara_v_tocka_kanala, point2)
                End If

                If mypalleteWD.NumericUpDown1.Value = 90 Then
                    Dim duzina10 As Double = BasePt.Y - stara_v_tocka_kanala.Y
                    If duzina10 < 0 Then
                        duzina10 = duzina10 * -1
                    End If

                    pointProjekcija = PolarPoint(stara_v_tocka_kanala, 1.57079633, duzina10)
                    point3 = pointProjekcija
                    draw.Geometry.WorldLine(stara_v_tocka_kanala, point3)
                End If

                If mypalleteWD.NumericUpDown1.Value = 180 Then
                    Dim duzina10 As Double = BasePt.X - stara_v_tocka_kanala.X
                    If duzina10 < 0 Then
                        duzina10 = duzina10 * -1
                    End If

                    pointProjekcija = PolarPoint(stara_v_tocka_kanala, 3.14159265, duzina10)
                    point4 = pointProjekcija
                    draw.Geometry.WorldLine(stara_v_tocka_kanala, point4)
                End If

                If mypalleteWD.NumericUpDown1.Value = 270 Then
                    Dim duzina10 As Double = BasePt.Y - stara_v_tocka_kanala.Y
                    If duzina10 < 0 Then
                        duzina10 = duzina10 * -1
                    End If

                    pointProjekcija = PolarPoint(stara_v_tocka_kanala, 4.71238898, duzina10)
                    point5 = pointProjekcija
                    draw.Geometry.WorldLine(stara_v_tocka_kanala, point5)
                End If

            End If

            ' Outline at the segment's end point v_tocka_kanala. Its rectangle is always
            ' axis-aligned, whatever the segment direction.
            If podatak2_kanal = "REVIZIJSKO OKNO" Then
                If podatak17_kanal = "OKRUGLO" Then
                    draw.Geometry.Circle(v_tocka_kanala, (CDec(podatak11_kanal) / 100 * faktor_jedinice) / 2, Vector3d.ZAxis)
                    draw.Geometry.Circle(v_tocka_kanala, (CDec(podatak11_kanal) / 100 * faktor_jedinice) / 2 + 0.06 * faktor_jedinice, Vector3d.ZAxis)
                Else
                    pointProjekcija8 = PolarPoint(v_tocka_kanala, 1.57079633, CDec(podatak12_kanal) / 100 * faktor_jedinice / 2)
                    point6 = pointProjekcija8
                    pointProjekcija9 = PolarPoint(point6, 3.14159265, CDec(podatak11_kanal) / 100 * faktor_jedinice / 2)
                    point7 = pointProjekcija9
                    pointProjekcija10 = PolarPoint(point7, 0, CDec(podatak11_kanal) / 100 * faktor_jedinice)
                    point8 = pointProjekcija10
                    pointProjekcija11 = PolarPoint(point8, 4.71238898, CDec(podatak12_kanal) / 100 * faktor_jedinice)
                    point9 = pointProjekcija11
                    pointProjekcija12 = PolarPoint(point9, 3.14159265, CDec(podatak11_kanal) / 100 * faktor_jedinice)
                    pointProjekcija14 = pointProjekcija12

                    draw.Geometry.WorldLine(point7, point8)
                    draw.Geometry.WorldLine(point8, point9)
                    draw.Geometry.WorldLine(point9, pointProjekcija14)
                    draw.Geometry.WorldLine(pointProjekcija14, point7)

                    pointProjekcija15 = PolarPoint(v_tocka_kanala, 1.57079633, CDec(podatak12_kanal) / 100 * faktor_jedinice / 2 + 0.1 * faktor_jedinice)
                    point9 = pointProjekcija15
                    pointProjekcija11 = PolarPoint(point9, 3.14159265, CDec(podatak11_kanal) / 100 * faktor_jedinice / 2 + 0.1 * faktor_jedinice)
                    pointProjekcija16 = pointProjekcija11
                    pointProjekcija17 = PolarPoint(pointProjekcija16, 0, CDec(podatak11_kanal) / 100 * faktor_jedinice + 0.2 * faktor_jedinice)
                    pointProjekcija18 = pointProjekcija17
                    pointProjekcija19 = PolarPoint(pointProjekcija18, 4.71238898, CDec(podatak12_kanal) / 100 * faktor_jedinice + 0.2 * faktor_jedinice)
                    point10 = pointProjekcija19
                    pointProjekcija14 = PolarPoint(point10, 3.14159265, CDec(podatak11_kanal) / 100 * faktor_jedinice + 0.2 * faktor_jedinice)
                    point11 = pointProjekcija14


                    draw.Geometry.WorldLine(pointProjekcija16, pointProjekcija18)
                    draw.Geometry.WorldLine(pointProjekcija18, point10)
                    draw.Geometry.WorldLine(point10, point11)
                    draw.Geometry.WorldLine(point11, pointProjekcija16)

                End If
            End If


            ' Outline at the segment's start point. Unlike the end outline, the rectangle is
            ' turned by kut_kanal, so its width runs along the segment: at kut_kanal π/2 the width
            ' lies along Y.
            If podatak2_kanal = "REVIZIJSKO OKNO" Then
                ' A circle needs no turning, so only the rectangle branch uses kut_kanal.
                If podatak17_kanal = "OKRUGLO" Then
                    draw.Geometry.Circle(stara_v_tocka_kanala, (CDec(podatak11_kanal) / 100 * faktor_jedinice) / 2, Vector3d.ZAxis)
                    draw.Geometry.Circle(stara_v_tocka_kanala, (CDec(podatak11_kanal) / 100 * faktor_jedinice) / 2 + 0.06 * faktor_jedinice, Vector3d.ZAxis)
                Else
                    pointProjekcija20 = PolarPoint(stara_v_tocka_kanala, 1.57079633 + kut_kanal, CDec(podatak12_kanal) / 100 * faktor_jedinice / 2)
                    point12 = pointProjekcija20
                    pointProjekcija21 = PolarPoint(point12, 3.14159265 + kut_kanal, CDec(podatak11_kanal) / 100 * faktor_jedinice / 2)
                    point13 = pointProjekcija21
                    pointProjekcija22 = PolarPoint(point13, 0 + kut_kanal, CDec(podatak11_kanal) / 100 * faktor_jedinice)
                    point14 = pointProjekcija22
                    pointProjekcija23 = PolarPoint(point14, 4.71238898 + kut_kanal, CDec(podatak12_kanal) / 100 * faktor_jedinice)
                    point15 = pointProjekcija23
                    pointProjekcija24 = PolarPoint(point15, 3.14159265 + kut_kanal, CDec(podatak11_kanal) / 100 * faktor_jedinice)
                    pointProjekcija26 = pointProjekcija24

                    draw.Geometry.WorldLine(point13, point14)
                    draw.Geometry.WorldLine(point14, point15)
                    draw.Geometry.WorldLine(point15, pointProjekcija26)
                    draw.Geometry.WorldLine(pointProjekcija26, point13)

                    ' The outer rectangle is turned by the same kut_kanal and grows by 0.1 *
                    ' faktor_jedinice on each side, like the unturned ones.
                    pointProjekcija27 = PolarPoint(stara_v_tocka_kanala, 1.57079633 + kut_kanal, CDec(podatak12_kanal) / 100 * faktor_jedinice / 2 + 0.1 * faktor_jedinice)
                    point16 = pointProjekcija27
                    pointProjekcija23 = PolarPoint(point16, 3.14159265 + kut_kanal, CDec(podatak11_kanal) / 100 * faktor_jedinice / 2 + 0.1 * faktor_jedinice)
                    pointProjekcija28 = pointProjekcija23
                    pointProjekcija29 = PolarPoint(pointProjekcija28, 0 + kut_kanal, CDec(podatak11_kanal) / 100 * faktor_jedinice + 0.2 * faktor_jedinice)
                    pointProjekcija30 = pointProjekcija29
                    pointProjekcija31 = PolarPoint(pointProjekcija30, 4.71238898 + kut_kanal, CDec(podatak12_kanal) / 100 * faktor_jedinice + 0.2 * faktor_jedinice)
                    point17 = pointProjekcija31
                    pointProjekcija32 = PolarPoint(point17, 3.14159265 + kut_kanal, CDec(podatak11_kanal) / 100 * faktor_jedinice + 0.2 * faktor_jedinice)
                    point18 = pointProjekcija32


                    draw.Geometry.WorldLine(pointProjekcija28, pointProjekcija30)
                    draw.Geometry.WorldLine(pointProjekcija30, point17)
                    draw.Geometry.WorldLine(point17, point18)
                    draw.Geometry.WorldLine(point18, pointProjekcija28)

                End If
            End If
        End If

        ' Returning True means no further viewport-specific drawing is requested for this frame.
        Return True
    End Function

End Class
