Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Internal
Imports Bricscad.LayerManager
Imports Bricscad.PlottingLayout
Imports Bricscad.Windows
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Teigha.Runtime
Imports Bricscad.Runtime
Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' Draws the profile of channel c_uzduznog_br_kanala on layer lejer. It returns False when no
    ''' block reference carries ElneVo, or when a selected entity lacks its xdata. Otherwise it
    ''' returns True, even when no circle holds this channel's list. All entities are created in one
    ''' transaction that is committed at the end. skala divides stations for the horizontal axis.
    ''' int_kote is the elevation placed at the grid top. d_iskopa is added below the invert in the
    ''' depth labels and in the DEBS line.
    ''' </summary>
    Function farbaj_uzduzni(ByVal lejer As String, ByVal skala As String, ByVal d_iskopa As Double, ByVal int_kote As Integer, ByVal pravi_broj_stupaca As Integer)
        ' Holds the drawing-wide selection of block references tagged with the ESScad application.
        ' Only its Count is read, to size the per-position and per-column arrays below. The
        ' entities in it are never opened here, so its content has no other effect on the profile.
        Dim objectID_blue_selection_set As Bricscad.EditorInput.SelectionSet
        Dim putanja As String = "0"

        ' podatak_1 to podatak_30 receive fields 1 to 30 of the ESScad xdata of the entity being
        ' matched. All candidate entities share these variables. Each one resets all thirty to "0"
        ' before its own xdata is copied in, so a value can never leak from one entity into the
        ' next.
        Dim podatak_1 As String = "0"
        Dim podatak_2 As String = "0"
        Dim podatak_3 As String = "0"
        Dim podatak_4 As String = "0"
        Dim podatak_5 As String = "0"
        Dim podatak_6 As String = "0"
        Dim podatak_7 As String = "0"
        Dim podatak_8 As String = "0"
        Dim podatak_9 As String = "0"
        Dim podatak_10 As String
        Dim podatak_11 As String
        Dim podatak_12 As String
        Dim podatak_13 As String
        Dim podatak_14 As String
        Dim podatak_15 As String
        Dim podatak_16 As String
        Dim podatak_17 As String
        Dim podatak_18 As String
        Dim podatak_19 As String
        Dim podatak_20 As String
        Dim podatak_21 As String
        Dim podatak_22 As String
        Dim podatak_23 As String
        Dim podatak_24 As String
        Dim podatak_25 As String
        Dim podatak_26 As String
        Dim podatak_27 As String
        Dim podatak_28 As String
        Dim podatak_29 As String
        Dim podatak_30 As String

        ' These are starting values only. Each candidate entity resets all thirty again before its
        ' fields are read, so these assignments only matter for code that runs before the first
        ' entity.
        podatak_10 = "0"
        podatak_11 = "0"
        podatak_12 = "0"
        podatak_13 = "0"
        podatak_14 = "0"
        podatak_15 = "0"
        podatak_16 = "0"
        podatak_17 = "0"
        podatak_18 = "0"
        podatak_19 = "0"
        podatak_20 = "0"
        podatak_21 = "0"
        podatak_22 = "0"
        podatak_23 = "0"
        podatak_24 = "0"
        podatak_25 = "0"
        podatak_26 = "0"
        podatak_27 = "0"
        podatak_28 = "0"
        podatak_29 = "0"
        podatak_30 = "0"

        ' LISTA_OBJECT_ID is module-level state that other routines also use. It is cleared first
        ' because one Null slot per list entry is appended afterwards and then filled by list
        ' position. Without the clear, leftovers from an earlier call would sit in front, and
        ' Item(j) would no longer match position j of the channel list.
        LISTA_OBJECT_ID.Clear()

        Dim br_linija_za_selekciju As Integer
        ' This is a fallback that never reaches the array declarations. A failed selection returns
        ' before the arrays are declared, and a successful one replaces the value with twice the
        ' count.
        br_linija_za_selekciju = 10

        Dim dodatak_broj As String
        ' Drops the first ten characters of the layer name, and the rest is the key passed to
        ' UTVRDIVANJE_FLIP_KANALA. The layer name must be at least ten characters long, since
        ' Right rejects a negative length.
        dodatak_broj = Right(lejer, lejer.Length - 10)

        Dim obj_cijev As ObjectIdCollection = New ObjectIdCollection
        Dim acSelectTyped As TypedValue()

        acSelectTyped = New TypedValue(1) {}
        Dim acSelOptTyped As SelectionFilter

        ' The filter keeps only INSERT entities, that is block references, whose xdata carries the
        ' ESScad application name. Group code 1001 in a selection filter tests for the registered
        ' application name, not for a value inside the data, so every block reference with any
        ' ESScad data passes.
        acSelectTyped.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 0)
        acSelectTyped.SetValue(New TypedValue(1001, "ESScad"), 1)
        acSelOptTyped = New SelectionFilter(acSelectTyped)

        Dim objectID_blue_editor As Editor
        Dim objectID_blue_result As PromptSelectionResult

        objectID_blue_editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        ' SelectAll applies the filter to the whole drawing without prompting the user, so the
        ' result does not depend on what is currently selected. If no block reference matches, the
        ' status is something other than OK, and the check below returns False.
        objectID_blue_result = objectID_blue_editor.SelectAll(acSelOptTyped)

        ' Without any block reference carrying ElneVo the arrays cannot be sized, so the
        ' function returns False before opening a transaction.
        If Not (objectID_blue_result.Status = Bricscad.EditorInput.PromptStatus.OK) Then
            Return False
        End If

        ' After the early return above this condition always holds, so the default of 10 is always
        ' replaced before any array is sized.
        If objectID_blue_result.Status = Bricscad.EditorInput.PromptStatus.OK Then

            objectID_blue_selection_set = objectID_blue_result.Value

            ' For example, 7 tagged block references give an upper bound of 14, so each array
            ' below has 15 slots, indices 0 to 14. The bound depends on the whole drawing's count,
            ' not on the length of this channel's list.
            br_linija_za_selekciju = objectID_blue_selection_set.Count * 2
        End If

        ' The arrays have an upper bound of twice the number of tagged block references. A channel
        ' list may therefore hold at most that many names plus one; a longer list fails with an
        ' index error.
        Dim int_naziv(br_linija_za_selekciju) As String
        ' int_naziv, int_PROFIL, int_NIVELTE, int_PL and int_SLOPE are filled at list position j,
        ' so manholes and pipes share them. Names, stations, DN values, ID/OD settings and
        ' podatak_29 values each sit at the index of their entry in the channel list. The DN
        ' search in the pipe loop reads them at that list position.
        Dim int_PROFIL(br_linija_za_selekciju) As String
        Dim int_NIVELTE(br_linija_za_selekciju) As String
        Dim int_PL(br_linija_za_selekciju) As String
        Dim int_SLOPE(br_linija_za_selekciju) As String
        ' IME_LOOP and int_ELEV are declared next to the list-position arrays, but they are
        ' written at a manhole's column index, the same index the _izvodjac arrays use. Reading
        ' them with a list position would give a different manhole.
        Dim IME_LOOP(br_linija_za_selekciju) As String
        Dim int_ELEV(br_linija_za_selekciju) As String

        ' The _izvodjac arrays are indexed by profile column, one slot per manhole. They hold the
        ' name, station, TKN level, TKU level, bottom level, the podatak_5 label text and the
        ' ground level. The drawing loops further down read only columns 0 to broj_min_stupaca -
        ' 1.
        Dim int_naziv_izvodjac(br_linija_za_selekciju) As String
        Dim int_PROFIL_izvodjac(br_linija_za_selekciju) As String
        Dim int_NIVELTE_izvodjac(br_linija_za_selekciju) As String
        Dim int_PL_izvodjac(br_linija_za_selekciju) As String
        Dim int_dno_izvodjac(br_linija_za_selekciju) As String
        Dim int_m_izvodjac(br_linija_za_selekciju) As String
        Dim int_teren_izvodjac(br_linija_za_selekciju) As String

        ' Both counters persist across channel circles. Each is set from a per-circle count
        ' further down rather than being incremented directly, so the values left after the circle
        ' loop come from the last circle processed.
        Dim brojac_stupaca As Integer = 0
        Dim broj_min_stupaca As Integer = 0

        ' These per-circle counts restart for every channel circle. nacrtanih_linija_elev counts
        ' matched manholes only, and nacrtanih_linija_elev_zadano_je2 counts matched manholes and
        ' pipes together.
        Dim nacrtanih_linija_elev As Integer
        Dim nacrtanih_linija_elev_zadano_je2 As Integer

        Dim acCurDb1 As Database
        acCurDb1 = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database

        ' This module-level value is reset to 0 at the start of each call. Nothing later in this
        ' function reads it.
        pokazatelj_pm = 0

        ' The profile layer is stored in module-level state before any selection or drawing, so it
        ' holds this call's layer even when the function returns False further down.
        str_lejer_uzduzni = lejer

        ' One transaction covers reading all the xdata and creating every entity, layer name and
        ' application name. Objects are added to the database only through it. A return before
        ' Commit therefore leaves the drawing as it was, while the Commit at the end applies
        ' everything in one step.
        Using acTrans1 As Transaction = acCurDb1.TransactionManager.StartTransaction()

            '=======POMOĆ KOD IZVAĐANJE DUBINA IZVOĐAČA===========================

            Dim pom_lista As ObjectIdCollection = New ObjectIdCollection()
            Dim acSelectTyped6 As TypedValue()

            acSelectTyped6 = New TypedValue(1) {}
            acSelectTyped6.SetValue(New TypedValue(0, "Circle,"), 0)
            acSelectTyped6.SetValue(New TypedValue(1001, "ESScad_U" & c_uzduznog_br_kanala), 1)
            Dim acSelOptTyped6 As SelectionFilter
            acSelOptTyped6 = New SelectionFilter(acSelectTyped6)
            Dim Objector_u_editor As Editor
            Dim Objector_u_result As PromptSelectionResult
            Objector_u_editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            Objector_u_result = Objector_u_editor.SelectAll(acSelOptTyped6)

            pom_lista = New ObjectIdCollection()
            Dim acSelectTyped31 As TypedValue()
            acSelectTyped31 = New TypedValue(1) {}
            acSelectTyped31.SetValue(New TypedValue(0, "Circle,"), 0)
            ' The channel list is stored on circles whose xdata application is ESScad_KANAL
            ' followed by the channel number, for example ESScad_KANAL3 for channel 3. Only
            ' circles with that exact application name are read below. Circles for other channels
            ' are never opened.
            acSelectTyped31.SetValue(New TypedValue(1001, "ESScad_KANAL" & c_uzduznog_br_kanala), 1)
            Dim acSelOptTyped31 As SelectionFilter
            acSelOptTyped31 = New SelectionFilter(acSelectTyped31)
            Dim Objector_u_editor3 As Editor
            Dim Objector_u_result3 As PromptSelectionResult
            Objector_u_editor3 = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            Objector_u_result3 = Objector_u_editor3.SelectAll(acSelOptTyped31)

            ' If no circle carries this channel's list, nothing is drawn and the function still
            ' returns True.
            If Objector_u_result3.Status = Bricscad.EditorInput.PromptStatus.OK Then
                Dim Objector_u_selection_set3 As SelectionSet
                Objector_u_selection_set3 = Objector_u_result3.Value
                ' GetObjectIds copies the selected ids into a collection so each circle can be
                ' opened on its own inside the transaction.
                pom_lista = New ObjectIdCollection(Objector_u_selection_set3.GetObjectIds())
                Dim parOid3 As Object
                For Each parOid3 In pom_lista
                    ' The circle is opened for read only. Only its xdata is needed here, and
                    ' nothing on it is changed.
                    Dim out_red_circle As Entity = CType(acTrans1.GetObject(parOid3, OpenMode.ForRead), Entity)
                    ' cnt is the position inside the circle's xdata. Position 0 is the application
                    ' name, so the list string is expected at position 1, and any items after it
                    ' are ignored.
                    Dim cnt As Integer = 0
                    ' GetXDataForApplication returns only the items of the named application, with
                    ' the name itself first. Data stored on the circle under other application
                    ' names has no effect here.
                    Dim lista_xdata As ResultBuffer = out_red_circle.GetXDataForApplication("ESScad_KANAL" & c_uzduznog_br_kanala)
                    ' Leaving without Commit discards the transaction. Nothing has been added to
                    ' the drawing at this point, so False means the drawing is unchanged.
                    If lista_xdata Is Nothing Then
                        acTrans1.Dispose()
                        Return False
                    End If

                    ' Counters restart for every channel circle. When several circles carry this
                    ' channel's data, the column count comes from the last one, while the arrays
                    ' keep entries written for earlier ones.
                    nacrtanih_linija_elev = 0
                    nacrtanih_linija_elev_zadano_je2 = 0

                    Dim acRbItem5 As TypedValue
                    For Each acRbItem5 In lista_xdata

                        ' The second xdata item of the channel circle is the ";"-separated list of
                        ' manhole and pipe names in profile order. Each name's list position
                        ' decides its column and which pipe lies between which manholes.
                        If cnt = 1 Then
                            'OVO JE PODATAK IZ CIRCLE OVDJE

                            Dim data As String = acRbItem5.Value.ToString()
                            ' Split on ";" keeps empty entries, so "A;B;" yields three entries,
                            ' the last one empty. Every entry, empty or not, takes a slot in the
                            ' position arrays and in LISTA_OBJECT_ID, and keeps the positions of
                            ' the others unchanged.
                            Dim pom_dijeljeni As String() = data.Split(";")

                            ' This call runs once per channel circle, with the unsplit list and a
                            ' key made from "ESS_KANAL_" and the channel number. It runs before
                            ' any entity is matched against the list.
                            PAD_CIJEVI_STAVI_U_LISTU_OBJECT_ID(data, "ESS_KANAL_" & c_uzduznog_br_kanala)

                            ' Adds one Null slot per list entry so LISTA_OBJECT_ID.Item(j) can be
                            ' set by list position when the matching entity is found. Names with
                            ' no entity keep Null.
                            For i As Integer = 0 To UBound(pom_dijeljeni)
                                LISTA_OBJECT_ID.Add(ObjectId.Null)
                            Next

                            Dim objectID_YELLOW_selection_set As Bricscad.EditorInput.SelectionSet
                            Dim obj_CIJEVI As ObjectIdCollection = New ObjectIdCollection()
                            Dim acSelectTyped2 As TypedValue()

                            ' Both block references and lines that carry ElneVo are candidates.
                            ' Each is matched to the list by its first xdata field.
                            acSelectTyped2 = New TypedValue(4) {}
                            ' The top-level filter items combine with AND, so an entity must carry
                            ' ESScad and be either an INSERT or a LINE. The <or and or> operator
                            ' items bracket the two type tests so that only those two are
                            ' alternatives.
                            acSelectTyped2.SetValue(New TypedValue(1001, "ESScad"), 0)
                            acSelectTyped2.SetValue(New TypedValue(DxfCode.Operator, "<or"), 1)
                            acSelectTyped2.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 2)
                            acSelectTyped2.SetValue(New TypedValue(DxfCode.Start, "Line,"), 3)
                            acSelectTyped2.SetValue(New TypedValue(DxfCode.Operator, "or>"), 4)
                            Dim acSelOptTyped22 As SelectionFilter
                            acSelOptTyped22 = New SelectionFilter(acSelectTyped2)
                            Dim objectID_YELLOW_editor As Editor
                            Dim objectID_YELLOW_result As PromptSelectionResult
                            objectID_YELLOW_editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                            ' This SelectAll runs again for every channel circle. Every entity it
                            ' returns is then compared with every list position, so the work grows
                            ' with the number of tagged entities times the list length.
                            objectID_YELLOW_result = objectID_YELLOW_editor.SelectAll(acSelOptTyped22)

                            If objectID_YELLOW_result.Status = Bricscad.EditorInput.PromptStatus.OK Then

                                objectID_YELLOW_selection_set = objectID_YELLOW_result.Value
                                obj_CIJEVI = New ObjectIdCollection(objectID_YELLOW_selection_set.GetObjectIds())

                                Dim parOid As Object
                                For Each parOid In obj_CIJEVI

                                    ' The entity is opened for read only, because only its xdata
                                    ' and ObjectId are used.
                                    Dim out_red As Entity = CType(acTrans1.GetObject(parOid, OpenMode.ForRead), Entity)

                                    ' cnt2 counts positions in this entity's ESScad xdata,
                                    ' starting with the application name at 0.
                                    Dim cnt2 As Integer = 0

                                    ' Every entity in this selection passed the ESScad filter, so
                                    ' its buffer is normally present. A missing one ends the whole
                                    ' call with False and disposes of the transaction without
                                    ' Commit, even if earlier circles already matched entries.
                                    Dim lista_xdata2 As ResultBuffer = out_red.GetXDataForApplication("ESScad")
                                    If lista_xdata2 Is Nothing Then
                                        acTrans1.Dispose()
                                        Return False
                                    End If

                                    Dim acRbItem2 As TypedValue

                                    ' All thirty fields are cleared first so that an entity with
                                    ' fewer than thirty fields reads "0" for the ones it lacks,
                                    ' rather than values left by the previous entity.
                                    podatak_1 = "0" : podatak_2 = "0" : podatak_3 = "0" : podatak_4 = "0" : podatak_5 = "0" : podatak_6 = "0" : podatak_7 = "0" : podatak_8 = "0" : podatak_9 = "0" : podatak_10 = "0"
                                    podatak_11 = "0" : podatak_12 = "0" : podatak_13 = "0" : podatak_14 = "0" : podatak_15 = "0" : podatak_16 = "0" : podatak_17 = "0" : podatak_18 = "0" : podatak_19 = "0" : podatak_20 = "0"
                                    podatak_21 = "0" : podatak_22 = "0" : podatak_23 = "0" : podatak_24 = "0" : podatak_25 = "0" : podatak_26 = "0" : podatak_27 = "0" : podatak_28 = "0" : podatak_29 = "0" : podatak_30 = "0"

                                    For Each acRbItem2 In lista_xdata2

                                        ' Position 0 of the buffer is the application name, so
                                        ' fields start at 1, and values past the 30th are ignored.
                                        ' The podatak_ variables are reset to "0" per entity, so
                                        ' fields an entity with fewer than 30 values lacks read
                                        ' as "0".
                                        If cnt2 = 1 Then podatak_1 = acRbItem2.Value.ToString()
                                        If cnt2 = 2 Then podatak_2 = acRbItem2.Value.ToString()
                                        If cnt2 = 3 Then podatak_3 = acRbItem2.Value.ToString()
                                        If cnt2 = 4 Then podatak_4 = acRbItem2.Value.ToString()
                                        If cnt2 = 5 Then podatak_5 = acRbItem2.Value.ToString()
                                        If cnt2 = 6 Then podatak_6 = acRbItem2.Value.ToString()
                                        If cnt2 = 7 Then podatak_7 = acRbItem2.Value.ToString()
                                        If cnt2 = 8 Then podatak_8 = acRbItem2.Value.ToString()
                                        If cnt2 = 9 Then podatak_9 = acRbItem2.Value.ToString()
                                        If cnt2 = 10 Then podatak_10 = acRbItem2.Value.ToString()
                                        If cnt2 = 11 Then podatak_11 = acRbItem2.Value.ToString()
                                        If cnt2 = 12 Then podatak_12 = acRbItem2.Value.ToString()
                                        If cnt2 = 13 Then podatak_13 = acRbItem2.Value.ToString()
                                        If cnt2 = 14 Then podatak_14 = acRbItem2.Value.ToString()
                                        If cnt2 = 15 Then podatak_15 = acRbItem2.Value.ToString()
                                        If cnt2 = 16 Then podatak_16 = acRbItem2.Value.ToString()
                                        If cnt2 = 17 Then podatak_17 = acRbItem2.Value.ToString()
                                        If cnt2 = 18 Then podatak_18 = acRbItem2.Value.ToString()
                                        If cnt2 = 19 Then podatak_19 = acRbItem2.Value.ToString()
                                        If cnt2 = 20 Then podatak_20 = acRbItem2.Value.ToString()
                                        If cnt2 = 21 Then podatak_21 = acRbItem2.Value.ToString()
                                        If cnt2 = 22 Then podatak_22 = acRbItem2.Value.ToString()
                                        If cnt2 = 23 Then podatak_23 = acRbItem2.Value.ToString()
                                        If cnt2 = 24 Then podatak_24 = acRbItem2.Value.ToString()
                                        If cnt2 = 25 Then podatak_25 = acRbItem2.Value.ToString()
                                        If cnt2 = 26 Then podatak_26 = acRbItem2.Value.ToString()
                                        If cnt2 = 27 Then podatak_27 = acRbItem2.Value.ToString()
                                        If cnt2 = 28 Then podatak_28 = acRbItem2.Value.ToString()
                                        If cnt2 = 29 Then podatak_29 = acRbItem2.Value.ToString()
                                        If cnt2 = 30 Then podatak_30 = acRbItem2.Value.ToString()

                                        ' cnt2 is advanced after each item, so it always equals
                                        ' that item's position in the buffer when the checks above
                                        ' run.
                                        cnt2 = cnt2 + 1
                                    Next

                                    ' =================PODUDARANJE=============

                                    Dim pom_decimalni As Double = 0.6

                                    ' The current culture's decimal separator is read from how 0.6
                                    ' prints: the second character is either "." or ",". Fields 2
                                    ' to 30 are rewritten to that separator because the later
                                    ' arithmetic converts these strings implicitly with the
                                    ' current culture. For example, "101.25" becomes "101,25"
                                    ' under a comma culture. Field 1 is left alone so it still
                                    ' matches the names in the channel list exactly.
                                    If Mid(pom_decimalni.ToString, 2, 1) = "." Then
                                        ' Under a period culture, commas become periods. For
                                        ' example, podatak_23 "101,20;100,95" becomes
                                        ' "101.20;100.95". The ";" separators are untouched, so
                                        ' the later split of podatak_22 and podatak_23 still lines
                                        ' up entry for entry.
                                        podatak_2 = podatak_2.Replace(",", ".")
                                        podatak_3 = podatak_3.Replace(",", ".")
                                        podatak_4 = podatak_4.Replace(",", ".")
                                        podatak_5 = podatak_5.Replace(",", ".")
                                        podatak_6 = podatak_6.Replace(",", ".")
                                        podatak_7 = podatak_7.Replace(",", ".")
                                        podatak_8 = podatak_8.Replace(",", ".")
                                        podatak_9 = podatak_9.Replace(",", ".")
                                        podatak_10 = podatak_10.Replace(",", ".")
                                        podatak_11 = podatak_11.Replace(",", ".")
                                        podatak_12 = podatak_12.Replace(",", ".")
                                        podatak_13 = podatak_13.Replace(",", ".")
                                        podatak_14 = podatak_14.Replace(",", ".")
                                        podatak_15 = podatak_15.Replace(",", ".")
                                        podatak_16 = podatak_16.Replace(",", ".")
                                        podatak_17 = podatak_17.Replace(",", ".")
                                        podatak_18 = podatak_18.Replace(",", ".")
                                        podatak_19 = podatak_19.Replace(",", ".")
                                        podatak_20 = podatak_20.Replace(",", ".")
                                        podatak_21 = podatak_21.Replace(",", ".")
                                        podatak_22 = podatak_22.Replace(",", ".")
                                        podatak_23 = podatak_23.Replace(",", ".")
                                        podatak_24 = podatak_24.Replace(",", ".")
                                        podatak_25 = podatak_25.Replace(",", ".")
                                        podatak_26 = podatak_26.Replace(",", ".")
                                        podatak_27 = podatak_27.Replace(",", ".")
                                        podatak_28 = podatak_28.Replace(",", ".")
                                        podatak_29 = podatak_29.Replace(",", ".")
                                        podatak_30 = podatak_30.Replace(",", ".")
                                    End If
                                    If Mid(pom_decimalni.ToString, 2, 1) = "," Then
                                        ' Under a comma culture, periods become commas, the mirror
                                        ' image of the branch above. Every period in fields 2 to
                                        ' 30 is rewritten, whether or not it is used as a decimal
                                        ' separator.
                                        podatak_2 = podatak_2.Replace(".", ",")
                                        podatak_3 = podatak_3.Replace(".", ",")
                                        podatak_4 = podatak_4.Replace(".", ",")
                                        podatak_5 = podatak_5.Replace(".", ",")
                                        podatak_6 = podatak_6.Replace(".", ",")
                                        podatak_7 = podatak_7.Replace(".", ",")
                                        podatak_8 = podatak_8.Replace(".", ",")
                                        podatak_9 = podatak_9.Replace(".", ",")
                                        podatak_10 = podatak_10.Replace(".", ",")
                                        podatak_11 = podatak_11.Replace(".", ",")
                                        podatak_12 = podatak_12.Replace(".", ",")
                                        podatak_13 = podatak_13.Replace(".", ",")
                                        podatak_14 = podatak_14.Replace(".", ",")
                                        podatak_15 = podatak_15.Replace(".", ",")
                                        podatak_16 = podatak_16.Replace(".", ",")
                                        podatak_17 = podatak_17.Replace(".", ",")
                                        podatak_18 = podatak_18.Replace(".", ",")
                                        podatak_19 = podatak_19.Replace(".", ",")
                                        podatak_20 = podatak_20.Replace(".", ",")
                                        podatak_21 = podatak_21.Replace(".", ",")
                                        podatak_22 = podatak_22.Replace(".", ",")
                                        podatak_23 = podatak_23.Replace(".", ",")
                                        podatak_24 = podatak_24.Replace(".", ",")
                                        podatak_25 = podatak_25.Replace(".", ",")
                                        podatak_26 = podatak_26.Replace(".", ",")
                                        podatak_27 = podatak_27.Replace(".", ",")
                                        podatak_28 = podatak_28.Replace(".", ",")
                                        podatak_29 = podatak_29.Replace(".", ",")
                                        podatak_30 = podatak_30.Replace(".", ",")
                                    End If

                                    ' indeks_stupca is reset for each entity and recomputed only
                                    ' for manholes, from the list position j.
                                    Dim indeks_stupca As Integer = 0

                                    '==================================================================

                                    For j As Integer = 0 To UBound(pom_dijeljeni)

                                        ' An entity is used only if its name appears in the list.
                                        ' Its second field decides whether it fills a manhole slot
                                        ' or a pipe slot.
                                        If podatak_1 = pom_dijeljeni(j) Then
                                            ' The type test is an exact, case-sensitive string
                                            ' comparison. Only "REVIZIJSKO OKNO" and "CIJEV" are
                                            ' recognised, so an entity whose second field is
                                            ' anything else stays unused even when its name is in
                                            ' the list.
                                            If podatak_2 = "REVIZIJSKO OKNO" Then
                                                ' Position j of LISTA_OBJECT_ID now holds this
                                                ' entity. If two entities carry the same name, the
                                                ' one processed later overwrites the earlier one,
                                                ' and the order follows the selection set.
                                                LISTA_OBJECT_ID.Item(j) = out_red.ObjectId

                                                int_naziv(j) = podatak_1
                                                If j = 0 Then
                                                    int_PROFIL(j) = "0"
                                                Else
                                                    ' podatak_8 is the manhole's station. The first list
                                                    ' position is forced to "0", so the profile starts
                                                    ' at station 0 whatever value the first manhole
                                                    ' stores.
                                                    int_PROFIL(j) = podatak_8
                                                End If

                                                ' A manhole position holds "0", "ID" and "0" in
                                                ' these arrays, so int_PL and int_SLOPE carry real
                                                ' pipe data only at pipe positions.
                                                int_NIVELTE(j) = "0"
                                                int_PL(j) = "ID"
                                                int_SLOPE(j) = "0"

                                                ' brojac_stupaca counts matched manholes and pipes
                                                ' together. broj_min_stupaca below counts manholes
                                                ' only and is the number of profile columns.
                                                nacrtanih_linija_elev_zadano_je2 = nacrtanih_linija_elev_zadano_je2 + 1
                                                ' brojac_stupaca takes the running count of matched
                                                ' entries for the current circle. The DN search in
                                                ' the pipe loop later scans list positions 0 to
                                                ' brojac_stupaca - 1, so this count limits how far
                                                ' into the list a manhole name can be found.
                                                brojac_stupaca = nacrtanih_linija_elev_zadano_je2
                                            End If

                                            If podatak_2 = "CIJEV" Then
                                                LISTA_OBJECT_ID.Item(j) = out_red.ObjectId

                                                int_naziv(j) = podatak_1
                                                ' A pipe gets no station of its own. Its span on the
                                                ' profile comes from the stations of the manholes on
                                                ' either side of it.
                                                int_PROFIL(j) = "0"
                                                ' For a pipe, int_NIVELTE carries podatak_5. It is
                                                ' later shown as "DN" followed by this value and,
                                                ' times 0.001, used as the pipe height in the
                                                ' profile.
                                                int_NIVELTE(j) = podatak_5

                                                Dim izvodjac_pad_kote_sub_dna As String = "0"
                                                ' pom_PL starts at "ID", so any podatak_30 value
                                                ' other than "OD", including an empty one, is
                                                ' treated as ID.
                                                Dim pom_PL As String = "ID"

                                                If podatak_30 = "ID" Then pom_PL = "ID"
                                                If podatak_30 = "OD" Then pom_PL = "OD"

                                                ' The int_SLOPE value is podatak_29 only when
                                                ' podatak_30 is ID or OD. Otherwise it is "0", which
                                                ' makes the later 0.001 offsets zero.
                                                If podatak_30 = "ID" Or podatak_30 = "OD" Then
                                                    izvodjac_pad_kote_sub_dna = podatak_29
                                                Else
                                                    izvodjac_pad_kote_sub_dna = "0"
                                                End If

                                                int_PL(j) = pom_PL
                                                ' Stored at the pipe's list position. The DN search
                                                ' reads these values at xy2 - 1, the slot just
                                                ' before a manhole, and tags the pipe lines with
                                                ' them.
                                                int_SLOPE(j) = izvodjac_pad_kote_sub_dna

                                                nacrtanih_linija_elev_zadano_je2 = nacrtanih_linija_elev_zadano_je2 + 1
                                                brojac_stupaca = nacrtanih_linija_elev_zadano_je2
                                            End If
                                            ' The same manhole is handled a second time here to
                                            ' fill the per-column arrays. The list-position arrays
                                            ' were already filled by the first manhole block
                                            ' above.
                                            If podatak_2 = "REVIZIJSKO OKNO" Then

                                                ' Manholes are expected at even positions of the
                                                ' channel list and pipes at odd ones, so j / 2 gives
                                                ' the manhole's column. For j = 4 the column is 2.
                                                ' The division yields a Double and the assignment to
                                                ' Integer rounds it, so a manhole at an odd position
                                                ' lands on a rounded column.
                                                If j < 1 Then
                                                    indeks_stupca = 0
                                                Else
                                                    ' Some worked cases: j = 4 gives 2. j = 1 gives 0.5,
                                                    ' which rounds to 0. j = 3 gives 1.5 and j = 5 gives
                                                    ' 2.5, and both round to the even neighbour 2, so
                                                    ' those two positions land on the same column.
                                                    indeks_stupca = j / 2
                                                End If

                                                ' int_naziv_izvodjac holds the per-column keys. They
                                                ' appear in slot 1 of every column tag, they are
                                                ' registered as application names, and the DN search
                                                ' in the pipe loop compares against them.
                                                int_naziv_izvodjac(indeks_stupca) = podatak_1

                                                If j = 0 Then
                                                    int_PROFIL_izvodjac(indeks_stupca) = "0"
                                                Else
                                                    ' The column station comes from podatak_8, as in
                                                    ' int_PROFIL. It decides the column's x position,
                                                    ' the span lengths and slopes, and the station label
                                                    ' text.
                                                    int_PROFIL_izvodjac(indeks_stupca) = podatak_8
                                                End If

                                                ' podatak_9 is the level printed in the TKN row. It
                                                ' is also the end level of the incoming pipe's lines
                                                ' and the reference for the left-hand depth and
                                                ' level labels.
                                                int_NIVELTE_izvodjac(indeks_stupca) = podatak_9

                                                ' podatak_23 holds either one level or a ";" list
                                                ' that runs parallel to the channel numbers in
                                                ' podatak_22. The entry whose channel equals
                                                ' c_uzduznog_br_kanala is taken. For "1;3" and
                                                ' "101,20;100,95" on channel 3, the level is
                                                ' "100,95". podatak_23 needs at least as many
                                                ' entries as podatak_22. When no channel matches,
                                                ' the column keeps its earlier value.
                                                If InStr(1, podatak_23, ";", CompareMethod.Binary) = 0 Then
                                                    ' Without ";" the whole field is used as the level,
                                                    ' whatever channel is being drawn.
                                                    int_PL_izvodjac(indeks_stupca) = podatak_23
                                                Else
                                                    Dim pom_split_pl As String() = podatak_23.Split(";")
                                                    Dim pom_split_prom As String() = podatak_22.Split(";")

                                                    Dim tfa As Integer
                                                    ' Every entry is checked. If a channel number occurs
                                                    ' twice in podatak_22, the later entry's level is
                                                    ' kept.
                                                    For tfa = 0 To UBound(pom_split_prom)
                                                        If c_uzduznog_br_kanala = pom_split_prom(tfa) Then
                                                            int_PL_izvodjac(indeks_stupca) = pom_split_pl(tfa)
                                                        End If
                                                    Next

                                                End If

                                                ' The manhole's podatak_30 is kept per column only
                                                ' to test for ";". A ";" hides the depth text and
                                                ' side lines and selects the FIXEDFIRST or FIXEDLAST
                                                ' flag for the KOTA_ routines.
                                                IME_LOOP(indeks_stupca) = podatak_30

                                                ' podatak_6 is read only by the TERP line, which is
                                                ' drawn when v19_postojeci_teren is 1.
                                                int_ELEV(indeks_stupca) = podatak_6

                                                ' podatak_24 is the bottom level. It sets the point
                                                ' passed to KOTA_DNA and the lower end of the side
                                                ' lines, and it is subtracted from ground for the
                                                ' TDI depth.
                                                int_dno_izvodjac(indeks_stupca) = podatak_24

                                                ' podatak_5 of the manhole is the text written above
                                                ' the grid top under the IME tag.
                                                int_m_izvodjac(indeks_stupca) = podatak_5

                                                ' podatak_7 is the ground level. It feeds the TKT
                                                ' label, all depth labels, the upper ends of the
                                                ' side lines and the station line, and both ends of
                                                ' the TER line.
                                                int_teren_izvodjac(indeks_stupca) = podatak_7

                                                ' With broj_min_stupaca 0 the function returns
                                                ' before drawing, as the grid width reads
                                                ' int_PROFIL_izvodjac(broj_min_stupaca - 1).
                                                nacrtanih_linija_elev = nacrtanih_linija_elev + 1
                                                ' The drawing loops use this count as the number of
                                                ' columns, running from column 0 to broj_min_stupaca
                                                ' - 1, and the pipe loop draws one pipe fewer.
                                                broj_min_stupaca = nacrtanih_linija_elev

                                            End If

                                        End If

                                    Next

                                Next

                            End If

                        End If

                        ' cnt is advanced after each item, so only the item at position 1 is
                        ' treated as the channel list.
                        cnt = cnt + 1
                    Next

                Next

                '=======================================================
                If broj_min_stupaca = 0 Then
                    ' Here the transaction is committed rather than discarded, so whatever it
                    ' holds at this point is kept. The caller gets True although no profile was
                    ' drawn.
                    acTrans1.Commit()
                    Return True
                End If

                provjera_GL_lejera()
                ' The layers are prepared before any entity is assigned to them, because assigning
                ' an entity to a layer that does not exist fails.
                kreiraj_lejer("ESS_RO")
                ' Each layer is first created and then checked, in the same order crtaj_tekst_roa
                ' uses for its marker layer.
                provjera_SP_lejera("ESS_RO")

                kreiraj_lejer(lejer)
                ' lejer receives the grid, every label and every profile line. ESS_RO is prepared,
                ' but nothing below is placed on it.
                provjera_SP_lejera(lejer)

                Dim c_radian As Double
                ' A rotation of about pi/2, so column labels read vertically.
                c_radian = 1.57079633

                Dim acBlkTbl4 As BlockTable
                Dim acBlkTblRec4 As BlockTableRecord

                acBlkTbl4 = acTrans1.GetObject(acCurDb1.BlockTableId, OpenMode.ForRead)
                ' Model space is opened for write once, and every entity of the profile is
                ' appended to it through this one record.
                acBlkTblRec4 = acTrans1.GetObject(acBlkTbl4(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                Dim line_start2 As Point3d

                ' line_start2 is the top-left corner of the grid, taken from vrati_tocku_uzduzni
                ' with Z forced to 0. Every x and y below is an offset from this point.
                line_start2 = New Point3d(vrati_tocku_uzduzni.X, vrati_tocku_uzduzni.Y, 0)

                Dim line_start As Point3d
                line_start = New Point3d(vrati_tocku_uzduzni.X - 11, vrati_tocku_uzduzni.Y, 0)

                Dim visina_razmak_strelica As Double
                ' This offset grows by the row height as the grid loop runs, so it gives the
                ' downward distance of each horizontal line pair.
                visina_razmak_strelica = 0

                Dim brojac_os_p As Integer = 1

                Dim point_end2 As Point3d
                ' Grid width is 2 units on each side of the last manhole's station divided by
                ' skala. A last station of 150 with skala 1 puts the right edge 154 units right of
                ' the start point.
                point_end2 = New Point3d(vrati_tocku_uzduzni.X + 2 + int_PROFIL_izvodjac(broj_min_stupaca - 1) * 1 / skala + 2, vrati_tocku_uzduzni.Y, 0)

                'AKO NEMA REGAP TABLICE
                Dim acRegAppTbl As RegAppTable
                ' An application name must be registered before XData uses it. lejer & "_P" tags
                ' every entity this routine draws.
                acRegAppTbl = acTrans1.GetObject(acCurDb1.RegAppTableId, OpenMode.ForRead)
                ' The table is checked before use. A name that is already registered is reused, so
                ' repeated runs do not add the application twice.
                If acRegAppTbl.Has(lejer & "_P") = False Then
                    acRegAppTbl.UpgradeOpen()
                    Dim acRegAppTblRec As RegAppTableRecord
                    acRegAppTblRec = New RegAppTableRecord
                    acRegAppTblRec.Name = lejer & "_P"
                    acRegAppTbl.Add(acRegAppTblRec)
                    acTrans1.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                End If
                '----------------------------

                Dim rbList0 As TypedValue() = New TypedValue(6) {}
                ' Tag layout for every drawn item. Slot 1 is the manhole or pipe name and slot 2
                ' is the item code. Slot 3 holds the previous manhole's name for PC or the DN
                ' value for pipe lines. Slots 4 and 5 hold the ID/OD setting and int_SLOPE value
                ' where they apply, and slot 6 is empty. Every use rewrites slots 1 to 6, so no
                ' value carries over between items.
                rbList0.SetValue(New TypedValue(1001, lejer & "_P"), 0)

                ' line_d, line_m11 and xRecord are reused for each new line and tag buffer. Each
                ' is given a fresh object before use, so earlier entities are not affected.
                Dim xRecord As ResultBuffer
                Dim line_d As Line
                Dim line_m11 As Line

                visina_razmak_strelica = 0
                Dim EL_1 As Integer
                ' Ten passes draw ten pairs of horizontal lines, the second of each pair 0.2
                ' lower. The offsets are 0, 1.3, 2.6 and so on up to 9.1 after seven steps of 1.3,
                ' then 10.4, then 11.9 after a step of 1.5. After the last pass the offset reaches
                ' 13.4, but it is not used again.
                For EL_1 = 0 To 9
                    Dim point_selected As Point3d

                    ' The right end uses the same width formula as point_end2, 2 + last station /
                    ' skala + 2 units right of the start, so every row ends at the right border.
                    point_selected = New Point3d(line_start2.X + 2 + int_PROFIL_izvodjac(broj_min_stupaca - 1) * 1 / skala + 2, line_start2.Y - visina_razmak_strelica, line_start2.Z)
                    Dim point_end As Point3d
                    point_end = New Point3d(line_start2.X, line_start2.Y - visina_razmak_strelica, line_start2.Z)

                    Dim point_selected_10 As Point3d
                    ' The companion line lies 0.2 below, so each row boundary is drawn as a double
                    ' line.
                    point_selected_10 = New Point3d(line_start2.X + 2 + int_PROFIL_izvodjac(broj_min_stupaca - 1) * 1 / skala + 2, line_start2.Y - 0.2 - visina_razmak_strelica, line_start2.Z)
                    Dim point_end_10 As Point3d
                    point_end_10 = New Point3d(line_start2.X, line_start2.Y - 0.2 - visina_razmak_strelica, line_start2.Z)

                    line_d = New Line(point_selected, point_end)
                    line_d.SetDatabaseDefaults(acCurDb1)
                    line_d.Visible = True

                    line_d.Layer = lejer
                    ' Colour 50 marks the grid lines, the borders and the station lines.
                    line_d.ColorIndex = 50
                    acBlkTblRec4.AppendEntity(line_d)
                    acTrans1.AddNewlyCreatedDBObject(line_d, True)

                    ' Grid lines get the lejer & "_P" application with all six data slots empty,
                    ' since they belong to no manhole or pipe. Unlike the labels, they receive no
                    ' second entry under a manhole name.
                    rbList0.SetValue(New TypedValue(1000, ""), 1)
                    rbList0.SetValue(New TypedValue(1000, ""), 2)
                    rbList0.SetValue(New TypedValue(1000, ""), 3)
                    rbList0.SetValue(New TypedValue(1000, ""), 4)
                    rbList0.SetValue(New TypedValue(1000, ""), 5)
                    rbList0.SetValue(New TypedValue(1000, ""), 6)
                    xRecord = New ResultBuffer(rbList0)
                    line_d.XData = xRecord

                    line_m11 = New Line(point_selected_10, point_end_10)
                    line_m11.SetDatabaseDefaults(acCurDb1)
                    line_m11.Visible = True

                    line_m11.Layer = lejer
                    line_m11.ColorIndex = 50
                    acBlkTblRec4.AppendEntity(line_m11)
                    acTrans1.AddNewlyCreatedDBObject(line_m11, True)

                    rbList0.SetValue(New TypedValue(1000, ""), 1)
                    rbList0.SetValue(New TypedValue(1000, ""), 2)
                    rbList0.SetValue(New TypedValue(1000, ""), 3)
                    rbList0.SetValue(New TypedValue(1000, ""), 4)
                    rbList0.SetValue(New TypedValue(1000, ""), 5)
                    rbList0.SetValue(New TypedValue(1000, ""), 6)
                    xRecord = New ResultBuffer(rbList0)
                    line_m11.XData = xRecord

                    ' Rows are 1.3 high for the first eight steps and 1.5 for the last two, which
                    ' makes the bottom band, the station row, taller.
                    If EL_1 < 8 Then
                        visina_razmak_strelica = visina_razmak_strelica + 1.3
                    Else
                        visina_razmak_strelica = visina_razmak_strelica + 1.5
                    End If

                    If EL_1 = 9 Then
                        ' The border lines are drawn in the last pass, using points computed
                        ' before that pass's offset increase. point_selected_10 lies 11.9 + 0.2 =
                        ' 12.1 below the top, so the right and left verticals both run from the
                        ' grid top down to 12.1 below it.
                        line_d = New Line(point_end2, point_selected_10)
                        line_d.SetDatabaseDefaults(acCurDb1)
                        line_d.Visible = True

                        line_d.Layer = lejer
                        line_d.ColorIndex = 50
                        acBlkTblRec4.AppendEntity(line_d)
                        acTrans1.AddNewlyCreatedDBObject(line_d, True)

                        rbList0.SetValue(New TypedValue(1000, ""), 1)
                        rbList0.SetValue(New TypedValue(1000, ""), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        line_d.XData = xRecord

                        line_m11 = New Line(line_start2, point_end_10)
                        line_m11.SetDatabaseDefaults(acCurDb1)
                        line_m11.Visible = True

                        line_m11.Layer = lejer
                        line_m11.ColorIndex = 50
                        acBlkTblRec4.AppendEntity(line_m11)
                        acTrans1.AddNewlyCreatedDBObject(line_m11, True)

                        rbList0.SetValue(New TypedValue(1000, ""), 1)
                        rbList0.SetValue(New TypedValue(1000, ""), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        line_m11.XData = xRecord

                    End If

                Next

                'PODUDARANJE

                Dim RTN_OTOK_stanicenje As Double
                ' RTN_OTOK_stanicenje holds the current column's station relative to the first
                ' column. It is reset again before the pipe loop so that loop can rebuild the same
                ' values.
                RTN_OTOK_stanicenje = 0
                Dim point_TKN1 As Point3d
                Dim MOJ_ROSE_EL As Integer
                ' Each column's labels sit in fixed rows, measured down from the grid top: TKN and
                ' TKU at 5.2, KTDIL and KTDID at 6.5, TDIL and TDID at 7.8, TDI at 9.1, TKT at
                ' 10.4 and the station at 11.7. Column 0 is handled separately because it has no
                ' incoming pipe.
                For MOJ_ROSE_EL = 0 To broj_min_stupaca - 1
                    If MOJ_ROSE_EL = 0 Then
                        ' A column's x is line_start2.X + 2 + station / skala. The same 2-unit
                        ' margin is added on the right of the grid.
                        point_TKN1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + 0.65 - 5.2, line_start2.Z)

                        Dim pnt1 As Point3d
                        Dim pnt2 As Point3d

                        ' Row labels sit at 0.65 minus the row offset minus 0.1, which centres
                        ' them in the row band. For row 5.2 the band runs from -4.1 to -5.2 and
                        ' the text lands at -4.65.
                        pnt1 = New Point3d(point_TKN1.X - 0.2, point_TKN1.Y - 0.1, 0)
                        ' TKN and TKU share row 5.2. TKN sits 0.2 left of the column line and TKU
                        ' 0.2 right of it, so the two levels flank the station line.
                        pnt2 = New Point3d(point_TKN1.X + 0.2, point_TKN1.Y - 0.1, 0)

                        Dim mtext As DBText = New DBText
                        mtext.SetDatabaseDefaults(acCurDb1)
                        mtext.HorizontalMode = TextHorizontalMode.TextMid
                        mtext.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext.AlignmentPoint = pnt1
                        mtext.Rotation = c_radian
                        mtext.Height = 0.2
                        mtext.WidthFactor = 0.8

                        ' CDbl reads the stored level with the current culture, which the
                        ' separator rewrite above already matched. "0.00" then prints two
                        ' decimals, so 101.2 shows as 101.20.
                        mtext.TextString = Format(CDbl(int_NIVELTE_izvodjac(MOJ_ROSE_EL)), "0.00")
                        mtext.Layer = lejer
                        ' Colour 1 marks the TKN level and, in later columns, the left-hand depth
                        ' and level labels that depend on it.
                        mtext.ColorIndex = 1
                        acBlkTblRec4.AppendEntity(mtext)
                        acTrans1.AddNewlyCreatedDBObject(mtext, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        ' The item code in slot 2 names which label this is. Together with the
                        ' manhole name in slot 1, it identifies one label of one manhole among all
                        ' entities carrying lejer & "_P".
                        rbList0.SetValue(New TypedValue(1000, "TKN"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext.XData = xRecord

                        Dim naziv_regapp As String = int_naziv_izvodjac(MOJ_ROSE_EL)
                        Dim acRegAppTbl_naziv As RegAppTable
                        ' The manhole's name is registered as an application so it can head its
                        ' own xdata entry on every label and line of this column.
                        acRegAppTbl_naziv = acTrans1.GetObject(acCurDb1.RegAppTableId, OpenMode.ForRead)
                        If acRegAppTbl_naziv.Has(naziv_regapp) = False Then
                            acRegAppTbl_naziv.UpgradeOpen()
                            Dim acRegAppTblRec_naziv As RegAppTableRecord
                            acRegAppTblRec_naziv = New RegAppTableRecord
                            acRegAppTblRec_naziv.Name = naziv_regapp
                            acRegAppTbl_naziv.Add(acRegAppTblRec_naziv)
                            acTrans1.AddNewlyCreatedDBObject(acRegAppTblRec_naziv, True)
                        End If
                        Dim rbList_naziv As TypedValue() = New TypedValue(1) {}
                        rbList_naziv.SetValue(New TypedValue(1001, naziv_regapp), 0)
                        ' The data stored under the name application is the name itself.
                        rbList_naziv.SetValue(New TypedValue(1000, naziv_regapp), 1)
                        Dim xRecord_naziv As ResultBuffer = New ResultBuffer(rbList_naziv)
                        ' Assigning XData replaces only the application data named in the buffer.
                        ' This therefore adds a second set under the object's own name next to the
                        ' lejer & "_P" tag set just above, rather than removing it. The name must
                        ' first be registered as an application, which the block above does.
                        mtext.XData = xRecord_naziv

                        Dim mtext_TKU As DBText = New DBText
                        mtext_TKU.SetDatabaseDefaults(acCurDb1)
                        mtext_TKU.HorizontalMode = TextHorizontalMode.TextMid
                        mtext_TKU.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext_TKU.AlignmentPoint = pnt2
                        mtext_TKU.Rotation = c_radian
                        mtext_TKU.Height = 0.2
                        mtext_TKU.WidthFactor = 0.8

                        ' The TKU level comes from podatak_23, or from its entry for this channel
                        ' when several channels are listed.
                        mtext_TKU.TextString = Format(CDbl(int_PL_izvodjac(MOJ_ROSE_EL)), "0.00")
                        mtext_TKU.Layer = lejer
                        ' Colour 5 marks TKU and the right-hand depth and level labels that depend
                        ' on it.
                        mtext_TKU.ColorIndex = 5
                        acBlkTblRec4.AppendEntity(mtext_TKU)
                        acTrans1.AddNewlyCreatedDBObject(mtext_TKU, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "TKU"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext_TKU.XData = xRecord

                        ' The same xRecord_naziv buffer is assigned to each label of this column,
                        ' so all of them carry an identical name entry.
                        mtext_TKU.XData = xRecord_naziv

                        Dim point_selected2 As Point3d
                        ' The TKT ground label goes in row 10.4. In column 0 the literal index 0
                        ' used below equals MOJ_ROSE_EL.
                        point_selected2 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + 0.65 - 10.4 - 0.1, line_start2.Z)

                        Dim mtext2 As DBText = New DBText
                        mtext2.SetDatabaseDefaults(acCurDb1)
                        mtext2.HorizontalMode = TextHorizontalMode.TextMid
                        mtext2.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext2.AlignmentPoint = point_selected2
                        mtext2.Rotation = c_radian
                        mtext2.Height = 0.2
                        mtext2.WidthFactor = 0.8

                        mtext2.TextString = Format(CDbl(int_teren_izvodjac(0)), "0.00")
                        mtext2.Layer = lejer
                        ' Colour 3 marks the ground values, the same colour as the TER ground line
                        ' drawn in the pipe loop.
                        mtext2.ColorIndex = 3
                        acBlkTblRec4.AppendEntity(mtext2)
                        acTrans1.AddNewlyCreatedDBObject(mtext2, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "TKT"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext2.XData = xRecord

                        mtext2.XData = xRecord_naziv

                        Dim point_selected As Point3d
                        ' The TDI depth label goes in row 9.1, centred on the column line.
                        point_selected = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + 0.65 - 9.1 - 0.1, line_start2.Z)

                        Dim mtext1 As DBText = New DBText
                        mtext1.SetDatabaseDefaults(acCurDb1)
                        mtext1.HorizontalMode = TextHorizontalMode.TextMid
                        mtext1.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext1.AlignmentPoint = point_selected
                        mtext1.Rotation = c_radian
                        mtext1.Height = 0.2
                        mtext1.WidthFactor = 0.8

                        Dim pom_za_provjeru As Boolean = True
                        ' InStr returns 0 when ";" is absent, and only then is the depth text
                        ' shown.
                        If InStr(1, IME_LOOP(MOJ_ROSE_EL), ";", CompareMethod.Binary) = 0 Then
                            pom_za_provjeru = True
                        Else
                            pom_za_provjeru = False
                        End If
                        mtext1.Visible = pom_za_provjeru
                        ' Depth to the bottom level is ground minus podatak_24; 103.50 and 100.90
                        ' give 2.60. This text is hidden together with the side lines when
                        ' IME_LOOP holds ";".
                        mtext1.TextString = Math.Round(int_teren_izvodjac(0) - int_dno_izvodjac(0), 2)
                        ' Math.Round produces a number that becomes text when assigned. CDbl reads
                        ' it back and Format pads it, so 2.6 becomes "2.60".
                        mtext1.TextString = Format(CDbl(mtext1.TextString), "0.00")
                        mtext1.Layer = lejer
                        ' Colour 111 marks the depth, station and name texts and the side lines.
                        mtext1.ColorIndex = 111
                        acBlkTblRec4.AppendEntity(mtext1)
                        acTrans1.AddNewlyCreatedDBObject(mtext1, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "TDI"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext1.XData = xRecord

                        mtext1.XData = xRecord_naziv

                        ' int_PL(1) and int_SLOPE(1) are the first pipe's ID/OD setting and value.
                        ' They go into tag slots 4 and 5 of both right-hand labels.
                        Dim pom_PL_cijevi As String = int_PL(1)
                        Dim pom_SLOPE_cijevi As String = int_SLOPE(1)

                        Dim point_selected2_2 As Point3d
                        ' The right-hand depth label sits 0.2 right of the column line in row 7.8.
                        ' Column 0 has no left-hand one.
                        point_selected2_2 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala + 0.2, line_start2.Y + 0.65 - 7.800000000000001 - 0.1, line_start2.Z)

                        Dim mtext2_2 As DBText = New DBText
                        mtext2_2.SetDatabaseDefaults(acCurDb1)
                        mtext2_2.HorizontalMode = TextHorizontalMode.TextMid
                        mtext2_2.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext2_2.AlignmentPoint = point_selected2_2
                        mtext2_2.Rotation = c_radian
                        mtext2_2.Height = 0.2
                        mtext2_2.WidthFactor = 0.8

                        ' The first column has no incoming pipe, so only the right-hand depth and
                        ' level at +0.2 are drawn. They are taken from TKU and from the first pipe
                        ' at list position 1.
                        mtext2_2.TextString = Math.Round(int_teren_izvodjac(0) - int_PL_izvodjac(0) + d_iskopa + pom_SLOPE_cijevi * 0.001, 2)
                        mtext2_2.TextString = Format(CDbl(mtext2_2.TextString), "0.00")
                        mtext2_2.Layer = lejer
                        mtext2_2.ColorIndex = 5
                        acBlkTblRec4.AppendEntity(mtext2_2)
                        acTrans1.AddNewlyCreatedDBObject(mtext2_2, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "TDID"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        ' Slots 4 and 5 carry the outgoing pipe's ID/OD setting and int_SLOPE
                        ' value, so the label keeps the inputs that went into its number.
                        rbList0.SetValue(New TypedValue(1000, pom_PL_cijevi), 4)
                        rbList0.SetValue(New TypedValue(1000, pom_SLOPE_cijevi), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext2_2.XData = xRecord

                        mtext2_2.XData = xRecord_naziv

                        Dim point_selected2_3 As Point3d
                        ' The right-hand level label goes in row 6.5.
                        point_selected2_3 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala + 0.2, line_start2.Y + 0.65 - 6.5 - 0.1, line_start2.Z)

                        Dim mtext2_3 As DBText = New DBText
                        mtext2_3.SetDatabaseDefaults(acCurDb1)
                        mtext2_3.HorizontalMode = TextHorizontalMode.TextMid
                        mtext2_3.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext2_3.AlignmentPoint = point_selected2_3
                        mtext2_3.Rotation = c_radian
                        mtext2_3.Height = 0.2
                        mtext2_3.WidthFactor = 0.8

                        ' The level is TKU minus d_iskopa minus the int_SLOPE value times 0.001.
                        ' TKU 100.50, d_iskopa 0.15 and a value of 30 give 100.32. The depth label
                        ' above then equals ground minus 100.32 for the same inputs.
                        mtext2_3.TextString = Math.Round(int_PL_izvodjac(0) - d_iskopa - pom_SLOPE_cijevi * 0.001, 2)
                        mtext2_3.TextString = Format(CDbl(mtext2_3.TextString), "0.00")
                        mtext2_3.Layer = lejer
                        mtext2_3.ColorIndex = 5
                        acBlkTblRec4.AppendEntity(mtext2_3)
                        acTrans1.AddNewlyCreatedDBObject(mtext2_3, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "KTDID"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, pom_PL_cijevi), 4)
                        rbList0.SetValue(New TypedValue(1000, pom_SLOPE_cijevi), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext2_3.XData = xRecord

                        mtext2_3.XData = xRecord_naziv

                        Dim point_selected2_1 As Point3d
                        ' The stationing row subtracts 0.2 instead of 0.1 because the last band is
                        ' 1.5 high. Between -10.6 and -11.9 the centre is -11.25.
                        point_selected2_1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + 0.65 - 11.700000000000001 - 0.2, line_start2.Z)

                        Dim promil_promil As Double
                        ' The first column's station is always "0", so it prints "0+000.00".
                        promil_promil = int_PROFIL_izvodjac(0)

                        Dim promil_cijeli As String = "0"
                        Dim promil_decimale As String = "0"

                        ' Station text is whole thousands, then "+", then the remainder padded to
                        ' three integer digits. 1234.5 gives "1+234.50" and 45.2 gives "0+045.20".
                        ' Both branches build the text the same way.
                        If Math.Truncate(promil_promil / 1000) = 0 Then
                            promil_cijeli = "0"
                            promil_decimale = Math.Round((promil_promil Mod 1000), 2)
                            promil_decimale = Format((promil_promil Mod 1000), "000.00")
                        Else
                            ' Truncate gives a whole Double that becomes text when assigned, so
                            ' 1234.5 / 1000 gives "1".
                            promil_cijeli = Math.Truncate(promil_promil / 1000)
                            promil_decimale = Math.Round((promil_promil Mod 1000), 2)
                            promil_decimale = Format((promil_promil Mod 1000), "000.00")
                        End If

                        Dim mtext7 As DBText = New DBText
                        mtext7.SetDatabaseDefaults(acCurDb1)
                        mtext7.HorizontalMode = TextHorizontalMode.TextMid
                        mtext7.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext7.AlignmentPoint = point_selected2_1
                        mtext7.Rotation = c_radian
                        mtext7.Height = 0.2
                        mtext7.WidthFactor = 0.8

                        mtext7.TextString = promil_cijeli & "+" & promil_decimale

                        mtext7.Layer = lejer
                        mtext7.ColorIndex = 111
                        acBlkTblRec4.AppendEntity(mtext7)
                        acTrans1.AddNewlyCreatedDBObject(mtext7, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        ' TST marks the station text. Its row is the taller bottom band of the
                        ' grid.
                        rbList0.SetValue(New TypedValue(1000, "TST"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext7.XData = xRecord

                        mtext7.XData = xRecord_naziv

                        Dim logic_Visible As Boolean
                        logic_Visible = True

                        If InStr(1, IME_LOOP(MOJ_ROSE_EL), ";", CompareMethod.Binary) = 0 Then
                            logic_Visible = True
                        Else
                            logic_Visible = False
                        End If

                        ' A ";" in the manhole's IME_LOOP value (podatak_30) hides its depth text
                        ' and side lines. It also passes FIXEDFIRST or FIXEDLAST to the KOTA_
                        ' routines for the end columns. With a single column FIXEDLAST wins,
                        ' because it is set second.
                        Dim poseban_prikaz As String
                        poseban_prikaz = ""
                        If InStr(1, IME_LOOP(MOJ_ROSE_EL), ";", CompareMethod.Binary) = 0 Then
                            poseban_prikaz = ""
                        Else
                            If MOJ_ROSE_EL = 0 Then poseban_prikaz = "FIXEDFIRST"
                            If MOJ_ROSE_EL = broj_min_stupaca - 1 Then poseban_prikaz = "FIXEDLAST"
                        End If

                        Dim TKT1 As Point3d
                        ' Elevations are not scaled by skala. A level is drawn at its value minus
                        ' int_kote above line_start2, so with int_kote 100 a ground level of 103.5
                        ' sits 3.5 units above the grid top.
                        TKT1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + int_dno_izvodjac(MOJ_ROSE_EL) - int_kote, line_start2.Z)

                        ' Each KOTA_ routine receives a point at the column's x, the manhole name,
                        ' the visibility and the end-column flag. KOTA_DNA gets the bottom level,
                        ' KOTA_ULJEVA the TKU level, KOTA_IZLJEVA the TKN level and KOTA_TERENA
                        ' the ground level.
                        KOTA_DNA(TKT1, int_naziv_izvodjac(MOJ_ROSE_EL), logic_Visible, poseban_prikaz)

                        Dim TKU1 As Point3d
                        TKU1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + int_PL_izvodjac(MOJ_ROSE_EL) - int_kote, line_start2.Z)

                        KOTA_ULJEVA(TKU1, int_naziv_izvodjac(MOJ_ROSE_EL), logic_Visible, poseban_prikaz)

                        Dim TKN1_VAR As Point3d
                        TKN1_VAR = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + int_NIVELTE_izvodjac(MOJ_ROSE_EL) - int_kote, line_start2.Z)

                        KOTA_IZLJEVA(TKN1_VAR, int_naziv_izvodjac(MOJ_ROSE_EL), logic_Visible, poseban_prikaz)

                        Dim TKT11 As Point3d
                        TKT11 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + int_teren_izvodjac(MOJ_ROSE_EL) - int_kote, line_start2.Z)

                        KOTA_TERENA(TKT11, int_naziv_izvodjac(MOJ_ROSE_EL), logic_Visible, poseban_prikaz)

                        'prečka
                        Dim pnt_lijevo1 As Point3d
                        Dim pnt_lijevo2 As Point3d

                        pnt_lijevo1 = New Point3d(TKT1.X - 0.1, TKT1.Y, 0)
                        ' The two side lines run from the bottom point to 0.15 below ground, 0.1
                        ' either side of the column line. With int_kote 100, bottom 100.90 and
                        ' ground 103.50, they run from 0.90 to 3.35 above the grid top.
                        pnt_lijevo2 = New Point3d(TKT11.X - 0.1, TKT11.Y - 0.15, 0)

                        line_d = New Line(pnt_lijevo1, pnt_lijevo2)
                        line_d.SetDatabaseDefaults(acCurDb1)
                        line_d.Visible = True

                        line_d.Layer = lejer
                        line_d.ColorIndex = 111
                        acBlkTblRec4.AppendEntity(line_d)
                        acTrans1.AddNewlyCreatedDBObject(line_d, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "LLS"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        line_d.XData = xRecord

                        line_d.XData = xRecord_naziv
                        ' Visibility is set after tagging, so a hidden side line still carries
                        ' both entries.
                        line_d.Visible = logic_Visible

                        Dim pnt3 As Point3d
                        Dim pnt4 As Point3d

                        pnt3 = New Point3d(TKT1.X + 0.1, TKT1.Y, 0)
                        pnt4 = New Point3d(TKT11.X + 0.1, TKT11.Y - 0.15, 0)

                        line_d = New Line(pnt3, pnt4)
                        line_d.SetDatabaseDefaults(acCurDb1)
                        line_d.Visible = True

                        line_d.Layer = lejer
                        line_d.ColorIndex = 111
                        acBlkTblRec4.AppendEntity(line_d)
                        acTrans1.AddNewlyCreatedDBObject(line_d, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "DLS"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        line_d.XData = xRecord

                        line_d.XData = xRecord_naziv
                        line_d.Visible = logic_Visible

                        Dim pnva_lijeva1 As Point3d
                        Dim pnva_desna1 As Point3d

                        ' The station line runs from the 7.8 grid row up to the ground point.
                        pnva_lijeva1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y - 7.800000000000001, line_start2.Z)
                        pnva_desna1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, TKT11.Y, line_start2.Z)

                        line_d = New Line(pnva_lijeva1, pnva_desna1)
                        line_d.SetDatabaseDefaults(acCurDb1)
                        line_d.Visible = True
                        line_d.Layer = lejer
                        line_d.ColorIndex = 50

                        acBlkTblRec4.AppendEntity(line_d)
                        acTrans1.AddNewlyCreatedDBObject(line_d, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "SLS"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        line_d.XData = xRecord

                        line_d.XData = xRecord_naziv

                        ' The IME text starts 0.1 above the grid top at the column's x. It is
                        ' left-aligned and rotated so it reads upward, away from the grid.
                        Dim point_drugi_dio As Point3d = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + 0.1, 0)

                        Dim mtext112 As DBText = New DBText

                        mtext112.SetDatabaseDefaults(acCurDb1)
                        mtext112.HorizontalMode = TextHorizontalMode.TextLeft
                        mtext112.VerticalMode = TextVerticalMode.TextBottom
                        mtext112.AlignmentPoint = point_drugi_dio
                        mtext112.Rotation = c_radian
                        mtext112.Height = 0.3
                        mtext112.WidthFactor = 0.8

                        ' The text tagged IME shows podatak_5 of the manhole, written just above
                        ' the grid top.
                        mtext112.TextString = int_m_izvodjac(0)
                        mtext112.Layer = lejer
                        mtext112.ColorIndex = 111
                        acBlkTblRec4.AppendEntity(mtext112)
                        acTrans1.AddNewlyCreatedDBObject(mtext112, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "IME"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext112.XData = xRecord

                        mtext112.XData = xRecord_naziv

                    Else
                        ' Accumulating station differences gives this manhole's station relative
                        ' to the first column, whose station is always "0".
                        RTN_OTOK_stanicenje = RTN_OTOK_stanicenje + (int_PROFIL_izvodjac(MOJ_ROSE_EL) - int_PROFIL_izvodjac(MOJ_ROSE_EL - 1))

                        ' This uses the same rows as column 0, placed at the accumulated station
                        ' divided by skala.
                        point_TKN1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + 0.65 - 5.2, line_start2.Z)

                        Dim pnt1 As Point3d
                        Dim pnt2 As Point3d

                        pnt1 = New Point3d(point_TKN1.X - 0.2, point_TKN1.Y - 0.1, 0)
                        pnt2 = New Point3d(point_TKN1.X + 0.2, point_TKN1.Y - 0.1, 0)

                        Dim mtext As DBText = New DBText
                        mtext.SetDatabaseDefaults(acCurDb1)
                        mtext.HorizontalMode = TextHorizontalMode.TextMid
                        mtext.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext.AlignmentPoint = pnt1
                        mtext.Rotation = c_radian
                        mtext.Height = 0.2
                        mtext.WidthFactor = 0.8

                        mtext.TextString = Format(CDbl(int_NIVELTE_izvodjac(MOJ_ROSE_EL)), "0.00")
                        mtext.Layer = lejer
                        mtext.ColorIndex = 1
                        acBlkTblRec4.AppendEntity(mtext)
                        acTrans1.AddNewlyCreatedDBObject(mtext, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "TKN"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext.XData = xRecord

                        Dim naziv_regapp As String = int_naziv_izvodjac(MOJ_ROSE_EL)
                        Dim acRegAppTbl_naziv As RegAppTable
                        acRegAppTbl_naziv = acTrans1.GetObject(acCurDb1.RegAppTableId, OpenMode.ForRead)
                        If acRegAppTbl_naziv.Has(naziv_regapp) = False Then
                            acRegAppTbl_naziv.UpgradeOpen()
                            Dim acRegAppTblRec_naziv As RegAppTableRecord
                            acRegAppTblRec_naziv = New RegAppTableRecord
                            acRegAppTblRec_naziv.Name = naziv_regapp
                            acRegAppTbl_naziv.Add(acRegAppTblRec_naziv)
                            acTrans1.AddNewlyCreatedDBObject(acRegAppTblRec_naziv, True)
                        End If
                        Dim rbList_naziv As TypedValue() = New TypedValue(1) {}
                        rbList_naziv.SetValue(New TypedValue(1001, naziv_regapp), 0)
                        rbList_naziv.SetValue(New TypedValue(1000, naziv_regapp), 1)
                        Dim xRecord_naziv As ResultBuffer = New ResultBuffer(rbList_naziv)
                        mtext.XData = xRecord_naziv

                        Dim mtext_TKU As DBText = New DBText
                        mtext_TKU.SetDatabaseDefaults(acCurDb1)
                        mtext_TKU.HorizontalMode = TextHorizontalMode.TextMid
                        mtext_TKU.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext_TKU.AlignmentPoint = pnt2
                        mtext_TKU.Rotation = c_radian
                        mtext_TKU.Height = 0.2
                        mtext_TKU.WidthFactor = 0.8

                        mtext_TKU.TextString = Format(CDbl(int_PL_izvodjac(MOJ_ROSE_EL)), "0.00")
                        mtext_TKU.Layer = lejer
                        mtext_TKU.ColorIndex = 5
                        acBlkTblRec4.AppendEntity(mtext_TKU)
                        acTrans1.AddNewlyCreatedDBObject(mtext_TKU, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "TKU"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext_TKU.XData = xRecord

                        mtext_TKU.XData = xRecord_naziv

                        Dim point_selected2 As Point3d
                        point_selected2 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + 0.65 - 10.4 - 0.1, line_start2.Z)

                        Dim mtext2 As DBText = New DBText
                        mtext2.SetDatabaseDefaults(acCurDb1)
                        mtext2.HorizontalMode = TextHorizontalMode.TextMid
                        mtext2.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext2.AlignmentPoint = point_selected2
                        mtext2.Rotation = c_radian
                        mtext2.Height = 0.2
                        mtext2.WidthFactor = 0.8

                        ' Here the ground value is read at the column index, MOJ_ROSE_EL.
                        mtext2.TextString = Format(CDbl(int_teren_izvodjac(MOJ_ROSE_EL)), "0.00")
                        mtext2.Layer = lejer
                        mtext2.ColorIndex = 3
                        acBlkTblRec4.AppendEntity(mtext2)
                        acTrans1.AddNewlyCreatedDBObject(mtext2, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "TKT"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext2.XData = xRecord

                        mtext2.XData = xRecord_naziv

                        Dim point_selected As Point3d
                        point_selected = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + 0.65 - 9.1 - 0.1, line_start2.Z)

                        Dim mtext1 As DBText = New DBText
                        mtext1.SetDatabaseDefaults(acCurDb1)
                        mtext1.HorizontalMode = TextHorizontalMode.TextMid
                        mtext1.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext1.AlignmentPoint = point_selected
                        mtext1.Rotation = c_radian
                        mtext1.Height = 0.2
                        mtext1.WidthFactor = 0.8

                        Dim pom_za_provjeru As Boolean = True
                        If InStr(1, IME_LOOP(MOJ_ROSE_EL), ";", CompareMethod.Binary) = 0 Then
                            pom_za_provjeru = True
                        Else
                            pom_za_provjeru = False
                        End If
                        mtext1.Visible = pom_za_provjeru
                        ' The depth for this column is its ground level minus its bottom level.
                        mtext1.TextString = Math.Round(int_teren_izvodjac(MOJ_ROSE_EL) - int_dno_izvodjac(MOJ_ROSE_EL), 2)
                        mtext1.TextString = Format(CDbl(mtext1.TextString), "0.00")
                        mtext1.Layer = lejer
                        mtext1.ColorIndex = 111
                        acBlkTblRec4.AppendEntity(mtext1)
                        acTrans1.AddNewlyCreatedDBObject(mtext1, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "TDI"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext1.XData = xRecord

                        mtext1.XData = xRecord_naziv

                        ' The pipe entering column k sits at list position 2k - 1 and the one
                        ' leaving it at 2k + 1, following the even/odd layout read in. For column
                        ' 2 these are positions 3 and 5.
                        Dim pom_PL_cijevi As String = int_PL(MOJ_ROSE_EL * 2 - 1)
                        Dim pom_SLOPE_cijevi As String = int_SLOPE(MOJ_ROSE_EL * 2 - 1)

                        Dim point_TDIL As Point3d
                        ' The left-hand depth label sits 0.2 left of the column line, opposite the
                        ' TDID label.
                        point_TDIL = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala - 0.2, line_start2.Y + 0.65 - 7.800000000000001 - 0.1, line_start2.Z)

                        Dim mtext_TDIL As DBText = New DBText
                        mtext_TDIL.SetDatabaseDefaults(acCurDb1)
                        mtext_TDIL.HorizontalMode = TextHorizontalMode.TextMid
                        mtext_TDIL.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext_TDIL.AlignmentPoint = point_TDIL
                        mtext_TDIL.Rotation = c_radian
                        mtext_TDIL.Height = 0.2
                        mtext_TDIL.WidthFactor = 0.8

                        ' Depth is ground minus level plus d_iskopa plus the pipe's int_SLOPE
                        ' value times 0.001. With ground 103.50, level 101.20, d_iskopa 0.10 and
                        ' value 20, this gives 2.42. The matching level label below shows 101.08,
                        ' so before rounding the two always add back up to the ground level. Left
                        ' labels (-0.2, colour 1) use the incoming pipe and TKN. Right labels
                        ' (+0.2, colour 5) use the outgoing pipe and TKU.
                        mtext_TDIL.TextString = Math.Round(int_teren_izvodjac(MOJ_ROSE_EL) - int_NIVELTE_izvodjac(MOJ_ROSE_EL) + d_iskopa + pom_SLOPE_cijevi * 0.001, 2)
                        mtext_TDIL.TextString = Format(CDbl(mtext_TDIL.TextString), "0.00")
                        mtext_TDIL.Layer = lejer
                        mtext_TDIL.ColorIndex = 1
                        acBlkTblRec4.AppendEntity(mtext_TDIL)
                        acTrans1.AddNewlyCreatedDBObject(mtext_TDIL, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "TDIL"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, pom_PL_cijevi), 4)
                        rbList0.SetValue(New TypedValue(1000, pom_SLOPE_cijevi), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext_TDIL.XData = xRecord

                        mtext_TDIL.XData = xRecord_naziv

                        ' The last column has no outgoing pipe, so its right-hand depth and level
                        ' labels are not drawn. Index 2k + 1 would lie past the list.
                        If MOJ_ROSE_EL <> broj_min_stupaca - 1 Then
                            ' The outgoing pipe sits at list position 2k + 1, so column 1 reads
                            ' position 3.
                            Dim pom_PL_desno As String = int_PL(MOJ_ROSE_EL * 2 + 1)
                            Dim pom_SLOPE_desno As String = int_SLOPE(MOJ_ROSE_EL * 2 + 1)

                            Dim point_selected2_2 As Point3d
                            point_selected2_2 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala + 0.2, line_start2.Y + 0.65 - 7.800000000000001 - 0.1, line_start2.Z)

                            Dim mtext2_2 As DBText = New DBText
                            mtext2_2.SetDatabaseDefaults(acCurDb1)
                            mtext2_2.HorizontalMode = TextHorizontalMode.TextMid
                            mtext2_2.VerticalMode = TextVerticalMode.TextVerticalMid
                            mtext2_2.AlignmentPoint = point_selected2_2
                            mtext2_2.Rotation = c_radian
                            mtext2_2.Height = 0.2
                            mtext2_2.WidthFactor = 0.8

                            ' The right-hand depth uses TKU and the outgoing pipe. Ground 103.50,
                            ' TKU 101.15, d_iskopa 0.10 and a value of 0 give 2.45.
                            mtext2_2.TextString = Math.Round(int_teren_izvodjac(MOJ_ROSE_EL) - int_PL_izvodjac(MOJ_ROSE_EL) + d_iskopa + pom_SLOPE_desno * 0.001, 2)
                            mtext2_2.TextString = Format(CDbl(mtext2_2.TextString), "0.00")
                            mtext2_2.Layer = lejer
                            mtext2_2.ColorIndex = 5
                            acBlkTblRec4.AppendEntity(mtext2_2)
                            acTrans1.AddNewlyCreatedDBObject(mtext2_2, True)

                            'PODUDARANJE
                            rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                            rbList0.SetValue(New TypedValue(1000, "TDID"), 2)
                            rbList0.SetValue(New TypedValue(1000, ""), 3)
                            rbList0.SetValue(New TypedValue(1000, pom_PL_desno), 4)
                            rbList0.SetValue(New TypedValue(1000, pom_SLOPE_desno), 5)
                            rbList0.SetValue(New TypedValue(1000, ""), 6)
                            xRecord = New ResultBuffer(rbList0)
                            mtext2_2.XData = xRecord

                            mtext2_2.XData = xRecord_naziv
                        End If

                        Dim point_KTDIL As Point3d
                        ' KTDIL, the level that matches TDIL, sits in row 6.5 to the left.
                        point_KTDIL = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala - 0.2, line_start2.Y + 0.65 - 6.5 - 0.1, line_start2.Z)

                        Dim mtext_KTDIL As DBText = New DBText
                        mtext_KTDIL.SetDatabaseDefaults(acCurDb1)
                        mtext_KTDIL.HorizontalMode = TextHorizontalMode.TextMid
                        mtext_KTDIL.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext_KTDIL.AlignmentPoint = point_KTDIL
                        mtext_KTDIL.Rotation = c_radian
                        mtext_KTDIL.Height = 0.2
                        mtext_KTDIL.WidthFactor = 0.8

                        ' The level is TKN minus d_iskopa minus the incoming pipe's int_SLOPE
                        ' value times 0.001.
                        mtext_KTDIL.TextString = Math.Round(int_NIVELTE_izvodjac(MOJ_ROSE_EL) - d_iskopa - pom_SLOPE_cijevi * 0.001, 2)
                        mtext_KTDIL.TextString = Format(CDbl(mtext_KTDIL.TextString), "0.00")
                        mtext_KTDIL.Layer = lejer
                        mtext_KTDIL.ColorIndex = 1
                        acBlkTblRec4.AppendEntity(mtext_KTDIL)
                        acTrans1.AddNewlyCreatedDBObject(mtext_KTDIL, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "KTDIL"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, pom_PL_cijevi), 4)
                        rbList0.SetValue(New TypedValue(1000, pom_SLOPE_cijevi), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext_KTDIL.XData = xRecord

                        mtext_KTDIL.XData = xRecord_naziv

                        If MOJ_ROSE_EL <> broj_min_stupaca - 1 Then
                            Dim pom_PL_desno As String = int_PL(MOJ_ROSE_EL * 2 + 1)
                            Dim pom_SLOPE_desno As String = int_SLOPE(MOJ_ROSE_EL * 2 + 1)

                            Dim point_selected2_3 As Point3d
                            point_selected2_3 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala + 0.2, line_start2.Y + 0.65 - 6.5 - 0.1, line_start2.Z)

                            Dim mtext2_3 As DBText = New DBText
                            mtext2_3.SetDatabaseDefaults(acCurDb1)
                            mtext2_3.HorizontalMode = TextHorizontalMode.TextMid
                            mtext2_3.VerticalMode = TextVerticalMode.TextVerticalMid
                            mtext2_3.AlignmentPoint = point_selected2_3
                            mtext2_3.Rotation = c_radian
                            mtext2_3.Height = 0.2
                            mtext2_3.WidthFactor = 0.8

                            ' The right-hand level is TKU minus d_iskopa minus the outgoing pipe's
                            ' value times 0.001.
                            mtext2_3.TextString = Math.Round(int_PL_izvodjac(MOJ_ROSE_EL) - d_iskopa - pom_SLOPE_desno * 0.001, 2)
                            mtext2_3.TextString = Format(CDbl(mtext2_3.TextString), "0.00")
                            mtext2_3.Layer = lejer
                            mtext2_3.ColorIndex = 5
                            acBlkTblRec4.AppendEntity(mtext2_3)
                            acTrans1.AddNewlyCreatedDBObject(mtext2_3, True)

                            'PODUDARANJE
                            rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                            rbList0.SetValue(New TypedValue(1000, "KTDID"), 2)
                            rbList0.SetValue(New TypedValue(1000, ""), 3)
                            rbList0.SetValue(New TypedValue(1000, pom_PL_desno), 4)
                            rbList0.SetValue(New TypedValue(1000, pom_SLOPE_desno), 5)
                            rbList0.SetValue(New TypedValue(1000, ""), 6)
                            xRecord = New ResultBuffer(rbList0)
                            mtext2_3.XData = xRecord

                            mtext2_3.XData = xRecord_naziv
                        End If

                        Dim point_selected2_1 As Point3d
                        point_selected2_1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + 0.65 - 11.700000000000001 - 0.2, line_start2.Z)

                        Dim promil_promil As Double
                        ' Assigning the station string to a Double converts it with the current
                        ' culture.
                        promil_promil = int_PROFIL_izvodjac(MOJ_ROSE_EL)

                        Dim promil_cijeli As String = "0"
                        Dim promil_decimale As String = "0"

                        If Math.Truncate(promil_promil / 1000) = 0 Then
                            promil_cijeli = "0"
                            promil_decimale = Math.Round((promil_promil Mod 1000), 2)
                            promil_decimale = Format((promil_promil Mod 1000), "000.00")
                        Else
                            promil_cijeli = Math.Truncate(promil_promil / 1000)
                            promil_decimale = Math.Round((promil_promil Mod 1000), 2)
                            promil_decimale = Format((promil_promil Mod 1000), "000.00")
                        End If

                        Dim mtext7 As DBText = New DBText
                        mtext7.SetDatabaseDefaults(acCurDb1)
                        mtext7.HorizontalMode = TextHorizontalMode.TextMid
                        mtext7.VerticalMode = TextVerticalMode.TextVerticalMid
                        mtext7.AlignmentPoint = point_selected2_1
                        mtext7.Rotation = c_radian
                        mtext7.Height = 0.2
                        mtext7.WidthFactor = 0.8

                        ' A column at station 20 prints "0+020.00".
                        mtext7.TextString = promil_cijeli & "+" & promil_decimale

                        mtext7.Layer = lejer
                        mtext7.ColorIndex = 111
                        acBlkTblRec4.AppendEntity(mtext7)
                        acTrans1.AddNewlyCreatedDBObject(mtext7, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "TST"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext7.XData = xRecord

                        mtext7.XData = xRecord_naziv

                        Dim logic_Visible As Boolean
                        logic_Visible = True

                        If InStr(1, IME_LOOP(MOJ_ROSE_EL), ";", CompareMethod.Binary) = 0 Then
                            logic_Visible = True
                        Else
                            logic_Visible = False
                        End If

                        Dim poseban_prikaz As String
                        poseban_prikaz = ""
                        If InStr(1, IME_LOOP(MOJ_ROSE_EL), ";", CompareMethod.Binary) = 0 Then
                            poseban_prikaz = ""
                        Else
                            If MOJ_ROSE_EL = 0 Then poseban_prikaz = "FIXEDFIRST"
                            If MOJ_ROSE_EL = broj_min_stupaca - 1 Then poseban_prikaz = "FIXEDLAST"
                        End If

                        Dim TKT1 As Point3d
                        TKT1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + int_dno_izvodjac(MOJ_ROSE_EL) - int_kote, line_start2.Z)

                        KOTA_DNA(TKT1, int_naziv_izvodjac(MOJ_ROSE_EL), logic_Visible, poseban_prikaz)

                        Dim TKU1 As Point3d
                        TKU1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + int_PL_izvodjac(MOJ_ROSE_EL) - int_kote, line_start2.Z)

                        KOTA_ULJEVA(TKU1, int_naziv_izvodjac(MOJ_ROSE_EL), logic_Visible, poseban_prikaz)

                        Dim TKN1_VAR As Point3d
                        TKN1_VAR = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + int_NIVELTE_izvodjac(MOJ_ROSE_EL) - int_kote, line_start2.Z)

                        KOTA_IZLJEVA(TKN1_VAR, int_naziv_izvodjac(MOJ_ROSE_EL), logic_Visible, poseban_prikaz)

                        Dim TKT11 As Point3d
                        TKT11 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + int_teren_izvodjac(MOJ_ROSE_EL) - int_kote, line_start2.Z)

                        KOTA_TERENA(TKT11, int_naziv_izvodjac(MOJ_ROSE_EL), logic_Visible, poseban_prikaz)

                        'prečka
                        Dim pnt_lijevo1 As Point3d
                        Dim pnt_lijevo2 As Point3d

                        pnt_lijevo1 = New Point3d(TKT1.X - 0.1, TKT1.Y, 0)
                        pnt_lijevo2 = New Point3d(TKT11.X - 0.1, TKT11.Y - 0.15, 0)

                        line_d = New Line(pnt_lijevo1, pnt_lijevo2)
                        line_d.SetDatabaseDefaults(acCurDb1)
                        line_d.Visible = True

                        line_d.Layer = lejer
                        line_d.ColorIndex = 111
                        acBlkTblRec4.AppendEntity(line_d)
                        acTrans1.AddNewlyCreatedDBObject(line_d, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "LLS"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        line_d.XData = xRecord

                        line_d.XData = xRecord_naziv
                        line_d.Visible = logic_Visible

                        Dim pnt3 As Point3d
                        Dim pnt4 As Point3d

                        pnt3 = New Point3d(TKT1.X + 0.1, TKT1.Y, 0)
                        pnt4 = New Point3d(TKT11.X + 0.1, TKT11.Y - 0.15, 0)

                        line_d = New Line(pnt3, pnt4)
                        line_d.SetDatabaseDefaults(acCurDb1)
                        line_d.Visible = True

                        line_d.Layer = lejer
                        line_d.ColorIndex = 111
                        acBlkTblRec4.AppendEntity(line_d)
                        acTrans1.AddNewlyCreatedDBObject(line_d, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "DLS"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        line_d.XData = xRecord

                        line_d.XData = xRecord_naziv
                        line_d.Visible = logic_Visible

                        Dim pnva_lijeva1 As Point3d
                        Dim pnva_desna1 As Point3d

                        pnva_lijeva1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y - 7.800000000000001, line_start2.Z)
                        pnva_desna1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, TKT11.Y, line_start2.Z)

                        line_d = New Line(pnva_lijeva1, pnva_desna1)
                        line_d.SetDatabaseDefaults(acCurDb1)
                        line_d.Visible = True
                        line_d.Layer = lejer
                        line_d.ColorIndex = 50

                        acBlkTblRec4.AppendEntity(line_d)
                        acTrans1.AddNewlyCreatedDBObject(line_d, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "SLS"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        line_d.XData = xRecord

                        line_d.XData = xRecord_naziv

                        Dim point_drugi_dio As Point3d = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala, line_start2.Y + 0.1, 0)

                        Dim mtext112 As DBText = New DBText

                        mtext112.SetDatabaseDefaults(acCurDb1)
                        mtext112.HorizontalMode = TextHorizontalMode.TextLeft
                        mtext112.VerticalMode = TextVerticalMode.TextBottom
                        mtext112.AlignmentPoint = point_drugi_dio
                        mtext112.Rotation = c_radian
                        mtext112.Height = 0.3
                        mtext112.WidthFactor = 0.8

                        ' The IME text for later columns is podatak_5, read at the column index.
                        mtext112.TextString = int_m_izvodjac(MOJ_ROSE_EL)
                        mtext112.Layer = lejer
                        mtext112.ColorIndex = 111
                        acBlkTblRec4.AppendEntity(mtext112)
                        acTrans1.AddNewlyCreatedDBObject(mtext112, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(MOJ_ROSE_EL)), 1)
                        rbList0.SetValue(New TypedValue(1000, "IME"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        mtext112.XData = xRecord

                        mtext112.XData = xRecord_naziv
                    End If

                Next

                'SADA DONJE POMOĆNO

                Dim naziv_kanala As String = ""
                ' These are declared outside the pipe loop so the DN search can set them and the
                ' line and tag code after it can read them. The starting values apply only until
                ' the first match.
                Dim izvodjac_pad_kote_terena As Double = 0
                Dim izvodjac_pad_kote_terena_ELEV As String = "ID"
                Dim izvodjac_pad_kote_sub_dna_ELEV As String = "0"
                Dim promjer_cijevi As Double = 0
                ' Reset so the pipe loop rebuilds each station from 0.
                RTN_OTOK_stanicenje = 0
                Dim stanicenje_desno As Double = 0
                Dim stanicenje_lijevo As Double = 0

                Dim EL_2 As Integer
                ' Each pass draws the pipe between columns EL_2 - 1 and EL_2. With a single column
                ' the loop does not run, and no pipe is drawn.
                For EL_2 = 1 To broj_min_stupaca - 1
                    Dim dule_diona As Double
                    ' Half the pipe's station span in drawing units, used to place the length,
                    ' slope and DN labels mid-span. For stations 20 and 55 with skala 1 the span
                    ' is 35, and the labels sit 17.5 left of this manhole.
                    dule_diona = (int_PROFIL_izvodjac(EL_2) - int_PROFIL_izvodjac(EL_2 - 1)) / 2 * (1 / skala)

                    RTN_OTOK_stanicenje = RTN_OTOK_stanicenje + (int_PROFIL_izvodjac(EL_2) - int_PROFIL_izvodjac(EL_2 - 1))

                    ' Pipe labels are horizontal and centred mid-span: the length in row 1.3, the
                    ' slope in row 2.6 and DN in row 3.9. Unlike the column labels, they have no
                    ' -0.1 shift.
                    point_TKN1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala - dule_diona, line_start2.Y + 0.65 - 1.3, line_start2.Z)

                    Dim mtext3_3_3 As DBText = New DBText
                    mtext3_3_3.SetDatabaseDefaults(acCurDb1)
                    mtext3_3_3.HorizontalMode = TextHorizontalMode.TextMid
                    mtext3_3_3.VerticalMode = TextVerticalMode.TextVerticalMid
                    mtext3_3_3.AlignmentPoint = point_TKN1
                    mtext3_3_3.Rotation = 0
                    mtext3_3_3.Height = 0.2
                    mtext3_3_3.WidthFactor = 0.8

                    ' The length label shows the plain station difference, not divided by skala.
                    mtext3_3_3.TextString = int_PROFIL_izvodjac(EL_2) - int_PROFIL_izvodjac(EL_2 - 1)
                    ' Format pads the difference to two decimals, so a span of 35 shows as
                    ' "35.00".
                    mtext3_3_3.TextString = Format(CDbl(mtext3_3_3.TextString), "0.00")
                    mtext3_3_3.Layer = lejer
                    mtext3_3_3.ColorIndex = 111
                    acBlkTblRec4.AppendEntity(mtext3_3_3)
                    acTrans1.AddNewlyCreatedDBObject(mtext3_3_3, True)

                    'PODUDARANJE
                    rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(EL_2)), 1)
                    ' RIP carries the downstream manhole's name in slot 1, and so does the PC
                    ' label.
                    rbList0.SetValue(New TypedValue(1000, "RIP"), 2)
                    rbList0.SetValue(New TypedValue(1000, ""), 3)
                    rbList0.SetValue(New TypedValue(1000, ""), 4)
                    rbList0.SetValue(New TypedValue(1000, ""), 5)
                    rbList0.SetValue(New TypedValue(1000, ""), 6)
                    xRecord = New ResultBuffer(rbList0)
                    mtext3_3_3.XData = xRecord

                    Dim naziv_regapp2 As String = int_naziv_izvodjac(EL_2)
                    Dim acRegAppTbl2 As RegAppTable
                    acRegAppTbl2 = acTrans1.GetObject(acCurDb1.RegAppTableId, OpenMode.ForRead)
                    If acRegAppTbl2.Has(naziv_regapp2) = False Then
                        acRegAppTbl2.UpgradeOpen()
                        Dim acRegAppTblRec2 As RegAppTableRecord
                        acRegAppTblRec2 = New RegAppTableRecord
                        acRegAppTblRec2.Name = naziv_regapp2
                        acRegAppTbl2.Add(acRegAppTblRec2)
                        acTrans1.AddNewlyCreatedDBObject(acRegAppTblRec2, True)
                    End If
                    Dim rbList_rip As TypedValue() = New TypedValue(1) {}
                    rbList_rip.SetValue(New TypedValue(1001, naziv_regapp2), 0)
                    rbList_rip.SetValue(New TypedValue(1000, naziv_regapp2), 1)
                    Dim xRecord55 As ResultBuffer = New ResultBuffer(rbList_rip)
                    ' This is the entry under the downstream manhole's name. xRecord55 is assigned
                    ' again to the PC label.
                    mtext3_3_3.XData = xRecord55

                    point_TKN1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala - dule_diona, line_start2.Y + 0.65 - 2.6, line_start2.Z)

                    Dim promjer_cijevi2 As Double
                    ' Despite the name, this holds the station difference, which is the divisor of
                    ' the slope.
                    promjer_cijevi2 = int_PROFIL_izvodjac(EL_2) - int_PROFIL_izvodjac(EL_2 - 1)
                    'OVO JE PAD IZVOĐAČA OVDJE
                    Dim pad_cija_vrijednost2 As String
                    ' Slope in percent. It is 100 times the difference from the previous manhole's
                    ' TKU level (int_PL_izvodjac) to this manhole's TKN level
                    ' (int_NIVELTE_izvodjac), divided by the station difference and rounded to
                    ' round_posto digits. With 101.20 before, 100.85 here and 35 apart, the result
                    ' is -1. Two manholes at the same station give a zero divisor, and Double
                    ' division then yields an infinite or NaN value rather than an exception.
                    pad_cija_vrijednost2 = Math.Round(100 * CStr(int_NIVELTE_izvodjac(EL_2) - int_PL_izvodjac(EL_2 - 1)) / promjer_cijevi2, round_posto)

                    Dim mtext3_3 As DBText = New DBText
                    mtext3_3.SetDatabaseDefaults(acCurDb1)
                    mtext3_3.HorizontalMode = TextHorizontalMode.TextMid
                    mtext3_3.VerticalMode = TextVerticalMode.TextVerticalMid
                    mtext3_3.AlignmentPoint = point_TKN1
                    mtext3_3.Rotation = 0
                    mtext3_3.Height = 0.2
                    mtext3_3.WidthFactor = 0.8

                    ' Called once per pipe with the same layer suffix, so every pipe of this
                    ' profile gets the same sign treatment.
                    Dim flaj_kanala_uz As String = UTVRDIVANJE_FLIP_KANALA(dodatak_broj)

                    ' When UTVRDIVANJE_FLIP_KANALA returns "1" for the layer suffix, the sign is
                    ' reversed, so the -1 above is shown as 1.
                    If flaj_kanala_uz = "1" Then
                        Dim negativni_slope As Double
                        negativni_slope = pad_cija_vrijednost2 * (-1)
                        ' The string is read as a number, negated and turned back into text with
                        ' the current culture.
                        pad_cija_vrijednost2 = negativni_slope.ToString
                    End If

                    mtext3_3.TextString = pad_cija_vrijednost2
                    mtext3_3.Layer = lejer
                    mtext3_3.ColorIndex = 111
                    acBlkTblRec4.AppendEntity(mtext3_3)
                    acTrans1.AddNewlyCreatedDBObject(mtext3_3, True)

                    'PODUDARANJE
                    Dim naziv_me1 As String = ""

                    ' naziv_me1 is the previous manhole's name, stored in slot 3 of the PC tag.
                    If EL_2 > 0 Then naziv_me1 = int_naziv_izvodjac(EL_2 - 1)

                    rbList0.SetValue(New TypedValue(1000, int_naziv_izvodjac(EL_2)), 1)
                    rbList0.SetValue(New TypedValue(1000, "PC"), 2)
                    ' Slot 3 holds the upstream manhole's name, so the PC tag records both ends of
                    ' the pipe.
                    rbList0.SetValue(New TypedValue(1000, naziv_me1), 3)
                    rbList0.SetValue(New TypedValue(1000, ""), 4)
                    rbList0.SetValue(New TypedValue(1000, ""), 5)
                    rbList0.SetValue(New TypedValue(1000, ""), 6)
                    xRecord = New ResultBuffer(rbList0)
                    mtext3_3.XData = xRecord

                    mtext3_3.XData = xRecord55

                    Dim ime_slope_cijev As Double
                    ' Captures the signed, rounded slope before the variable is reused for the DN
                    ' text. promjeni_podatke_CIJEVI_object_ID and
                    ' promjeni_podatke_tekst_CIJEVI_OBJECT_ID receive this same number that the PC
                    ' label shows.
                    ime_slope_cijev = pad_cija_vrijednost2

                    point_TKN1 = New Point3d(line_start2.X + 2 + (RTN_OTOK_stanicenje) * 1 / skala - dule_diona, line_start2.Y + 0.65 - 3.9000000000000004, line_start2.Z)

                    ' Cleared so that, when no list name matches, the DN label is drawn empty.
                    pad_cija_vrijednost2 = ""

                    'AKO ZELI PROMIJENITI SLOPE OVDJE NEK PROMIJENI
                    Dim xy2 As Integer
                    ' Finds this column's manhole in the full list. The entry before it, at xy2 -
                    ' 1, is the pipe that ends at this manhole, so the manhole can never be at
                    ' position 0 here. The search covers only the first brojac_stupaca positions,
                    ' the count of matched entries. If the name is not found, naziv_kanala,
                    ' promjer_cijevi and the ID/OD values keep what the previous pipe set. If a
                    ' name occurs more than once, the last match wins.
                    For xy2 = 0 To brojac_stupaca - 1
                        ' The names are compared exactly and case-sensitively.
                        If int_naziv_izvodjac(EL_2) = int_naziv(xy2) Then
                            ' For "300" the label reads "DN300".
                            pad_cija_vrijednost2 = "DN" & int_NIVELTE(xy2 - 1)
                            ' The DN value times 0.001 is the pipe height added above the invert,
                            ' so "300" gives 0.3. CDec reads the string with the current culture,
                            ' which the earlier separator rewrite matches.
                            If int_NIVELTE(xy2 - 1) <> "" Then promjer_cijevi = CDec(int_NIVELTE(xy2 - 1)) * 0.001 Else promjer_cijevi = 0
                            ' The pipe's name is taken from the slot before the manhole. It tags
                            ' the TDN label and every pipe line below.
                            naziv_kanala = int_naziv(xy2 - 1)
                            If int_NIVELTE(xy2 - 1) <> "" Then
                                ' Assigning the DN string to a Double converts it with the current
                                ' culture. Slot 3 of the pipe line tags later writes it back as
                                ' text.
                                izvodjac_pad_kote_terena = int_NIVELTE(xy2 - 1)
                                izvodjac_pad_kote_terena_ELEV = int_PL(xy2 - 1)
                                izvodjac_pad_kote_sub_dna_ELEV = int_SLOPE(xy2 - 1)
                            Else
                                izvodjac_pad_kote_terena = 0
                                izvodjac_pad_kote_terena_ELEV = "ID"
                                izvodjac_pad_kote_sub_dna_ELEV = "0"
                            End If

                            ' LISTA_OBJECT_ID.Item(xy2 - 1) is Null when no entity matched that
                            ' pipe's name.
                            promjeni_podatke_CIJEVI_object_ID(naziv_kanala, ime_slope_cijev, lejer, LISTA_OBJECT_ID.Item(xy2 - 1))
                            ' Item(xy2 - 1) needs at least xy2 entries, so the pipe's text is
                            ' updated only when LISTA_PAD_OB_ID is long enough.
                            If LISTA_PAD_OB_ID.Count >= xy2 Then
                                promjeni_podatke_tekst_CIJEVI_OBJECT_ID(naziv_kanala, ime_slope_cijev, lejer & "_T_CIJEVI", LISTA_PAD_OB_ID.Item(xy2 - 1))
                            End If
                        End If
                    Next

                    Dim mtext3 As DBText = New DBText
                    mtext3.SetDatabaseDefaults(acCurDb1)
                    mtext3.HorizontalMode = TextHorizontalMode.TextMid
                    mtext3.VerticalMode = TextVerticalMode.TextVerticalMid
                    mtext3.AlignmentPoint = point_TKN1
                    mtext3.Rotation = 0
                    mtext3.Height = 0.2
                    mtext3.WidthFactor = 0.8

                    mtext3.TextString = pad_cija_vrijednost2
                    mtext3.Layer = lejer
                    mtext3.ColorIndex = 111
                    acBlkTblRec4.AppendEntity(mtext3)
                    acTrans1.AddNewlyCreatedDBObject(mtext3, True)

                    'PODUDARANJE
                    rbList0.SetValue(New TypedValue(1000, naziv_kanala), 1)
                    ' TDN carries the pipe's name rather than a manhole's, with its ID/OD setting
                    ' and value in slots 4 and 5.
                    rbList0.SetValue(New TypedValue(1000, "TDN"), 2)
                    rbList0.SetValue(New TypedValue(1000, ""), 3)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_terena_ELEV), 4)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_sub_dna_ELEV), 5)
                    rbList0.SetValue(New TypedValue(1000, ""), 6)
                    xRecord = New ResultBuffer(rbList0)
                    mtext3.XData = xRecord

                    Dim naziv_regapp3 As String = naziv_kanala
                    Dim acRegAppTbl3 As RegAppTable
                    acRegAppTbl3 = acTrans1.GetObject(acCurDb1.RegAppTableId, OpenMode.ForRead)
                    ' The pipe's name is registered like the manhole names, so the pipe lines can
                    ' carry their own entry.
                    If acRegAppTbl3.Has(naziv_regapp3) = False Then
                        acRegAppTbl3.UpgradeOpen()
                        Dim acRegAppTblRec3 As RegAppTableRecord
                        acRegAppTblRec3 = New RegAppTableRecord
                        acRegAppTblRec3.Name = naziv_regapp3
                        acRegAppTbl3.Add(acRegAppTblRec3)
                        acTrans1.AddNewlyCreatedDBObject(acRegAppTblRec3, True)
                    End If
                    Dim rbList_kanal As TypedValue() = New TypedValue(1) {}
                    rbList_kanal.SetValue(New TypedValue(1001, naziv_regapp3), 0)
                    rbList_kanal.SetValue(New TypedValue(1000, naziv_regapp3), 1)
                    Dim xRecord_kanal As ResultBuffer = New ResultBuffer(rbList_kanal)
                    mtext3.XData = xRecord_kanal

                    ' stanicenje_lijevo and stanicenje_desno are the stations of the pipe's two
                    ' ends, measured from the first manhole. For stations 0, 20 and 55, the second
                    ' pipe runs from 20 to 55.
                    If EL_2 = 1 Then
                        stanicenje_lijevo = 0
                    Else
                        ' Adds the previous span, so stanicenje_lijevo trails stanicenje_desno by
                        ' one pipe.
                        stanicenje_lijevo = stanicenje_lijevo + (int_PROFIL_izvodjac(EL_2 - 1) - int_PROFIL_izvodjac(EL_2 - 2))
                    End If
                    stanicenje_desno = stanicenje_desno + (int_PROFIL_izvodjac(EL_2) - int_PROFIL_izvodjac(EL_2 - 1))

                    Dim TKT16 As Point3d
                    ' TKT16 starts the pipe at the previous manhole's TKU level, and TKT162 ends
                    ' it at this manhole's TKN level. Both are measured from the grid top, less
                    ' int_kote.
                    TKT16 = New Point3d(line_start2.X + 2 + stanicenje_lijevo * 1 / skala, line_start2.Y + int_PL_izvodjac(EL_2 - 1) - int_kote, line_start2.Z)

                    Dim TKT162 As Point3d
                    TKT162 = New Point3d(line_start2.X + 2 + stanicenje_desno * 1 / skala, line_start2.Y + int_NIVELTE_izvodjac(EL_2) - int_kote, line_start2.Z)

                    line_d = New Line(TKT16, TKT162)
                    line_d.SetDatabaseDefaults(acCurDb1)
                    line_d.Visible = True

                    line_d.Layer = lejer
                    acBlkTblRec4.AppendEntity(line_d)
                    acTrans1.AddNewlyCreatedDBObject(line_d, True)

                    'PODUDARANJE
                    rbList0.SetValue(New TypedValue(1000, naziv_kanala), 1)
                    rbList0.SetValue(New TypedValue(1000, "DLC"), 2)
                    ' Slot 3 holds the DN value as text, followed by the ID/OD setting and value.
                    ' These are the inputs used to place GLC, GLC1 and DEBS.
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_terena.ToString), 3)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_terena_ELEV), 4)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_sub_dna_ELEV), 5)
                    rbList0.SetValue(New TypedValue(1000, ""), 6)
                    xRecord = New ResultBuffer(rbList0)
                    line_d.XData = xRecord

                    line_d.XData = xRecord_kanal

                    Dim TKT16_V_2 As Point3d
                    Dim TKT162_V_2 As Point3d

                    ' DLC1 is DLC moved down by the value times 0.001, so a value of 20 gives
                    ' 0.02.
                    TKT16_V_2 = New Point3d(TKT16.X, TKT16.Y - izvodjac_pad_kote_sub_dna_ELEV * 0.001, TKT16.Z)
                    TKT162_V_2 = New Point3d(TKT162.X, TKT162.Y - izvodjac_pad_kote_sub_dna_ELEV * 0.001, TKT162.Z)

                    line_d = New Line(TKT16_V_2, TKT162_V_2)
                    line_d.SetDatabaseDefaults(acCurDb1)
                    line_d.Visible = True

                    line_d.Layer = lejer
                    acBlkTblRec4.AppendEntity(line_d)
                    acTrans1.AddNewlyCreatedDBObject(line_d, True)

                    'PODUDARANJE
                    rbList0.SetValue(New TypedValue(1000, naziv_kanala), 1)
                    rbList0.SetValue(New TypedValue(1000, "DLC1"), 2)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_terena.ToString), 3)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_terena_ELEV), 4)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_sub_dna_ELEV), 5)
                    rbList0.SetValue(New TypedValue(1000, ""), 6)
                    xRecord = New ResultBuffer(rbList0)
                    line_d.XData = xRecord

                    line_d.XData = xRecord_kanal

                    Dim TKT16_V_22 As Point3d
                    Dim TKT162_V_22 As Point3d

                    ' Pipe outline. DLC is the invert line from the previous manhole's TKU level
                    ' to this manhole's TKN level. DLC1 lies the int_SLOPE value times 0.001 below
                    ' it, GLC one diameter above, and GLC1 above that. With diameter 0.3 and value
                    ' 20, ID gives DLC1 at -0.02, GLC at +0.30 and GLC1 at +0.32 relative to the
                    ' invert. OD gives GLC at +0.26 and GLC1 at +0.28, so only under OD is the gap
                    ' from DLC1 to GLC1 exactly the diameter. Any value other than ID or OD keeps
                    ' the ID positions.
                    TKT16_V_22 = New Point3d(TKT16.X, TKT16.Y + promjer_cijevi, TKT16.Z)
                    TKT162_V_22 = New Point3d(TKT162.X, TKT162.Y + promjer_cijevi, TKT162.Z)

                    'PROMJENA ZA APSOLUTNI DIJAMETAR
                    If izvodjac_pad_kote_terena_ELEV = "ID" Then
                        ' This sets the same ID position as the two lines above. OD is the only
                        ' setting that moves it.
                        TKT16_V_22 = New Point3d(TKT16.X, TKT16.Y + promjer_cijevi, TKT16.Z)
                        TKT162_V_22 = New Point3d(TKT162.X, TKT162.Y + promjer_cijevi, TKT162.Z)
                    End If
                    ' Under OD the top line moves down by twice the int_SLOPE value times 0.001:
                    ' 20 gives 0.04.
                    If izvodjac_pad_kote_terena_ELEV = "OD" Then
                        TKT16_V_22 = New Point3d(TKT16.X, TKT16.Y + promjer_cijevi - izvodjac_pad_kote_sub_dna_ELEV * 2 * 0.001, TKT16.Z)
                        TKT162_V_22 = New Point3d(TKT162.X, TKT162.Y + promjer_cijevi - izvodjac_pad_kote_sub_dna_ELEV * 2 * 0.001, TKT162.Z)
                    End If

                    line_d = New Line(TKT16_V_22, TKT162_V_22)
                    line_d.SetDatabaseDefaults(acCurDb1)
                    line_d.Visible = True

                    line_d.Layer = lejer
                    acBlkTblRec4.AppendEntity(line_d)
                    acTrans1.AddNewlyCreatedDBObject(line_d, True)

                    'PODUDARANJE
                    rbList0.SetValue(New TypedValue(1000, naziv_kanala), 1)
                    rbList0.SetValue(New TypedValue(1000, "GLC"), 2)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_terena.ToString), 3)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_terena_ELEV), 4)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_sub_dna_ELEV), 5)
                    rbList0.SetValue(New TypedValue(1000, ""), 6)
                    xRecord = New ResultBuffer(rbList0)
                    line_d.XData = xRecord

                    line_d.XData = xRecord_kanal

                    Dim TKT16_V_23 As Point3d
                    Dim TKT162_V_23 As Point3d

                    'PROEMJENA ZA PROMJER PREKO

                    TKT16_V_23 = New Point3d(TKT16.X, TKT16.Y + promjer_cijevi + izvodjac_pad_kote_sub_dna_ELEV * 0.001, TKT16.Z)
                    TKT162_V_23 = New Point3d(TKT162.X, TKT162.Y + promjer_cijevi + izvodjac_pad_kote_sub_dna_ELEV * 0.001, TKT162.Z)
                    ' GLC1 sits the int_SLOPE value times 0.001 above GLC under ID, and the same
                    ' amount below the diameter line under OD.
                    If izvodjac_pad_kote_terena_ELEV = "ID" Then
                        TKT16_V_23 = New Point3d(TKT16.X, TKT16.Y + promjer_cijevi + izvodjac_pad_kote_sub_dna_ELEV * 0.001, TKT16.Z)
                        TKT162_V_23 = New Point3d(TKT162.X, TKT162.Y + promjer_cijevi + izvodjac_pad_kote_sub_dna_ELEV * 0.001, TKT162.Z)
                    End If
                    If izvodjac_pad_kote_terena_ELEV = "OD" Then
                        ' Under OD with value 20 and diameter 0.3, this gives invert + 0.30 - 0.02
                        ' = +0.28.
                        TKT16_V_23 = New Point3d(TKT16.X, TKT16.Y + promjer_cijevi - izvodjac_pad_kote_sub_dna_ELEV * 0.001, TKT16.Z)
                        TKT162_V_23 = New Point3d(TKT162.X, TKT162.Y + promjer_cijevi - izvodjac_pad_kote_sub_dna_ELEV * 0.001, TKT162.Z)
                    End If

                    line_d = New Line(TKT16_V_23, TKT162_V_23)
                    line_d.SetDatabaseDefaults(acCurDb1)
                    line_d.Visible = True

                    line_d.Layer = lejer
                    acBlkTblRec4.AppendEntity(line_d)
                    acTrans1.AddNewlyCreatedDBObject(line_d, True)

                    'PODUDARANJE
                    rbList0.SetValue(New TypedValue(1000, naziv_kanala), 1)
                    rbList0.SetValue(New TypedValue(1000, "GLC1"), 2)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_terena.ToString), 3)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_terena_ELEV), 4)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_sub_dna_ELEV), 5)
                    rbList0.SetValue(New TypedValue(1000, ""), 6)
                    xRecord = New ResultBuffer(rbList0)
                    line_d.XData = xRecord

                    line_d.XData = xRecord_kanal

                    'KOPIJA ZA RŠ
                    Dim TKT16_V_24 As Point3d
                    Dim TKT162_V_24 As Point3d

                    ' DEBS lies d_iskopa plus the int_SLOPE value times 0.001 below the invert.
                    ' This is the same elevation that the KTDID label prints at its start and the
                    ' KTDIL label prints at its end. With invert 101.20, d_iskopa 0.10 and value
                    ' 20, it runs at 101.08.
                    TKT16_V_24 = New Point3d(TKT16.X, TKT16.Y - d_iskopa - izvodjac_pad_kote_sub_dna_ELEV * 0.001, 0)
                    TKT162_V_24 = New Point3d(TKT162.X, TKT162.Y - d_iskopa - izvodjac_pad_kote_sub_dna_ELEV * 0.001, 0)

                    line_d = New Line(TKT16_V_24, TKT162_V_24)
                    line_d.SetDatabaseDefaults(acCurDb1)
                    line_d.Visible = True

                    line_d.Layer = lejer
                    line_d.ColorIndex = 111
                    acBlkTblRec4.AppendEntity(line_d)
                    acTrans1.AddNewlyCreatedDBObject(line_d, True)

                    'PODUDARANJE
                    rbList0.SetValue(New TypedValue(1000, naziv_kanala), 1)
                    rbList0.SetValue(New TypedValue(1000, "DEBS"), 2)
                    rbList0.SetValue(New TypedValue(1000, ""), 3)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_terena_ELEV), 4)
                    rbList0.SetValue(New TypedValue(1000, izvodjac_pad_kote_sub_dna_ELEV), 5)
                    rbList0.SetValue(New TypedValue(1000, ""), 6)
                    xRecord = New ResultBuffer(rbList0)
                    line_d.XData = xRecord

                    line_d.XData = xRecord_kanal

                    'VIDI LI CIJEV
                    If v19_postojeci_teren = 1 Then
                        ' The line between the int_ELEV values (podatak_6 of each manhole) is
                        ' drawn only when v19_postojeci_teren is 1.
                        Dim point_dl_cijevi_lijevi As Point3d
                        ' The ends use stanicenje_lijevo and stanicenje_desno, so TERP spans the
                        ' same x range as the pipe lines.
                        point_dl_cijevi_lijevi = New Point3d(line_start2.X + 2 + stanicenje_lijevo * 1 / skala, line_start2.Y + int_ELEV(EL_2 - 1) - int_kote, 0)

                        Dim point_dl_cijevi_desni As Point3d
                        point_dl_cijevi_desni = New Point3d(line_start2.X + 2 + stanicenje_desno * 1 / skala, line_start2.Y + int_ELEV(EL_2) - int_kote, 0)

                        line_d = New Line(point_dl_cijevi_lijevi, point_dl_cijevi_desni)
                        line_d.SetDatabaseDefaults(acCurDb1)
                        line_d.Visible = True

                        line_d.Layer = lejer
                        line_d.ColorIndex = 7
                        ' Colour 7 marks TERP, while the ground line below uses colour 3.
                        acBlkTblRec4.AppendEntity(line_d)
                        acTrans1.AddNewlyCreatedDBObject(line_d, True)

                        'PODUDARANJE
                        rbList0.SetValue(New TypedValue(1000, naziv_kanala), 1)
                        rbList0.SetValue(New TypedValue(1000, "TERP"), 2)
                        rbList0.SetValue(New TypedValue(1000, ""), 3)
                        rbList0.SetValue(New TypedValue(1000, ""), 4)
                        rbList0.SetValue(New TypedValue(1000, ""), 5)
                        rbList0.SetValue(New TypedValue(1000, ""), 6)
                        xRecord = New ResultBuffer(rbList0)
                        line_d.XData = xRecord

                        line_d.XData = xRecord_kanal
                    End If

                    '--------------GORNJE---------------------------------

                    Dim point_dl_cijevi_lijevi2 As Point3d
                    ' The ground line between the two manholes' ground levels is drawn for every
                    ' pipe.
                    point_dl_cijevi_lijevi2 = New Point3d(line_start2.X + 2 + stanicenje_lijevo * 1 / skala, line_start2.Y + int_teren_izvodjac(EL_2 - 1) - int_kote, 0)

                    Dim point_dl_cijevi_desni2 As Point3d
                    point_dl_cijevi_desni2 = New Point3d(line_start2.X + 2 + stanicenje_desno * 1 / skala, line_start2.Y + int_teren_izvodjac(EL_2) - int_kote, 0)

                    line_d = New Line(point_dl_cijevi_lijevi2, point_dl_cijevi_desni2)
                    line_d.SetDatabaseDefaults(acCurDb1)
                    line_d.Visible = True

                    line_d.Layer = lejer
                    line_d.ColorIndex = 3
                    acBlkTblRec4.AppendEntity(line_d)
                    acTrans1.AddNewlyCreatedDBObject(line_d, True)

                    'PODUDARANJE
                    rbList0.SetValue(New TypedValue(1000, naziv_kanala), 1)
                    ' TER carries the pipe's name, not a manhole's.
                    rbList0.SetValue(New TypedValue(1000, "TER"), 2)
                    rbList0.SetValue(New TypedValue(1000, ""), 3)
                    rbList0.SetValue(New TypedValue(1000, ""), 4)
                    rbList0.SetValue(New TypedValue(1000, ""), 5)
                    rbList0.SetValue(New TypedValue(1000, ""), 6)
                    xRecord = New ResultBuffer(rbList0)
                    line_d.XData = xRecord

                    line_d.XData = xRecord_kanal

                Next

            End If

            '-------------------------------------------------------------
            acTrans1.Commit()
            acTrans1.Dispose()

        End Using

        ' This is reached both after drawing and when no channel circle was found, so True alone
        ' does not mean anything was drawn.
        Return True

    End Function

End Module
