' Builds a block definition holding a vertical line, a circle, a name text, a stationing text and
' a hidden fixed stationing text, and inserts one reference to it into model space at tocka_t.
' Each entity is tagged with XData under its own registered application name. A block is built
' only once for each combination of oib_t and ess_sit_t. If that block name already exists, the
' transaction ends without a commit and no reference is inserted. All sizes scale by faktor1, and
' nothing runs unless the module-level ident_stac_2 is 0.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports System.Math
Partial Friend Module crtanje_uzduznog_module

    ''' <summary>
    ''' stac_ro_t must be a numeric string that CDbl accepts under the current culture, or the
    ''' conversion throws before the commit. ess_sit_t also goes into the block name and into XData
    ''' slot 9 of the reference, so it has to be a legal symbol-name fragment.
    ''' </summary>
    Public Sub crtaj_tekst_roa(ByVal oib_t As String, ByVal ime_ro_t As String, _
                               ByVal stac_ro_t As String, ByVal lejer_t As String, _
                               ByVal ess_sit_t As String, ByVal tocka_t As Point3d)
        ' This is a local that starts at 0 on every call, so after the += below it simply equals
        ' stac_m.
        Dim oVerticalOffset As Double
        Dim faktor1 As Integer
        ' The value "m" selects a scale of 1 and anything else selects 100, so a 2.5 unit line
        ' becomes 250. The comparison is case-sensitive, so "M" takes the ×100 path.
        If ess_sit_t = "m" Then
            faktor1 = 1
        Else
            faktor1 = 100
        End If

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        ' When ident_stac_2 is not 0 the whole method does nothing, including the two layer calls.
        If ident_stac_2 = 0 Then
            ' The layer-name calls run before the transaction opens, so the layer named lejer_t &
            ' "_T_RO" is handled before any entity is assigned to it.
            kreiraj_lejer(lejer_t & "_T_RO")

            provjera_SP_lejera(lejer_t & "_T_RO")

            Dim tacka As New Point3d(0, 0, 0)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                ' The block name is the only thing checked for existence. A second call with the
                ' same oib_t and ess_sit_t leaves the old definition untouched and inserts
                ' nothing.
                If bt.Has("ESSOroT_" & oib_t & ess_sit_t) = False Then
                    bt.UpgradeOpen()
                    Dim btr As New BlockTableRecord()
                    btr.Name = "ESSOroT_" & oib_t & ess_sit_t
                    bt.Add(btr)
                    tr.AddNewlyCreatedDBObject(btr, True)

                    'crtanje linije
                    Dim tacka1 As New Point3d(0, 0, 0)
                    ' An angle of 1.57079633 rad points along +Y. The line therefore runs from the
                    ' block origin straight up, 2.5 units in "m" mode or 250 otherwise.
                    Dim tacka2 As Point3d = PolarPoint(tacka1, 1.57079633, 2.5 * faktor1)
                    Dim line1 As New Line(tacka1, tacka2)
                    line1.SetDatabaseDefaults(db)
                    line1.Visible = True
                    line1.Layer = lejer_t & "_T_RO"
                    btr.AppendEntity(line1)
                    tr.AddNewlyCreatedDBObject(line1, True)

                    ' Every XData application name must be in the RegAppTable before an entity's
                    ' XData uses it, so each tag is registered on first use just before it is
                    ' attached.
                    Dim rat As RegAppTable = DirectCast(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    If rat.Has("LINIJA") = False Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord()
                        ratr.Name = "LINIJA"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    ' This two-slot array is reused for every child entity. Each entity gets a
                    ' fresh ResultBuffer built from it after slot 0 is overwritten with that
                    ' entity's application name.
                    Dim kdati(1) As TypedValue
                    kdati.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "LINIJA"), 0)
                    kdati.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 1)
                    Dim rb As New ResultBuffer(kdati)
                    line1.XData = rb
                    'kraj crtanja linije

                    'crtanje kruga
                    Dim tacka3 As Point3d = PolarPoint(tacka2, 1.57079633, 0.65 * faktor1)
                    Dim cirkl As New Circle
                    cirkl.SetDatabaseDefaults(db)
                    ' The circle centre sits 0.65·faktor1 above the line's top and its radius is
                    ' the same, so the circle touches the line end. In "m" mode the circle spans y
                    ' 2.5 to 3.8 around a centre at 3.15.
                    cirkl.Center = tacka3
                    cirkl.Layer = lejer_t & "_T_RO"
                    cirkl.Radius = 0.65 * faktor1
                    ' The flag ESS_I_OKNA selects the layout. When it is 0, the circle is shown
                    ' and the name is centred inside it. Otherwise the circle is hidden and the
                    ' name is right-aligned beside the line, as set below.
                    If ESS_I_OKNA = 0 Then
                        cirkl.Visible = True
                    Else
                        cirkl.Visible = False
                    End If

                    btr.AppendEntity(cirkl)
                    tr.AddNewlyCreatedDBObject(cirkl, True)

                    If rat.Has("KRUG") = False Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord()
                        ratr.Name = "KRUG"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If
                    kdati.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "KRUG"), 0)
                    kdati.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 1)
                    rb = New ResultBuffer(kdati)
                    cirkl.XData = rb
                    'kraj cirkla

                    'crtanje objekata txt com i txt stac
                    Dim tekst1 As New DBText
                    tekst1.SetDatabaseDefaults(db)
                    tekst1.HorizontalMode = TextHorizontalMode.TextCenter
                    tekst1.VerticalMode = TextVerticalMode.TextVerticalMid
                    tekst1.AlignmentPoint = tacka3
                    If ESS_I_OKNA = 0 Then
                        tekst1.HorizontalMode = TextHorizontalMode.TextCenter
                        tekst1.VerticalMode = TextVerticalMode.TextVerticalMid
                        tekst1.AlignmentPoint = tacka3
                    Else
                        tekst1.HorizontalMode = TextHorizontalMode.TextRight
                        tekst1.VerticalMode = TextVerticalMode.TextVerticalMid
                        ' This point is multiplied by faktor1 like every other size.
                        tekst1.AlignmentPoint = New Point3d(-0.3 * faktor1, 2.3 * faktor1, 0)
                    End If
                    ' A rotation of 1.57079633 rad makes all three texts read vertically, parallel
                    ' to the line.
                    tekst1.Rotation = 1.57079633
                    tekst1.Height = 0.25 * faktor1
                    tekst1.WidthFactor = 0.8
                    tekst1.TextString = ime_ro_t
                    ' Unlike the other entities, the name text goes on lejer_t itself rather than
                    ' on the "_T_RO" layer.
                    tekst1.Layer = lejer_t
                    btr.AppendEntity(tekst1)
                    tr.AddNewlyCreatedDBObject(tekst1, True)
                    If rat.Has("IME") = False Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord()
                        ratr.Name = "IME"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If
                    kdati.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "IME"), 0)
                    kdati.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 1)
                    rb = New ResultBuffer(kdati)
                    tekst1.XData = rb


                    ' tacka4 is 2.3·faktor1 up the line. tacka5 is 0.3·faktor1 along +X from
                    ' there, and it is the right-alignment point of the stationing text.
                    Dim tacka4 As Point3d = PolarPoint(tacka1, 1.57079633, 2.3 * faktor1)
                    Dim tacka5 As Point3d = PolarPoint(tacka4, 0, 0.3 * faktor1)
                    ' The station is rounded to two decimals in drawing units, then divided by
                    ' faktor1 and rounded again. For example, "123456.7" in ×100 mode gives
                    ' 123456.7, then 1234.567, then 1234.57. The same value in "m" mode is 1234.57
                    ' directly.
                    Dim stac_orig As Double = System.Math.Round(CDbl(stac_ro_t), 2)
                    Dim stac_m As Double = System.Math.Round((stac_orig * 1 / faktor1), 2)
                    oVerticalOffset += stac_m
                    Dim stacJed1000 As String = "0"
                    Dim stacStotine As String = "0"
                    ' The text is built as thousands + "+" + remainder. For 1234.57, 1234 \ 1000 =
                    ' 1 and 1234.57 Mod 1000 = 234.57, which formats as "234.57", giving
                    ' "1+234.57". For 56.4 the result is "0+056.40". The format pads to three
                    ' integer digits, and its decimal separator follows the current culture.
                    If CLng(Math.Truncate(oVerticalOffset)) \ 1000 = 0 Then
                        stacJed1000 = "0"
                        stacStotine = CStr(Round(oVerticalOffset Mod 1000, 2))
                        stacStotine = Format((oVerticalOffset Mod 1000), "000.00")
                    Else
                        stacJed1000 = CStr(CLng(Math.Truncate(oVerticalOffset)) \ 1000)
                        stacStotine = CStr(Round(oVerticalOffset Mod 1000, 2))
                        stacStotine = Format((oVerticalOffset Mod 1000), "000.00")
                    End If

                    Dim tekst2 As New DBText
                    tekst2.SetDatabaseDefaults(db)
                    tekst2.HorizontalMode = TextHorizontalMode.TextRight
                    tekst2.VerticalMode = TextVerticalMode.TextVerticalMid
                    tekst2.AlignmentPoint = tacka5
                    tekst2.Rotation = 1.57079633
                    tekst2.Height = 0.25 * faktor1
                    tekst2.WidthFactor = 0.8
                    ' This is the only text whose content depends on stac_ro_t. It is tagged STAC
                    ' so it can be found later by its XData application name.
                    tekst2.TextString = stacJed1000 & "+" & stacStotine
                    tekst2.Layer = lejer_t & "_T_RO"
                    btr.AppendEntity(tekst2)
                    tr.AddNewlyCreatedDBObject(tekst2, True)
                    If rat.Has("STAC") = False Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord()
                        ratr.Name = "STAC"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If
                    kdati.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "STAC"), 0)
                    kdati.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 1)
                    rb = New ResultBuffer(kdati)
                    tekst2.XData = rb

                    ' An angle of 3.141111111 rad points almost along −X, so this hidden text sits
                    ' 0.3·faktor1 to the left of tacka4. That mirrors tekst2 on the other side of
                    ' the line.
                    Dim tacka6 As Point3d = PolarPoint(tacka4, 3.141111111, 0.3 * faktor1)
                    Dim tekst3 As New DBText
                    tekst3.SetDatabaseDefaults(db)
                    tekst3.HorizontalMode = TextHorizontalMode.TextRight
                    tekst3.VerticalMode = TextVerticalMode.TextVerticalMid
                    tekst3.AlignmentPoint = tacka6
                    tekst3.Rotation = 1.57079633
                    tekst3.Height = 0.25 * faktor1
                    tekst3.WidthFactor = 0.8
                    ' This fixed string never changes with input. The entity is invisible and is
                    ' told apart by its STAC0 tag.
                    tekst3.TextString = "0+000,00"
                    tekst3.Layer = lejer_t & "_T_RO"
                    tekst3.Visible = False
                    btr.AppendEntity(tekst3)
                    tr.AddNewlyCreatedDBObject(tekst3, True)
                    If rat.Has("STAC0") = False Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord()
                        ratr.Name = "STAC0"
                        rat.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If
                    kdati.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "STAC0"), 0)
                    kdati.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 1)
                    rb = New ResultBuffer(kdati)
                    tekst3.XData = rb

                    Dim idbtr As ObjectId = bt(btr.Name)
                    ' The reference is created at v_tocka_kanala, but Position is overwritten with
                    ' tocka_t below, so that starting point does not survive.
                    Dim bref As New BlockReference(v_tocka_kanala, idbtr)
                    ' The reference is appended to model space here. It is only registered with
                    ' the transaction after its XData, layer, position and scale are all set.
                    Dim ms As BlockTableRecord = DirectCast(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                    ms.AppendEntity(bref)

                    Dim kdati1(30) As TypedValue
                    ' Unlike the child tags, "ESScad" is not registered in this method, so the
                    ' drawing must already have that application name or this XData assignment
                    ' fails. Slot 1 holds oib_t, slot 2 holds "TEKST RO" and slot 9 holds
                    ' ess_sit_t. Every other slot of the 31 holds "#", and the slot positions are
                    ' fixed.
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_t), 1)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "TEKST RO"), 2)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 3)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 4)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 5)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 6)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 7)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 8)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ess_sit_t), 9)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 10)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 11)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 12)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 13)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 14)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 15)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 16)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 17)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 18)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 19)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 20)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 21)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 22)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 23)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 24)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 25)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 26)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 27)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 28)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 29)
                    kdati1.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), 30)
                    Dim rb1 As New ResultBuffer(kdati1)
                    bref.XData = rb1

                    ' oib_t is used both as an application name and as the string stored under it.
                    ' That tags the reference with its identifier a second time, separately from
                    ' the ESScad record.
                    Dim registarskiUloz As String = oib_t
                    Dim rat1 As RegAppTable = DirectCast(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    If rat1.Has(registarskiUloz) = False Then
                        rat1.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord()
                        ratr.Name = registarskiUloz
                        rat1.Add(ratr)
                        tr.AddNewlyCreatedDBObject(ratr, True)
                    End If
                    Dim kdati2(1) As TypedValue
                    kdati2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, registarskiUloz), 0)
                    kdati2.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, registarskiUloz), 1)
                    Dim rb2 As New ResultBuffer(kdati2)
                    ' Assigning XData under a different application name adds an entry alongside
                    ' the ElneVo data; it does not remove it.
                    bref.XData = rb2

                    '---Postavljanje bloka
                    bref.Rotation = 0
                    ' Rotation is reset to 0 and the position set before scaling. Because the
                    ' scale is taken about bref.Position, the insertion point stays at tocka_t and
                    ' only the size changes by ESS_V_RO1_TEKSTA.
                    bref.Position = tocka_t
                    bref.TransformBy(Matrix3d.Scaling(ESS_V_RO1_TEKSTA, bref.Position))
                    bref.Layer = lejer_t & "_T_RO"
                    ' The reference is registered with the transaction last. Commit then makes the
                    ' new block definition, the registered application names and the reference
                    ' permanent together.
                    tr.AddNewlyCreatedDBObject(bref, True)

                    tr.Commit()
                    tr.Dispose()
                Else
                    ' When the block already existed nothing has been modified, so disposing
                    ' without Commit just discards the read-only transaction.
                    tr.Dispose()
                End If
            End Using

        End If
    End Sub


End Module
