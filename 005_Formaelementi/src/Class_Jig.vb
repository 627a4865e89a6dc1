' Drags a block reference with the cursor during insertion in BricsCAD, shifting the point the
' block is placed at by a fixed offset chosen from the shared command name NAREDBA and the shared
' connection label strTocka. The EntityJig framework calls Sampler for each cursor sample and
' calls Update only when Sampler returns OK. Sampler stores its result in lastmousePosition, and
' Update copies that value onto the block. Sampler also writes the shared identifikator: 0 when
' the prompt is cancelled and 1 on each accepted new position. Offset directions add the shared
' ROTACIJA_OBJEKTA to an angle named KUT0, KUT90, KUT180 or KUT270.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.Runtime


''' <summary>
''' EntityJig subclass whose jigged entity is expected to be a BlockReference, because both
''' properties read it through that type.
''' </summary>
Public Class Class_jig
    Inherits EntityJig

    ''' <summary>
    ''' Position computed by the last Sampler call that returned OK; Update applies it. It starts at
    ''' the origin, but Update only runs after an OK sample has overwritten it.
    ''' </summary>
    Private lastmousePosition As Point3d = New Point3d

    ''' <summary>
    ''' The entity passed here becomes Me.Entity, and Sampler and Update read and move it. It must
    ''' be a BlockReference for the properties to work.
    ''' </summary>
    Public Sub New(ent As Entity)
        MyBase.New(ent)
    End Sub

    Public Property jiggedBlockReference() As BlockReference
        Get
            ' Implicit conversion from Entity to BlockReference, which throws if the jigged entity
            ' is of another type. The Set block below stores nothing, so assignments to this
            ' property have no effect.
            Return Me.Entity
        End Get
        Set
        End Set
    End Property

    Public Property currentPosition() As Point3d
        Get
            ' Read live from the block, so after each Update it equals the last accepted
            ' lastmousePosition. Like jiggedBlockReference, the setter ignores assigned values.
            Return Me.jiggedBlockReference.Position
        End Get
        Set
        End Set
    End Property


    ''' <summary>
    ''' Reads one cursor point, turns it into a target position for the block, and reports whether
    ''' the block needs moving. At most one of the NAREDBA blocks below runs, because each compares
    ''' NAREDBA with different literals. When none matches, or strTocka is not a label that block
    ''' handles, the raw picked point is used unchanged, including its Z.
    ''' </summary>
    Protected Overrides Function Sampler(prompts As JigPrompts) As SamplerStatus

        Dim opts As New JigPromptPointOptions("Tocka ubacaja :")
        ' Lets typed 3D coordinates be accepted as input, as well as picked points.
        opts.UserInputControls = UserInputControls.Accept3dCoordinates

        Dim ppr As PromptPointResult = prompts.AcquirePoint(opts)
        ' Any status other than OK, such as a cancel or an escape, ends the jig. No position is
        ' stored.
        If ppr.Status <> PromptStatus.OK Then
            ' Marks the placement as abandoned in the shared flag, which only the OK path sets
            ' back to 1.
            identifikator = 0
            Return SamplerStatus.Cancel
        End If


        Dim strPointSave As New Point3d
        strPointSave = ppr.Value
        ' Copy of the picked point flattened to Z = 0. Every offset point below is measured from
        ' it, so a shifted position always lies at Z = 0.
        Dim MTocka As Point3d = New Point3d(strPointSave.X, strPointSave.Y, 0)

        ' Each block uses the same pattern: for label "M" the position moves from MTocka toward
        ' KUT0 + ROTACIJA_OBJEKTA, and for label "G" it moves the opposite way, toward KUT180 +
        ' ROTACIJA_OBJEKTA. The distance depends on the element. Example: cursor at (10, 5, 2) and
        ' strTocka "M" gives PolarPoint((10, 5, 0), KUT0 + ROTACIJA_OBJEKTA, 0.34) for every name
        ' in this list.
        If NAREDBA = "EV_ZASUN" Or NAREDBA = "EVO_ZASUN" Or NAREDBA = "OKRUGLI_ZASUN" Or NAREDBA = "OVALNI_ZASUN" Or NAREDBA = "PLOSNATI_ZASUN" Or NAREDBA = "LEPTIRASTI_ZATVARAC" Or NAREDBA = "NEPOVRATNI_VENTIL" Or NAREDBA = "POVRATNI_VENTIL" Or NAREDBA = "NADZEMNI_HIDRANT" Or NAREDBA = "PODZEMNI_HIDRANT" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            ' The labels swap with the point names: label "M" takes point G and label "G" takes
            ' point M. Editing this mapping changes which side of the element lands on the cursor.
            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M
        End If


        ' Same two-sided shift as the valve group above, at the shorter distance 0.22.
        If NAREDBA = "ELEKTROSPOJNICA" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.21999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.21999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "PE_LUK_45" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            ' Here the "G" label offset turns by an extra KUT45 away from the straight opposite
            ' direction, so the two sides are not collinear. PE_LUK_90 below uses KUT90 in the
            ' same place.
            Dim M As Point3d = PolarPoint(MTocka, KUT45 + KUT180 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "PE_LUK_90" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT90 + KUT180 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "PE_REDUKCIJA" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        ' Three-sided element: labels "M" and "G" shift as usual, and label "B" shifts toward
        ' KUT270 + ROTACIJA_OBJEKTA by the same 0.3.
        If NAREDBA = "PE_T_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.3)
            Dim B As Point3d = PolarPoint(MTocka, KUT270 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M
            If strTocka = "B" Then strPointSave = B

        End If


        If NAREDBA = "PE_TULJAK" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "PE_TULJAK_S_PRIRUBNICOM" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        ' Smallest offset in this method: a label "M" or "G" moves the block only 0.04 from the
        ' cursor.
        If NAREDBA = "PRIRUBNICA" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.04)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.04)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "ALK1" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "F_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "FF_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        ' Angled variants FFK_11, FFK_22, FFK_30 and FFK_45 differ only in the extra angle (KUT11,
        ' KUT22, KUT30 or KUT45) added to the "G" label direction. The distance 0.34 is the same
        ' for all of them.
        If NAREDBA = "FFK_11_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + KUT11 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "FFK_22_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + KUT22 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "FFK_30_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + KUT30 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "FFK_45_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + KUT45 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "FFR_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        ' Unlike the T pieces, here label "G" moves toward KUT270 and label "B" toward KUT90,
        ' while label "M" still moves toward KUT0.
        If NAREDBA = "N_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT270 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim B As Point3d = PolarPoint(MTocka, KUT90 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M
            If strTocka = "B" Then strPointSave = B

        End If


        ' Two labels only, and the "G" label direction is KUT270 instead of KUT180.
        If NAREDBA = "Q_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT270 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "T_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim B As Point3d = PolarPoint(MTocka, KUT270 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M
            If strTocka = "B" Then strPointSave = B

        End If


        ' Only element with a fourth label, "O", which moves toward KUT90. "B" moves toward
        ' KUT270, so all four directions are used.
        If NAREDBA = "TT_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim B As Point3d = PolarPoint(MTocka, KUT270 + ROTACIJA_OBJEKTA, 0.33999999999999997)
            Dim O As Point3d = PolarPoint(MTocka, KUT90 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M
            If strTocka = "B" Then strPointSave = B
            If strTocka = "O" Then strPointSave = O

        End If


        ' Same layout as ALK1, but with a distance of 0.3559 instead of 0.34.
        If NAREDBA = "ALK2" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3559)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.3559)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        ' Largest offset here: 0.5 in either direction.
        If NAREDBA = "CIJEV" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.5)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.5)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        ' The two sides use different distances: label "M" moves 0.3, and label "G" moves 0.34.
        If NAREDBA = "E_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        ' Labels "M" and "G" move 0.3, but label "B" moves 0.34. MMB_KOMAD below is the same with
        ' 0.3 for label "B".
        If NAREDBA = "MMA_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.3)
            Dim B As Point3d = PolarPoint(MTocka, KUT270 + ROTACIJA_OBJEKTA, 0.33999999999999997)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M
            If strTocka = "B" Then strPointSave = B

        End If


        If NAREDBA = "MMB_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.3)
            Dim B As Point3d = PolarPoint(MTocka, KUT270 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M
            If strTocka = "B" Then strPointSave = B

        End If


        ' MMK_11 to MMK_45 mirror the FFK angled series at a distance of 0.3.
        If NAREDBA = "MMK_11_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + KUT11 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "MMK_22_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + KUT22 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "MMK_30_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + KUT30 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If

        If NAREDBA = "MMK_45_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + KUT45 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "MMQ_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT270 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "MMR_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        If NAREDBA = "U_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.3)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.3)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        ' Asymmetric short offsets: label "M" moves 0.075 and label "G" moves 0.115.
        If NAREDBA = "UEM_KOMAD" Then
            Dim G As Point3d = PolarPoint(MTocka, KUT0 + ROTACIJA_OBJEKTA, 0.075)
            Dim M As Point3d = PolarPoint(MTocka, KUT180 + ROTACIJA_OBJEKTA, 0.11499999999999999)

            If strTocka = "M" Then strPointSave = G
            If strTocka = "G" Then strPointSave = M

        End If


        ' The block's current position, which holds the result of the last accepted sample.
        Dim newPoint As Point3d = currentPosition
        ' Equality within 0.0001 counts as no movement, so tiny cursor jitter does not cause a
        ' redraw.
        Dim tol As Tolerance = New Tolerance(0.0001, 0.0001)
        If strPointSave.IsEqualTo(newPoint, tol) Then
            ' Returning NoChange skips Update and leaves identifikator as it was. If the first
            ' sample already matches the block's position, identifikator keeps its earlier value.
            Return SamplerStatus.NoChange

        End If

        ' Stored for Update, which the framework calls after this method returns OK.
        Me.lastmousePosition = strPointSave
        ' Records that a valid new position has been sampled.
        identifikator = 1
        Return SamplerStatus.OK


    End Function

    ''' <summary>
    ''' Moves the block to the position from the last OK sample. Returning True tells the framework
    ''' the entity changed and should be redrawn.
    ''' </summary>
    Protected Overrides Function Update() As Boolean
        Me.jiggedBlockReference.Position = lastmousePosition
        Return True
    End Function

End Class
