' Provides a drag preview for moving a level marker, and computes the height and slope readings
' that the point monitor shows in its tooltip. StartJig hands the jig to the editor's Drag.
' Sampler passes the cursor to tocka_jiga, which fills vrati_tocku_micanje_kota. WorldDraw then
' draws the marker type selected by podatak_micanje_kota, along with guide lines to stored points.
' WorldDraw also writes VRATI_VISINU_MICANJE_KOTA and vrati_pad_micanje_kota, which
' micanje_kota_monitor reads on its next call, so the figures it shows depend on the most recent
' redraw.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.GraphicsInterface

Public Class micanje_kota_draw_jig
    Inherits DrawJig



    Private BasePt As Point3d

    Private myPR As PromptPointResult


    ''' <summary>
    ''' Runs a single drag and records the outcome in identifikator_micanje_kota. It sets 1 when the
    ''' user picks a point and 0 on cancel or any other status. The loop body runs at most once,
    ''' because an OK status returns at once.
    ''' </summary>
    Public Function StartJig() As PromptPointResult


        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acEd As Editor = acDoc.Editor

        myPR = acEd.Drag(Me)
        Dim jigStatus As PromptStatus

        Do While (myPR.Status = PromptStatus.OK)

            jigStatus = myPR.Status


            If jigStatus = PromptStatus.OK Then
                identifikator_micanje_kota = 1
                Return myPR
            End If

        Loop
        identifikator_micanje_kota = 0
        Return myPR
    End Function

    Protected Overrides Function Sampler(prompts As JigPrompts) As SamplerStatus
        ' The Sampler result decides whether WorldDraw runs again. The sampled point lands in
        ' vrati_tocku_micanje_kota, which every branch of WorldDraw reads.
        Return tocka_jiga(prompts, "Nova pozicija kote :", BasePt, vrati_tocku_micanje_kota)
    End Function

    Protected Overrides Function WorldDraw(ByVal draw As Teigha.GraphicsInterface.WorldDraw) As Boolean

        ' Each marker code draws its own shape. A code other than KN, KD, KT or KU draws nothing
        ' and leaves the height and slope untouched.
        If podatak_micanje_kota = "KN" Then

            Dim T1 As New Point3d(pozicija_micanje_kota.X, BasePt.Y, 0)
            draw.Geometry.Circle(T1, 0.04, Vector3d.ZAxis)

            ' The angles are π and 3π/2 in radians. Under the usual polar convention, T2 and T3
            ' sit 0.1 left and right of T1, and T4 and T5 sit 0.25 below them. For example, T1 =
            ' (10, 5) gives T2 = (9.9, 5), T3 = (10.1, 5), T4 = (10.1, 4.75) and T5 = (9.9, 4.75).
            Dim T2 As Point3d = PolarPoint(T1, 3.14159265, 0.1)

            Dim T3 As Point3d = PolarPoint(T2, 0.0, 0.2)

            Dim T4 As Point3d = PolarPoint(T3, 4.71238898, 0.25)

            Dim T5 As Point3d = PolarPoint(T4, 3.14159265, 0.2)

            ' A zero value counts as "not set". When set, a vertical line runs from the marker's
            ' right edge to that Y.
            If Not VARIJABLA_dls = 0 Then
                Dim T6 As New Point3d(T3.X, VARIJABLA_dls, 0)
                draw.Geometry.WorldLine(T3, T6)
            End If

            If Not VARIJABLA_lls = 0 Then

                Dim T7 As New Point3d(T2.X, VARIJABLA_lls, 0)
                draw.Geometry.WorldLine(T2, T7)
            End If

            If Not VARIJABLA_dlc_X = 0 Then

                Dim T8 As New Point3d(VARIJABLA_dlc_X, VARIJABLA_dlc_Y, 0)
                draw.Geometry.WorldLine(T1, T8)
                ' T11 keeps the same vertical gap above the marker that the glc point has above
                ' the dlc point. This keeps the second guide line parallel to the stored pair.
                Dim T11 As New Point3d(pozicija_micanje_kota.X, BasePt.Y + (VARIJABLA_glc_Y - VARIJABLA_dlc_Y), 0)
                Dim T9 As New Point3d(VARIJABLA_glc_X, VARIJABLA_glc_Y, 0)
                draw.Geometry.WorldLine(T11, T9)


                ' The slope is the vertical rise over the scaled horizontal run, in percent. For
                ' example, cursor (20, 10.5), dlc (10, 10) and scale 1 give x1 = 10 and a slope of
                ' 5. A run of zero gives an infinite or NaN double rather than an exception.
                Dim x1 As Double = Math.Abs((vrati_tocku_micanje_kota.X - VARIJABLA_dlc_X) * SKALA_MICANJE)
                Dim pad_micanja_kota As String = Math.Round(100 * ((vrati_tocku_micanje_kota.Y - VARIJABLA_dlc_Y) / x1), round_posto)
                vrati_pad_micanje_kota = pad_micanja_kota
                ' When FLIP_UZDUZNI_PUBLIC is "1", the slope's sign is reversed.
                If FLIP_UZDUZNI_PUBLIC = "1" Then
                    vrati_pad_micanje_kota = vrati_pad_micanje_kota * -1
                End If

            End If

            ' The height is the cursor's vertical offset from the reference point, added to that
            ' point's level. For example, a reference at Y 100 with level 250 and a cursor at Y
            ' 102.5 give 252.5.
            VRATI_VISINU_MICANJE_KOTA = vrati_tocku_micanje_kota.Y - tocka_pointera_GLOBAL.Y + VISINA_KOTE_P_GLOBAL


        End If

        If podatak_micanje_kota = "KD" Then
            'ovaj dio zahtijeva cijelo vrijeme promjenu položaja!
            Dim T1 As New Point3d(pozicija_micanje_kota.X, BasePt.Y, 0)
            ' This uses the same construction as KN, and the four lines close a 0.2 by 0.25 box
            ' hanging below T1.
            Dim T2 As Point3d = PolarPoint(T1, 3.14159265, 0.1)

            Dim T3 As Point3d = PolarPoint(T2, 0.0, 0.2)

            Dim T4 As Point3d = PolarPoint(T3, 4.71238898, 0.25)

            Dim T5 As Point3d = PolarPoint(T4, 3.14159265, 0.2)

            draw.Geometry.WorldLine(T2, T3)
            draw.Geometry.WorldLine(T3, T4)
            draw.Geometry.WorldLine(T4, T5)
            draw.Geometry.WorldLine(T5, T2)


            VRATI_VISINU_MICANJE_KOTA = vrati_tocku_micanje_kota.Y - tocka_pointera_GLOBAL.Y + VISINA_KOTE_P_GLOBAL


        End If
        If podatak_micanje_kota = "KT" Then

            Dim T1 As New Point3d(pozicija_micanje_kota.X, BasePt.Y, 0)

            Dim T2 As Point3d = PolarPoint(T1, 3.14159265, 0.1)

            Dim T3 As Point3d = PolarPoint(T2, 0.0, 0.2)

            ' The KT box is only 0.15 deep, against 0.25 for KD.
            Dim T4 As Point3d = PolarPoint(T3, 4.71238898, 0.15)

            Dim T5 As Point3d = PolarPoint(T4, 3.14159265, 0.2)


            draw.Geometry.WorldLine(T2, T3)
            draw.Geometry.WorldLine(T3, T4)
            draw.Geometry.WorldLine(T4, T5)
            draw.Geometry.WorldLine(T5, T2)

            If Not VARIJABLA_t1_X = 0 Then

                Dim T11 As New Point3d(VARIJABLA_t1_X, VARIJABLA_t1_Y, 0)
                draw.Geometry.WorldLine(T1, T11)

            End If


            If Not VARIJABLA_t2_X = 0 Then

                Dim T11 As New Point3d(VARIJABLA_t2_X, VARIJABLA_t2_Y, 0)
                draw.Geometry.WorldLine(T1, T11)

            End If


            If Not VARIJABLA_dls = 0 Then
                Dim T6 As New Point3d(T3.X, VARIJABLA_dls, 0)
                draw.Geometry.WorldLine(T3, T6)
            End If

            If Not VARIJABLA_lls = 0 Then

                Dim T7 As New Point3d(T2.X, VARIJABLA_lls, 0)
                draw.Geometry.WorldLine(T2, T7)
            End If

            VRATI_VISINU_MICANJE_KOTA = vrati_tocku_micanje_kota.Y - tocka_pointera_GLOBAL.Y + VISINA_KOTE_P_GLOBAL

        End If
        If podatak_micanje_kota = "KU" Then

            Dim T1 As New Point3d(pozicija_micanje_kota.X, BasePt.Y, 0)
            draw.Geometry.Circle(T1, 0.06, Vector3d.ZAxis)

            If Not VARIJABLA_dlc_X = 0 Then

                Dim T8 As New Point3d(VARIJABLA_dlc_X, VARIJABLA_dlc_Y, 0)
                draw.Geometry.WorldLine(T1, T8)
                Dim T11 As New Point3d(pozicija_micanje_kota.X, BasePt.Y + (VARIJABLA_glc_Y - VARIJABLA_dlc_Y), 0)
                Dim T9 As New Point3d(VARIJABLA_glc_X, VARIJABLA_glc_Y, 0)
                draw.Geometry.WorldLine(T11, T9)

                Dim x1 As Double = Math.Abs((vrati_tocku_micanje_kota.X - VARIJABLA_dlc_X) * SKALA_MICANJE)
                ' The rise is taken as dlc minus cursor, the reverse of KN, so the same geometry
                ' yields the opposite sign.
                Dim pad_micanja_kota As String = Math.Round(100 * ((VARIJABLA_dlc_Y - vrati_tocku_micanje_kota.Y) / x1), round_posto)
                vrati_pad_micanje_kota = pad_micanja_kota
                If FLIP_UZDUZNI_PUBLIC = "1" Then
                    vrati_pad_micanje_kota = vrati_pad_micanje_kota * -1
                End If
            End If

            VRATI_VISINU_MICANJE_KOTA = vrati_tocku_micanje_kota.Y - tocka_pointera_GLOBAL.Y + VISINA_KOTE_P_GLOBAL
        End If

        ' Returning True signals that the drawing is complete, so no per-viewport drawing is
        ' requested.
        Return True

    End Function

End Class
