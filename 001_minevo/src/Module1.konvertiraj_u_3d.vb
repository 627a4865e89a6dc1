' Converts the user's selection of ESScad-tagged drawing entities into swept 3D solids: lines
' tagged CIJEV become circular pipes, and block references tagged REVIZIJSKO OKNO become round or
' rectangular shafts. One transaction first reads each picked entity's xdata into parallel Cijev_
' and Okno_ lists and erases picked solids. Building waits until that transaction commits, because
' each pipe takes its start and end levels from the shafts found at its ends. Each pipe and then
' each shaft gets its own transaction: a temporary profile and axis are swept into a solid inside
' a nested transaction, then the temporaries are erased.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports Bricscad.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Imports BrxDb = Teigha.DatabaseServices
Imports BrxDg = Teigha.Geometry
Imports GrxCmd = Bricscad.Runtime
Imports BApp = Bricscad.ApplicationServices.Application
Imports BrixEd = Bricscad.EditorInput

Imports System.Security.Cryptography

Imports Microsoft.VisualBasic.FileIO
Imports Control = System.Windows.Forms

Partial Module Module1

    ''' <summary>
    ''' Turns the selected ElneVo-tagged lines and shaft blocks into 3D solids. It first collects
    ''' pipe and shaft data in one transaction, then builds each pipe and each shaft in its own
    ''' transaction. Levels are in metres.
    ''' </summary>
    Public Sub konvertiraj_u_3d()

        ' Pipe data is kept in parallel lists, so the same index in every Cijev_ list describes
        ' one tagged line. Numeric xdata fields stay as text here. They are parsed with CDbl only
        ' when a pipe is built, after the separator step below has matched them to the current
        ' culture.
        Dim Cijev_naziv As New List(Of String)
        Dim Cijev_promjer As New List(Of String)
        Dim Cijev_tip_promjera As New List(Of String)
        Dim Cijev_debljina_stijenke As New List(Of String)
        Dim Cijev_sloj As New List(Of String)
        ' Start and end points keep the line's own coordinates. Later steps use only their X and Y
        ' to find shafts; heights come from shaft levels and slope, not from the line's Z.
        Dim Cijev_pocetna_tocka As New List(Of Point3d)
        Dim Cijev_krajnja_tocka As New List(Of Point3d)
        ' Filled in the same iteration as the other pipe lists with the rounded plan length, so
        ' indexes stay aligned.
        Dim Cijev_duljina As New List(Of Double)
        Dim Cijev_pad As New List(Of String)
        Dim Cijev_materijal As New List(Of String)
        Dim Cijev_SN As New List(Of String)
        Dim Cijev_boja As New List(Of Integer)
        ' Shaft data uses the same parallel-list scheme, one index per tagged block reference.
        ' Several entries hold semicolon-separated text. Dimensions are stored as "first;second".
        ' Inlet names and inlet levels are paired by position. The joint list's first element
        ' names the joint kind.
        Dim Okno_naziv As New List(Of String)
        Dim Okno_oznaka As New List(Of String)
        Dim Okno_oblik As New List(Of String)
        Dim Okno_dimenzije As New List(Of String)
        Dim Okno_sloj As New List(Of String)
        ' The block's insertion point. Both pipe ends are compared against it with a ±0.06
        ' tolerance in X and Y.
        Dim Okno_pozicija As New List(Of Point3d)
        Dim Okno_kota_terena As New List(Of String)
        Dim Okno_kota_dna As New List(Of String)
        Dim Okno_kota_izlaza As New List(Of String)
        Dim Okno_kote_ulaza As New List(Of String)
        Dim Okno_ulazi As New List(Of String)
        Dim Okno_vrsta As New List(Of String)
        Dim Okno_spojevi As New List(Of String)
        ' The block's rotation, added to every PolarPoint angle when a rectangular shaft profile
        ' is built.
        Dim Okno_rotacija As New List(Of Double)

        ' podatakN holds the N-th TypedValue of the current entity's ESScad buffer as text.
        ' Position 0 holds the registered application name, because GetXDataForApplication returns
        ' the buffer starting with it. The variables are declared once outside the entity loop and
        ' are not reset between entities. When a buffer has fewer than 31 values, the missing
        ' positions keep the previous entity's text, or "0" for the first entity.
        Dim podatak0 As String = "0"
        Dim podatak1 As String = "0"
        Dim podatak2 As String = "0"
        Dim podatak3 As String = "0"
        Dim podatak4 As String = "0"
        Dim podatak5 As String = "0"
        Dim podatak6 As String = "0"
        Dim podatak7 As String = "0"
        Dim podatak8 As String = "0"
        Dim podatak9 As String = "0"
        Dim podatak10 As String = "0"
        Dim podatak11 As String = "0"
        Dim podatak12 As String = "0"
        Dim podatak13 As String = "0"
        Dim podatak14 As String = "0"
        Dim podatak15 As String = "0"
        Dim podatak16 As String = "0"
        Dim podatak17 As String = "0"
        Dim podatak18 As String = "0"
        Dim podatak19 As String = "0"
        Dim podatak20 As String = "0"
        Dim podatak21 As String = "0"
        Dim podatak22 As String = "0"
        Dim podatak23 As String = "0"
        Dim podatak24 As String = "0"
        Dim podatak25 As String = "0"
        Dim podatak26 As String = "0"
        Dim podatak27 As String = "0"
        Dim podatak28 As String = "0"
        Dim podatak29 As String = "0"
        Dim podatak30 As String = "0"

        ' All work targets the active document's database. The later doc_solida and doc_luka
        ' lookups fetch this same document again.
        Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        ' Only entities carrying ElneVo xdata can be picked.
        Dim TipoviVrijednosti(0) As TypedValue
        TipoviVrijednosti.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
        Dim Filter_za_odabir As New SelectionFilter(TipoviVrijednosti)
        ' GetSelection prompts the user. A cancelled or empty pick skips collection, so every list
        ' stays empty and both build loops run zero times.
        Dim Odabrani_r As PromptSelectionResult = doc.Editor.GetSelection(Filter_za_odabir)

        If Odabrani_r.Status = PromptStatus.OK Then
            Dim Objekti_Id As New ObjectIdCollection()
            Objekti_Id = New ObjectIdCollection(Odabrani_r.Value.GetObjectIds())
            ' This first transaction only collects data, erases picked solids and ensures the
            ' regapp record. Nothing is built here, since every pipe needs the complete shaft list
            ' to look up its levels.
            Using trans As Transaction = db.TransactionManager.StartTransaction()
                Dim blok_tablica As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim model_prostor As BlockTableRecord = trans.GetObject(blok_tablica(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                For Each Objekt As Object In Objekti_Id
                    ' Opened for write so that picked solids can be erased in place.
                    Dim ent As Entity = trans.GetObject(Objekt, OpenMode.ForWrite)
                    ' A picked solid with ESScad xdata is erased here. It is neither a Line nor a
                    ' BlockReference, so its fields are read below but never added to any list.
                    ' The erasure becomes permanent only at this transaction's commit.
                    If TypeOf ent Is Solid3d Then ent.Erase()
                    ' This check runs for every entity, but only the first pass can add the
                    ' record, because Has returns true afterwards.
                    Dim regTablica As RegAppTable = trans.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    If Not regTablica.Has("ESScad") Then
                        regTablica.UpgradeOpen()
                        Dim regZapis As New RegAppTableRecord()
                        regZapis.Name = "ESScad"
                        regTablica.Add(regZapis)
                        trans.AddNewlyCreatedDBObject(regZapis, True)
                    End If
                    Dim rb As ResultBuffer = ent.GetXDataForApplication("ESScad")
                    If rb Is Nothing Then
                        ' Disposing without commit rolls back the erasures made so far. A single
                        ' selected entity without ElneVo xdata ends the whole command before
                        ' anything is built.
                        trans.Dispose()
                        Exit Sub
                    End If
                    Dim brojac As Integer = 0
                    ' Values are copied strictly by position, and any value past position 30 is
                    ' ignored.
                    For Each tv As TypedValue In rb
                        If brojac = 0 Then podatak0 = tv.Value.ToString()
                        If brojac = 1 Then podatak1 = tv.Value.ToString()
                        If brojac = 2 Then podatak2 = tv.Value.ToString()
                        If brojac = 3 Then podatak3 = tv.Value.ToString()
                        If brojac = 4 Then podatak4 = tv.Value.ToString()
                        If brojac = 5 Then podatak5 = tv.Value.ToString()
                        If brojac = 6 Then podatak6 = tv.Value.ToString()
                        If brojac = 7 Then podatak7 = tv.Value.ToString()
                        If brojac = 8 Then podatak8 = tv.Value.ToString()
                        If brojac = 9 Then podatak9 = tv.Value.ToString()
                        If brojac = 10 Then podatak10 = tv.Value.ToString()
                        If brojac = 11 Then podatak11 = tv.Value.ToString()
                        If brojac = 12 Then podatak12 = tv.Value.ToString()
                        If brojac = 13 Then podatak13 = tv.Value.ToString()
                        If brojac = 14 Then podatak14 = tv.Value.ToString()
                        If brojac = 15 Then podatak15 = tv.Value.ToString()
                        If brojac = 16 Then podatak16 = tv.Value.ToString()
                        If brojac = 17 Then podatak17 = tv.Value.ToString()
                        If brojac = 18 Then podatak18 = tv.Value.ToString()
                        If brojac = 19 Then podatak19 = tv.Value.ToString()
                        If brojac = 20 Then podatak20 = tv.Value.ToString()
                        If brojac = 21 Then podatak21 = tv.Value.ToString()
                        If brojac = 22 Then podatak22 = tv.Value.ToString()
                        If brojac = 23 Then podatak23 = tv.Value.ToString()
                        If brojac = 24 Then podatak24 = tv.Value.ToString()
                        If brojac = 25 Then podatak25 = tv.Value.ToString()
                        If brojac = 26 Then podatak26 = tv.Value.ToString()
                        If brojac = 27 Then podatak27 = tv.Value.ToString()
                        If brojac = 28 Then podatak28 = tv.Value.ToString()
                        If brojac = 29 Then podatak29 = tv.Value.ToString()
                        If brojac = 30 Then podatak30 = tv.Value.ToString()
                        brojac = brojac + 1
                    Next

                    'provjera decimalnog separatora
                    Dim test_broj As Double = 0.6
                    ' Formatting 0.6 with the current culture puts that culture's decimal
                    ' separator in the second character. With "." every field has its commas
                    ' turned into dots; with "," its dots become commas. The later CDbl calls also
                    ' follow the current culture, so they can parse values written either way,
                    ' e.g. "99,70" becomes "99.70" on a dot culture. All 31 fields are rewritten,
                    ' text fields included. A culture with any other separator leaves them
                    ' untouched.
                    If Mid(test_broj.ToString(), 2, 1) = "." Then
                        podatak0 = podatak0.Replace(",", ".")
                        podatak1 = podatak1.Replace(",", ".")
                        podatak2 = podatak2.Replace(",", ".")
                        podatak3 = podatak3.Replace(",", ".")
                        podatak4 = podatak4.Replace(",", ".")
                        podatak5 = podatak5.Replace(",", ".")
                        podatak6 = podatak6.Replace(",", ".")
                        podatak7 = podatak7.Replace(",", ".")
                        podatak8 = podatak8.Replace(",", ".")
                        podatak9 = podatak9.Replace(",", ".")
                        podatak10 = podatak10.Replace(",", ".")
                        podatak11 = podatak11.Replace(",", ".")
                        podatak12 = podatak12.Replace(",", ".")
                        podatak13 = podatak13.Replace(",", ".")
                        podatak14 = podatak14.Replace(",", ".")
                        podatak15 = podatak15.Replace(",", ".")
                        podatak16 = podatak16.Replace(",", ".")
                        podatak17 = podatak17.Replace(",", ".")
                        podatak18 = podatak18.Replace(",", ".")
                        podatak19 = podatak19.Replace(",", ".")
                        podatak20 = podatak20.Replace(",", ".")
                        podatak21 = podatak21.Replace(",", ".")
                        podatak22 = podatak22.Replace(",", ".")
                        podatak23 = podatak23.Replace(",", ".")
                        podatak24 = podatak24.Replace(",", ".")
                        podatak25 = podatak25.Replace(",", ".")
                        podatak26 = podatak26.Replace(",", ".")
                        podatak27 = podatak27.Replace(",", ".")
                        podatak28 = podatak28.Replace(",", ".")
                        podatak29 = podatak29.Replace(",", ".")
                        podatak30 = podatak30.Replace(",", ".")
                    End If
                    If Mid(test_broj.ToString(), 2, 1) = "," Then
                        podatak0 = podatak0.Replace(".", ",")
                        podatak1 = podatak1.Replace(".", ",")
                        podatak2 = podatak2.Replace(".", ",")
                        podatak3 = podatak3.Replace(".", ",")
                        podatak4 = podatak4.Replace(".", ",")
                        podatak5 = podatak5.Replace(".", ",")
                        podatak6 = podatak6.Replace(".", ",")
                        podatak7 = podatak7.Replace(".", ",")
                        podatak8 = podatak8.Replace(".", ",")
                        podatak9 = podatak9.Replace(".", ",")
                        podatak10 = podatak10.Replace(".", ",")
                        podatak11 = podatak11.Replace(".", ",")
                        podatak12 = podatak12.Replace(".", ",")
                        podatak13 = podatak13.Replace(".", ",")
                        podatak14 = podatak14.Replace(".", ",")
                        podatak15 = podatak15.Replace(".", ",")
                        podatak16 = podatak16.Replace(".", ",")
                        podatak17 = podatak17.Replace(".", ",")
                        podatak18 = podatak18.Replace(".", ",")
                        podatak19 = podatak19.Replace(".", ",")
                        podatak20 = podatak20.Replace(".", ",")
                        podatak21 = podatak21.Replace(".", ",")
                        podatak22 = podatak22.Replace(".", ",")
                        podatak23 = podatak23.Replace(".", ",")
                        podatak24 = podatak24.Replace(".", ",")
                        podatak25 = podatak25.Replace(".", ",")
                        podatak26 = podatak26.Replace(".", ",")
                        podatak27 = podatak27.Replace(".", ",")
                        podatak28 = podatak28.Replace(".", ",")
                        podatak29 = podatak29.Replace(".", ",")
                        podatak30 = podatak30.Replace(".", ",")
                    End If

                    ' Only Line entities whose field 2 reads CIJEV become pipes; any other line is
                    ' skipped without a message. Positions used: 1 name, 4 material, 5 diameter, 6
                    ' SN, 8 slope, 29 wall thickness, 30 diameter type.
                    If TypeOf ent Is Line Then
                        Dim linija As Line = CType(ent, Line)
                        If podatak2 = "CIJEV" Then
                            Cijev_naziv.Add(podatak1)
                            Cijev_promjer.Add(podatak5)
                            Cijev_tip_promjera.Add(podatak30)
                            Cijev_debljina_stijenke.Add(podatak29)
                            Cijev_sloj.Add(linija.Layer)
                            Cijev_pocetna_tocka.Add(linija.StartPoint)
                            Cijev_krajnja_tocka.Add(linija.EndPoint)
                            Cijev_pad.Add(podatak8)
                            Cijev_materijal.Add(podatak4)
                            Cijev_SN.Add(podatak6)
                            Cijev_boja.Add(linija.ColorIndex)
                            ' The length is the plan (XY) distance rounded to 2 decimals, e.g.
                            ' (0,0) to (3,4) gives 5.00. It later drives the slope fallback for
                            ' levels and appears in the BIM description.
                            Dim kvadratX As Double = Math.Pow(linija.StartPoint.X - linija.EndPoint.X, 2)
                            Dim kvadratY As Double = Math.Pow(linija.StartPoint.Y - linija.EndPoint.Y, 2)
                            Dim duljina As Double = Math.Sqrt(kvadratX + kvadratY)
                            Cijev_duljina.Add(Math.Round(duljina, 2))
                        End If
                    End If

                    ' Block references tagged REVIZIJSKO OKNO become shafts. Positions used: 1
                    ' mark, 5 name, 7 terrain level, 9 outlet level, 11 and 12 dimensions, 17
                    ' shape, 22 inlet names, 23 inlet levels, 24 bottom level, 29 kind, 30 joint
                    ' list.
                    If TypeOf ent Is BlockReference Then
                        Dim blok_ref As BlockReference = CType(ent, BlockReference)
                        If podatak2 = "REVIZIJSKO OKNO" Then
                            Okno_naziv.Add(podatak5)
                            Okno_oznaka.Add(podatak1)
                            Okno_oblik.Add(podatak17)
                            ' The two dimension fields are joined with ";" and split again at
                            ' build time. Index 0 is the diameter or width, and index 1 the length
                            ' of a rectangular shaft.
                            Okno_dimenzije.Add(podatak11 & ";" & podatak12)
                            Okno_sloj.Add(blok_ref.Layer)
                            Okno_pozicija.Add(blok_ref.Position)
                            Okno_kota_terena.Add(podatak7)
                            Okno_kota_dna.Add(podatak24)
                            Okno_kota_izlaza.Add(podatak9)
                            Okno_vrsta.Add(podatak29)
                            Okno_spojevi.Add(podatak30)
                            Okno_rotacija.Add(blok_ref.Rotation)
                            Okno_kote_ulaza.Add(podatak23)
                            Okno_ulazi.Add(podatak22)
                        End If
                    End If
                Next
                ' Commit makes the solid erasures and any new regapp record permanent before any
                ' building starts.
                trans.Commit()
                trans.Dispose()
            End Using
        End If

        'cijevi
        For i_cijev As Integer = 0 To Cijev_naziv.Count - 1
            ' Pipes on the layer named exactly ESS_S_CIJEV get no solid. Every other pipe is built
            ' in its own outer transaction, which holds the temporary profile and axis entities;
            ' the solid itself is created in a nested transaction inside it.
            If Cijev_sloj(i_cijev) <> "ESS_S_CIJEV" Then
                Using trans As Transaction = db.TransactionManager.StartTransaction()
                    Dim blok_tablica As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                    Dim model_prostor As BlockTableRecord = trans.GetObject(blok_tablica(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Radii start from the diameter with zero wall thickness. If the diameter type
                    ' is neither ID nor OD, both radii stay at half the diameter, e.g. 200 gives
                    ' 100 mm for each.
                    Dim debljina_stijenke As Double = 0
                    Dim okno_na_sloju As Integer = 0
                    Dim promjer As Double = CDbl(Cijev_promjer(i_cijev))
                    Dim polumjer_unutarnji As Double = (promjer + debljina_stijenke) / 2
                    Dim polumjer_vanjski As Double = (promjer + debljina_stijenke) / 2
                    Dim vrsta_spoja As String = ""
                    ' ID means the diameter is the inner one, so the wall is added outside. For
                    ' 200 with a 10 wall: inner 100 mm, outer 110 mm.
                    If Cijev_tip_promjera(i_cijev) = "ID" Then
                        debljina_stijenke = CDbl(Cijev_debljina_stijenke(i_cijev))
                        polumjer_unutarnji = promjer * 0.5
                        polumjer_vanjski = polumjer_unutarnji + debljina_stijenke
                    End If
                    ' OD means the diameter is the outer one, so two walls are removed first. For
                    ' 200 with a 10 wall: inner (200 − 20)/2 = 90 mm, outer 100 mm.
                    If Cijev_tip_promjera(i_cijev) = "OD" Then
                        debljina_stijenke = CDbl(Cijev_debljina_stijenke(i_cijev))
                        polumjer_unutarnji = (promjer - 2 * debljina_stijenke) / 2
                        polumjer_vanjski = polumjer_unutarnji + debljina_stijenke
                    End If
                    ' Radii go from millimetres to metre drawing units, e.g. 110 mm becomes 0.11.
                    polumjer_unutarnji *= 0.001
                    polumjer_vanjski *= 0.001
                    Dim kota_pocetka As Double = 0
                    Dim kota_kraja As Double = 0
                    ' Zero means 'not found' for all three levels. A real level of exactly 0 is
                    ' therefore treated the same as a missing one by the fallbacks below.
                    Dim kota_izlaza_okna As Double = 0
                    ' A layer name shorter than 10 characters gives an empty part. Otherwise
                    ' the first 10 characters are dropped, e.g. a 14-character layer name keeps
                    ' its last 4. This part must match an inlet name and the channel-settings
                    ' regapp suffix.
                    Dim naziv_kanala_sloja As String = Right(Cijev_sloj(i_cijev), Math.Max(0, Cijev_sloj(i_cijev).Length - 10))

                    ' Each shaft is tested against both pipe ends. A shaft matches an end when
                    ' that end lies strictly inside a 0.12 × 0.12 square centred on the shaft's
                    ' insertion point. If several shafts match the same end, the later one in the
                    ' list overwrites the values taken from the earlier one.
                    For k_okno As Integer = 0 To Okno_oznaka.Count - 1
                        If Cijev_krajnja_tocka(i_cijev).Y < Okno_pozicija(k_okno).Y + 0.06 And Cijev_krajnja_tocka(i_cijev).Y > Okno_pozicija(k_okno).Y - 0.06 Then
                            If Cijev_krajnja_tocka(i_cijev).X < Okno_pozicija(k_okno).X + 0.06 And Cijev_krajnja_tocka(i_cijev).X > Okno_pozicija(k_okno).X - 0.06 Then
                                ' The flag records that the shaft at the pipe's end is on the
                                ' pipe's own layer. Only when it stays 0 can the pipe end in an
                                ' elbow.
                                If Okno_sloj(k_okno) = Cijev_sloj(i_cijev) Then okno_na_sloju = 1
                                ' The end shaft's outlet level fixes the height of the outlet
                                ' point used by the elbow geometry.
                                kota_izlaza_okna = CDbl(Okno_kota_izlaza(k_okno))
                                ' vrsta_spoja keeps the first element of the joint list, but only
                                ' when the list contains a ";"; a single value is ignored. Shafts
                                ' that have such a list get no solid of their own in the shaft
                                ' loop.
                                If InStr(1, Okno_spojevi(k_okno), ";") <> 0 Then
                                    Dim spojevi() As String = Okno_spojevi(k_okno).Split(";"c)
                                    vrsta_spoja = spojevi(0)
                                End If
                                ' A single inlet's level is used directly as the end level.
                                If InStr(1, Okno_ulazi(k_okno), ";") = 0 Then
                                    kota_kraja = CDbl(Okno_kote_ulaza(k_okno))
                                Else
                                    ' With several inlets, names and levels are split and paired
                                    ' by index. The level of the inlet whose name equals the layer
                                    ' suffix becomes the end level. For inlets "K1;K2" with levels
                                    ' "99.10;99.30" and suffix "K2", the end level is 99.30. With
                                    ' no matching name, the end level keeps its previous value,
                                    ' normally 0, and the slope fallback applies.
                                    Dim ulazi() As String = Okno_ulazi(k_okno).Split(";"c)
                                    Dim kote() As String = Okno_kote_ulaza(k_okno).Split(";"c)
                                    For i_ulaz As Integer = 0 To UBound(ulazi)
                                        If ulazi(i_ulaz) = naziv_kanala_sloja Then
                                            kota_kraja = CDbl(kote(i_ulaz))
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        ' A shaft at the pipe's start supplies the start level from its outlet
                        ' level; inlets are not consulted for the start.
                        If Cijev_pocetna_tocka(i_cijev).Y < Okno_pozicija(k_okno).Y + 0.06 And Cijev_pocetna_tocka(i_cijev).Y > Okno_pozicija(k_okno).Y - 0.06 Then
                            If Cijev_pocetna_tocka(i_cijev).X < Okno_pozicija(k_okno).X + 0.06 And Cijev_pocetna_tocka(i_cijev).X > Okno_pozicija(k_okno).X - 0.06 Then kota_pocetka = CDbl(Okno_kota_izlaza(k_okno))
                        End If
                    Next

                    ' Missing levels are derived from slope in percent times plan length. End
                    ' missing: start 100.00, slope 1.5, length 20 gives 100.00 − 0.30 = 99.70.
                    ' Start missing: the end plus the same drop. The end is filled first. So with
                    ' no shaft at either end, the end becomes −0.30 and the start then returns to
                    ' 0.
                    If kota_kraja = 0 Then kota_kraja = kota_pocetka - CDbl(Cijev_pad(i_cijev)) * Cijev_duljina(i_cijev) * 0.01
                    If kota_pocetka = 0 Then kota_pocetka = kota_kraja + CDbl(Cijev_pad(i_cijev)) * Cijev_duljina(i_cijev) * 0.01

                    ' The axis runs at level plus inner radius, so the pipe's inner bottom sits on
                    ' the level. The outlet and elbow points at the pipe's end use the outer
                    ' radius instead. Their Z difference is outlet level minus end level, e.g.
                    ' 98.50 − 99.70 = −1.20.
                    Dim tocka_pocetka As New Point3d(Cijev_pocetna_tocka(i_cijev).X, Cijev_pocetna_tocka(i_cijev).Y, kota_pocetka + polumjer_unutarnji)
                    Dim tocka_kraja As New Point3d(Cijev_krajnja_tocka(i_cijev).X, Cijev_krajnja_tocka(i_cijev).Y, kota_kraja + polumjer_unutarnji)
                    Dim tocka_izlaza As New Point3d(Cijev_krajnja_tocka(i_cijev).X, Cijev_krajnja_tocka(i_cijev).Y, kota_izlaza_okna + polumjer_vanjski)
                    Dim tocka_koljena As New Point3d(Cijev_krajnja_tocka(i_cijev).X, Cijev_krajnja_tocka(i_cijev).Y, kota_kraja + polumjer_vanjski)
                    ' Direction vectors are stored as Point3d coordinate differences: along the
                    ' pipe from start to end, and vertically from the elbow point up or down to
                    ' the outlet point.
                    Dim vektor_cijevi As New Point3d(tocka_kraja.X - tocka_pocetka.X, tocka_kraja.Y - tocka_pocetka.Y, tocka_kraja.Z - tocka_pocetka.Z)
                    Dim vektor_izlaza As New Point3d(tocka_izlaza.X - tocka_koljena.X, tocka_izlaza.Y - tocka_koljena.Y, tocka_izlaza.Z - tocka_koljena.Z)
                    ' The 3D axis length is rounded to 2 decimals for the arc helpers. For
                    ' example, 20 in plan with a 0.30 drop gives √400.09 ≈ 20.002, rounded to
                    ' 20.00. It differs from Cijev_duljina, which ignores Z.
                    Dim razlikaX As Double = tocka_kraja.X - tocka_pocetka.X
                    Dim razlikaY As Double = tocka_kraja.Y - tocka_pocetka.Y
                    Dim razlikaZ As Double = tocka_kraja.Z - tocka_pocetka.Z
                    Dim eksponent As Double = 2
                    Dim kvadrat_X As Double = Math.Pow(razlikaX, eksponent)
                    Dim kvadrat_Y As Double = Math.Pow(razlikaY, eksponent)
                    Dim kvadrat_Z As Double = Math.Pow(razlikaZ, eksponent)
                    Dim zbroj_kvadrata As Double = kvadrat_X + kvadrat_Y + kvadrat_Z
                    Dim udaljenost As Double = Math.Sqrt(zbroj_kvadrata)
                    Dim udaljenost_zaokruzena As Double = Math.Round(udaljenost, 2)
                    Dim visinska_razlika As Double = tocka_izlaza.Z - tocka_koljena.Z
                    ' vrati_tocku_1_1 receives 1.05 × the outer radius, the elbow point, both
                    ' vectors, the rounded length and the height difference. Its result is used
                    ' only as the end of a shortened pipe axis when the pipe ends in an elbow. The
                    ' same arguments go to vrati_tocku_2_1 and crtaj_luk further down.
                    Dim tocka_luka As Point3d = vrati_tocku_1_1(polumjer_vanjski * 1.05, tocka_koljena, vektor_cijevi, vektor_izlaza, "S", "S", udaljenost_zaokruzena, visinska_razlika, "Y")

                    ' The profile circle is centred on the pipe's start and uses the outer radius
                    ' only, so the swept solid is a full cylinder with no bore. It is added
                    ' through the outer transaction so the nested transaction can reopen it by id.
                    Dim krug As New Circle()
                    krug.SetDatabaseDefaults(db)
                    krug.Center = tocka_pocetka
                    krug.Radius = polumjer_vanjski
                    krug.Visible = True
                    model_prostor.AppendEntity(krug)
                    trans.AddNewlyCreatedDBObject(krug, True)
                    Dim srednja_tocka As New Point3d((tocka_pocetka.X + tocka_kraja.X) * 0.5, (tocka_pocetka.Y + tocka_kraja.Y) * 0.5, (tocka_pocetka.Z + tocka_kraja.Z) * 0.5)
                    Dim os_cijevi As Line
                    ' Elbow case: no same-layer shaft at the end and a joint kind of KOLJENO. The
                    ' axis then stops at tocka_luka instead of the end point. The midpoint used to
                    ' place the solid is recomputed for that shorter axis.
                    If okno_na_sloju = 0 And vrsta_spoja = "KOLJENO" Then
                        os_cijevi = New Line(tocka_pocetka, tocka_luka)
                        os_cijevi.SetDatabaseDefaults(db)
                        model_prostor.AppendEntity(os_cijevi)
                        trans.AddNewlyCreatedDBObject(os_cijevi, True)
                        srednja_tocka = New Point3d((tocka_pocetka.X + tocka_luka.X) * 0.5, (tocka_pocetka.Y + tocka_luka.Y) * 0.5, (tocka_pocetka.Z + tocka_luka.Z) * 0.5)
                    Else
                        os_cijevi = New Line(tocka_pocetka, tocka_kraja)
                        os_cijevi.SetDatabaseDefaults(db)
                        model_prostor.AppendEntity(os_cijevi)
                        trans.AddNewlyCreatedDBObject(os_cijevi, True)
                    End If

                    Dim doc_solida As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                    Dim db_solida As Database = doc_solida.Database
                    Dim ed_solida As Editor = doc_solida.Editor
                    ' Only object ids pass into the nested transaction; the profile and path are
                    ' reopened there for reading.
                    Dim profil_id As ObjectId = krug.ObjectId
                    Dim putanja_id As ObjectId = os_cijevi.ObjectId
                    ' doc_solida is the same active document, so this transaction is nested inside
                    ' the open outer one on the same database. Its Commit merges into the outer
                    ' transaction, so the solid is kept only if the outer transaction commits at
                    ' the end of this pipe.
                    Using trans_solida As Transaction = db_solida.TransactionManager.StartTransaction()
                        Try
                            Dim profil As Entity = TryCast(trans_solida.GetObject(profil_id, OpenMode.ForRead), Entity)
                            Dim putanja As Curve = TryCast(trans_solida.GetObject(putanja_id, OpenMode.ForRead), Curve)
                            If profil Is Nothing OrElse putanja Is Nothing Then
                                ed_solida.WriteMessage(vbLf & "Problem opening the selected entities.")
                                ' Exit Sub here leaves the whole command. Both Using blocks
                                ' dispose their transactions without commit, so this pipe's
                                ' entities are dropped, while pipes committed in earlier
                                ' iterations stay.
                                Exit Sub
                            End If
                            ' The circle is aligned perpendicular to the path at the path's start
                            ' point, with banking on. Any exception from the sweep or from the
                            ' later steps goes to the Catch, which only writes the message. The
                            ' nested transaction is then disposed uncommitted, so no solid is kept
                            ' for this pipe.
                            Dim sweep_opcije As New SweepOptionsBuilder()
                            sweep_opcije.Align = SweepOptionsAlignOption.AlignSweepEntityToPath
                            sweep_opcije.BasePoint = putanja.StartPoint
                            sweep_opcije.Bank = True
                            Dim solid As New Solid3d()
                            solid.CreateSweptSolid(profil, putanja, sweep_opcije.ToSweepOptions())
                            Dim osX As New Vector3d(1, 0, 0)
                            Dim osY As New Vector3d(0, 1, 0)
                            Dim osZ As New Vector3d(0, 0, 1)
                            ' Source and target systems use the same axes, so the matrix is a pure
                            ' translation. It moves the solid's centroid onto the axis midpoint.
                            Dim matrica As Matrix3d = Matrix3d.AlignCoordinateSystem(solid.MassProperties.Centroid, osY, osX, osZ, srednja_tocka, osY, osX, osZ)
                            solid.TransformBy(matrica)
                            Dim blok_tablica_solida As BlockTable = trans_solida.GetObject(db_solida.BlockTableId, OpenMode.ForRead)
                            Dim model_prostor_solida As BlockTableRecord = trans_solida.GetObject(blok_tablica_solida(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                            model_prostor_solida.AppendEntity(solid)
                            trans_solida.AddNewlyCreatedDBObject(solid, True)

                            ' The channel name comes from a circle that carries settings xdata
                            ' under ESScad_KANAL_POSTAVKE_ plus the layer suffix. Here the suffix
                            ' uses Right with length − 10 and no lower bound. A layer name under
                            ' 10 characters makes Right throw, and the Catch then leaves this pipe
                            ' without a solid.
                            Dim ime_kanala As String = ""
                            Dim naziv_kanala As String = Right(Cijev_sloj(i_cijev), Cijev_sloj(i_cijev).Length - 10)
                            Dim Objekti_kanala As New ObjectIdCollection()
                            Dim Vrijednosti_kanala(1) As TypedValue
                            ' DxfCode.Start filters by entity type, so SelectAll finds, across the
                            ' whole drawing and without prompting, only circles that carry that
                            ' regapp's xdata.
                            Vrijednosti_kanala.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                            Vrijednosti_kanala.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & naziv_kanala), 1)
                            Dim Filter_kanala As New SelectionFilter(Vrijednosti_kanala)
                            Dim ed_kanala As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                            Dim Odabir_kanala As PromptSelectionResult = ed_kanala.SelectAll(Filter_kanala)
                            If Odabir_kanala.Status = PromptStatus.OK Then
                                Dim Skup_kanala As SelectionSet = Odabir_kanala.Value
                                Objekti_kanala = New ObjectIdCollection(Skup_kanala.GetObjectIds())
                                ' Circles are opened through the outer transaction. The value at
                                ' position 1, the first one after the regapp name, becomes the
                                ' channel name. With several matching circles the last one wins;
                                ' with none the name stays empty.
                                For Each Objekt_kanala As Object In Objekti_kanala
                                    Dim ent_kanala As Entity = trans.GetObject(Objekt_kanala, OpenMode.ForRead)
                                    Dim brojac_kanala As Integer = 0
                                    Dim rb_kanala As ResultBuffer = ent_kanala.GetXDataForApplication("ESScad_KANAL_POSTAVKE_" & naziv_kanala)
                                    If rb_kanala Is Nothing Then
                                        trans.Dispose()
                                        Exit Sub
                                    End If
                                    For Each tv_kanala As TypedValue In rb_kanala
                                        If brojac_kanala = 1 Then ime_kanala = tv_kanala.Value.ToString()
                                        brojac_kanala = brojac_kanala + 1
                                    Next
                                Next
                            End If

                            ' izmjena_lejer_solida receives the new solid's id and the pipe's
                            ' source layer name. The solid is already appended to model space at
                            ' this point.
                            izmjena_lejer_solida(solid.ObjectId, Cijev_sloj(i_cijev))

                            ' Example: type ID, diameter 200, SN 8, material PVC gives "CIJEV
                            ' DN/ID 200 mm, SN8 PVC". Any type other than ID is labelled OD. The
                            ' description carries the plan length, the slope in percent and the
                            ' channel name.
                            Dim oznaka_promjera As String = "OD"
                            If Cijev_tip_promjera(i_cijev) = "ID" Then oznaka_promjera = "ID"
                            Dim naziv_bim As String = "CIJEV DN/" & oznaka_promjera & " " & Cijev_promjer(i_cijev) & " mm, SN" & Cijev_SN(i_cijev) & " " & Cijev_materijal(i_cijev)
                            Dim opis_bim As String = "Duljina: " & Cijev_duljina(i_cijev) & " m, pad cijevi: " & Cijev_pad(i_cijev) & " %, naziv kanala: " & ime_kanala
                            ' Classification runs only in a 64-bit process, and only when ACADVER
                            ' starts with "20" or "21". Each prefix calls its own ESSbim method
                            ' with a different numeric argument. Any other prefix leaves the solid
                            ' unclassified but still committed.
                            If Environment.Is64BitProcess Then
                                Dim verzija As String = CStr(Bricscad.ApplicationServices.Application.GetSystemVariable("ACADVER"))
                                If Left(verzija, 2) = "20" Then ESSbim.cmdMyBimClassifyESSv17(solid.ObjectId, 9, naziv_bim, opis_bim)
                                If Left(verzija, 2) = "21" Then ESSbim.cmdMyBimClassifyESSv18(solid.ObjectId, 35, naziv_bim, opis_bim)
                            End If
                            trans_solida.Commit()
                        Catch ex As System.Exception
                            ed_solida.WriteMessage(vbLf & ex.Message)
                        End Try
                    End Using
                    ' The profile circle and axis line were only sweep inputs. They are erased
                    ' through the outer transaction whether or not the solid was created.
                    krug.Erase()
                    os_cijevi.Erase()

                    'koljeno na kraju cijevi
                    If okno_na_sloju = 0 Then
                        ' Elbow at the pipe's end, under the same condition that shortened the
                        ' axis. A stub solid is swept from the outlet point towards tocka_luka2.
                        ' Then crtaj_luk is called with the shared geometry arguments and the
                        ' pipe's layer.
                        If vrsta_spoja = "KOLJENO" Then
                            kota_pocetka = kota_kraja + CDbl(Cijev_pad(i_cijev)) * Cijev_duljina(i_cijev) * 0.01
                            Dim tocka_luka2 As Point3d = vrati_tocku_2_1(polumjer_vanjski * 1.05, tocka_koljena, vektor_cijevi, vektor_izlaza, "S", "S", udaljenost_zaokruzena, visinska_razlika, "Y")
                            ' The stub's profile circle sits at the elbow point with the outer
                            ' radius, while its path starts at the outlet point. The sweep's base
                            ' point is set to that path start.
                            Dim krug2 As New Circle()
                            krug2.SetDatabaseDefaults(db)
                            krug2.Center = tocka_koljena
                            krug2.Radius = polumjer_vanjski
                            krug2.Visible = True
                            model_prostor.AppendEntity(krug2)
                            trans.AddNewlyCreatedDBObject(krug2, True)
                            Dim os_izlaza As New Line(tocka_izlaza, tocka_luka2)
                            os_izlaza.SetDatabaseDefaults(db)
                            model_prostor.AppendEntity(os_izlaza)
                            trans.AddNewlyCreatedDBObject(os_izlaza, True)
                            ' The stub solid is later translated so its centroid lands on this
                            ' midpoint between the outlet point and tocka_luka2.
                            Dim srednja_tocka_luka As New Point3d((tocka_izlaza.X + tocka_luka2.X) * 0.5, (tocka_izlaza.Y + tocka_luka2.Y) * 0.5, (tocka_izlaza.Z + tocka_luka2.Z) * 0.5)
                            Dim doc_luka As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                            Dim db_luka As Database = doc_luka.Database
                            Dim ed_luka As Editor = doc_luka.Editor
                            Dim profil_luka_id As ObjectId = krug2.ObjectId
                            Dim putanja_luka_id As ObjectId = os_izlaza.ObjectId
                            ' Same nested pattern as the pipe body: the stub survives only if the
                            ' outer transaction commits at the end of this pipe.
                            Using trans_solida As Transaction = db_luka.TransactionManager.StartTransaction()
                                Try
                                    Dim profil As Entity = TryCast(trans_solida.GetObject(profil_luka_id, OpenMode.ForRead), Entity)
                                    Dim putanja As Curve = TryCast(trans_solida.GetObject(putanja_luka_id, OpenMode.ForRead), Curve)
                                    If profil Is Nothing OrElse putanja Is Nothing Then
                                        ed_solida.WriteMessage(vbLf & "Problem opening the selected entities.")
                                        Exit Sub
                                    End If
                                    Dim sweep_opcije As New SweepOptionsBuilder()
                                    sweep_opcije.Align = SweepOptionsAlignOption.AlignSweepEntityToPath
                                    sweep_opcije.BasePoint = putanja.StartPoint
                                    sweep_opcije.Bank = True
                                    Dim solid As New Solid3d()
                                    solid.CreateSweptSolid(profil, putanja, sweep_opcije.ToSweepOptions())
                                    Dim osX As New Vector3d(1, 0, 0)
                                    Dim osY As New Vector3d(0, 1, 0)
                                    Dim osZ As New Vector3d(0, 0, 1)
                                    Dim matrica As Matrix3d = Matrix3d.AlignCoordinateSystem(solid.MassProperties.Centroid, osY, osX, osZ, srednja_tocka_luka, osY, osX, osZ)
                                    solid.TransformBy(matrica)
                                    Dim blok_tablica_solida As BlockTable = trans_solida.GetObject(db_luka.BlockTableId, OpenMode.ForRead)
                                    Dim model_prostor_solida As BlockTableRecord = trans_solida.GetObject(blok_tablica_solida(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                                    model_prostor_solida.AppendEntity(solid)
                                    trans_solida.AddNewlyCreatedDBObject(solid, True)
                                    izmjena_lejer_solida(solid.ObjectId, Cijev_sloj(i_cijev))
                                    ' The stub gets the pipe's layer but, unlike the pipe body, no
                                    ' channel lookup and no BIM classification.
                                    trans_solida.Commit()
                                Catch ex As System.Exception
                                    ed_luka.WriteMessage(vbLf & ex.Message)
                                End Try
                            End Using
                            ' The stub's temporaries are erased first. crtaj_luk then receives the
                            ' same radius, points, vectors, rounded length and height difference
                            ' as the two point functions, plus the pipe's layer.
                            krug2.Erase()
                            os_izlaza.Erase()
                            crtaj_luk(polumjer_vanjski * 1.05, tocka_koljena, vektor_cijevi, vektor_izlaza, "S", "S", udaljenost_zaokruzena, visinska_razlika, Cijev_sloj(i_cijev))
                        End If
                    End If
                    ' Committing the outer transaction makes the temporary erasures and the nested
                    ' solids permanent. Each pipe commits on its own, so a later Exit Sub does not
                    ' undo earlier pipes.
                    trans.Commit()
                    trans.Dispose()
                End Using
            End If
        Next

        'revizijska okna
        For i_okno As Integer = 0 To Okno_oznaka.Count - 1
            ' Only shafts whose joint list has no ";" are built here. Shape OKRUGLO gives a
            ' cylinder and CETVRTASTO a rectangular prism. Any other shape value commits an empty
            ' transaction.
            If InStr(1, Okno_spojevi(i_okno), ";") = 0 Then
                Using trans As Transaction = db.TransactionManager.StartTransaction()
                    Dim blok_tablica As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                    Dim model_prostor As BlockTableRecord = trans.GetObject(blok_tablica(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    ' Dimensions are in centimetres: a diameter of 100 gives radius 50, plus 15,
                    ' times 0.01, which is 0.65. The solid runs from 0.15 below the bottom level
                    ' up to the terrain level. For example, KD 97.80 and KT 100.20 give a cylinder
                    ' 2.55 tall starting at 97.65.
                    If Okno_oblik(i_okno) = "OKRUGLO" Then
                        Dim dimenzije() As String = Okno_dimenzije(i_okno).Split(";"c)
                        Dim polumjer_okna As Double = CDbl(dimenzije(0)) * 0.5
                        polumjer_okna = (polumjer_okna + 15) * 0.01
                        Dim tocka_dna As New Point3d(Okno_pozicija(i_okno).X, Okno_pozicija(i_okno).Y, CDbl(Okno_kota_dna(i_okno)) - 0.15)
                        Dim tocka_vrha As New Point3d(Okno_pozicija(i_okno).X, Okno_pozicija(i_okno).Y, CDbl(Okno_kota_terena(i_okno)))
                        Dim krug As New Circle()
                        krug.SetDatabaseDefaults(db)
                        krug.Center = tocka_dna
                        krug.Radius = polumjer_okna
                        krug.Visible = True
                        model_prostor.AppendEntity(krug)
                        trans.AddNewlyCreatedDBObject(krug, True)
                        Dim os_okna As New Line(tocka_dna, tocka_vrha)
                        os_okna.SetDatabaseDefaults(db)
                        model_prostor.AppendEntity(os_okna)
                        trans.AddNewlyCreatedDBObject(os_okna, True)
                        ' The swept shaft solid's centroid is moved to this axis midpoint, as for
                        ' pipes.
                        Dim srednja_tocka As New Point3d((tocka_dna.X + tocka_vrha.X) / 2, (tocka_dna.Y + tocka_vrha.Y) / 2, (tocka_dna.Z + tocka_vrha.Z) / 2)
                        Dim doc_solida As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                        Dim db_solida As Database = doc_solida.Database
                        Dim ed_solida As Editor = doc_solida.Editor
                        Dim profil_id As ObjectId = krug.ObjectId
                        Dim putanja_id As ObjectId = os_okna.ObjectId
                        Using trans_solida As Transaction = db_solida.TransactionManager.StartTransaction()
                            Try
                                Dim profil As Entity = TryCast(trans_solida.GetObject(profil_id, OpenMode.ForRead), Entity)
                                Dim putanja As Curve = TryCast(trans_solida.GetObject(putanja_id, OpenMode.ForRead), Curve)
                                If profil Is Nothing OrElse putanja Is Nothing Then
                                    ed_solida.WriteMessage(vbLf & "Problem opening the selected entities.")
                                    Exit Sub
                                End If
                                Dim sweep_opcije As New SweepOptionsBuilder()
                                sweep_opcije.Align = SweepOptionsAlignOption.AlignSweepEntityToPath
                                sweep_opcije.BasePoint = putanja.StartPoint
                                sweep_opcije.Bank = True
                                Dim solid As New Solid3d()
                                solid.CreateSweptSolid(profil, putanja, sweep_opcije.ToSweepOptions())
                                Dim osX As New Vector3d(1, 0, 0)
                                Dim osY As New Vector3d(0, 1, 0)
                                Dim osZ As New Vector3d(0, 0, 1)
                                Dim matrica As Matrix3d = Matrix3d.AlignCoordinateSystem(solid.MassProperties.Centroid, osY, osX, osZ, srednja_tocka, osY, osX, osZ)
                                solid.TransformBy(matrica)
                                Dim blok_tablica_solida As BlockTable = trans_solida.GetObject(db_solida.BlockTableId, OpenMode.ForRead)
                                Dim model_prostor_solida As BlockTableRecord = trans_solida.GetObject(blok_tablica_solida(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                                model_prostor_solida.AppendEntity(solid)
                                trans_solida.AddNewlyCreatedDBObject(solid, True)

                                Dim ime_kanala As String = ""
                                ' Same channel lookup as for pipes, keyed by the shaft's layer
                                ' suffix. A layer name under 10 characters again makes Right throw
                                ' into the Catch.
                                Dim naziv_kanala As String = Right(Okno_sloj(i_okno), Okno_sloj(i_okno).Length - 10)
                                Dim Objekti_kanala As New ObjectIdCollection()
                                Dim Vrijednosti_kanala(1) As TypedValue
                                Vrijednosti_kanala.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                                Vrijednosti_kanala.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & naziv_kanala), 1)
                                Dim Filter_kanala As New SelectionFilter(Vrijednosti_kanala)
                                Dim ed_kanala As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim Odabir_kanala As PromptSelectionResult = ed_kanala.SelectAll(Filter_kanala)
                                If Odabir_kanala.Status = PromptStatus.OK Then
                                    Dim Skup_kanala As SelectionSet = Odabir_kanala.Value
                                    Objekti_kanala = New ObjectIdCollection(Skup_kanala.GetObjectIds())
                                    For Each Objekt_kanala As Object In Objekti_kanala
                                        Dim ent_kanala As Entity = trans.GetObject(Objekt_kanala, OpenMode.ForRead)
                                        Dim brojac_kanala As Integer = 0
                                        Dim rb_kanala As ResultBuffer = ent_kanala.GetXDataForApplication("ESScad_KANAL_POSTAVKE_" & naziv_kanala)
                                        If rb_kanala Is Nothing Then
                                            trans.Dispose()
                                            Exit Sub
                                        End If
                                        For Each tv_kanala As TypedValue In rb_kanala
                                            If brojac_kanala = 1 Then ime_kanala = tv_kanala.Value.ToString()
                                            brojac_kanala = brojac_kanala + 1
                                        Next
                                    Next
                                End If

                                izmjena_lejer_solida(solid.ObjectId, Okno_sloj(i_okno))

                                ' The name uses the diameter field as entered, e.g. "KONTROLNO
                                ' OKNO: RO1, vel.: fi100 cm, naziv kanala: K1". The description
                                ' lists terrain (KT), inlet (KU), outlet (KI) and bottom (KD)
                                ' levels as stored text.
                                Dim naziv_bim As String = "KONTROLNO OKNO: " & Okno_naziv(i_okno) & ", vel.: fi" & dimenzije(0) & " cm, naziv kanala: " & ime_kanala
                                Dim opis_bim As String = ""
                                opis_bim = "KT=" & Okno_kota_terena(i_okno) & " m.n.m., "
                                ' A single inlet level is written as KU. Several are numbered from
                                ' 1 in list order, e.g. "99.10;99.30" gives KU1=99.10 and
                                ' KU2=99.30.
                                If InStr(1, Okno_kote_ulaza(i_okno), ";") = 0 Then
                                    opis_bim = opis_bim & " KU=" & Okno_kote_ulaza(i_okno) & " m.n.m., "
                                Else
                                    Dim kote_ulaza() As String = Okno_kote_ulaza(i_okno).Split(";"c)
                                    Dim redni_broj As Integer = 0
                                    For i_ku As Integer = 0 To UBound(kote_ulaza)
                                        redni_broj = i_ku + 1
                                        opis_bim = opis_bim & "KU" & redni_broj.ToString() & "=" & kote_ulaza(i_ku) & " m.n.m., "
                                    Next
                                End If
                                opis_bim = opis_bim & "KI=" & Okno_kota_izlaza(i_okno) & " m.n.m., "
                                opis_bim = opis_bim & "KD=" & Okno_kota_dna(i_okno) & " m.n.m."
                                ' Kind S replaces the name's prefix with SLIVNIK and keeps the
                                ' rest of the text unchanged.
                                If Okno_vrsta(i_okno) = "S" Then
                                    naziv_bim = "SLIVNIK: " & Okno_naziv(i_okno) & ", vel.: fi" & dimenzije(0) & " cm, naziv kanala: " & ime_kanala
                                End If
                                If Environment.Is64BitProcess Then
                                    Dim verzija As String = CStr(Bricscad.ApplicationServices.Application.GetSystemVariable("ACADVER"))
                                    If Left(verzija, 2) = "20" Then ESSbim.cmdMyBimClassifyESSv17(solid.ObjectId, 9, naziv_bim, opis_bim)
                                    If Left(verzija, 2) = "21" Then ESSbim.cmdMyBimClassifyESSv18(solid.ObjectId, 35, naziv_bim, opis_bim)
                                End If
                                trans_solida.Commit()
                            Catch ex As System.Exception
                                ed_solida.WriteMessage(vbLf & ex.Message)
                            End Try
                        End Using
                        krug.Erase()
                        os_okna.Erase()
                    End If

                    ' Width and length each get 30 added before the cm to m conversion, e.g. 80 ×
                    ' 100 becomes 1.10 × 1.30. The bottom and top points follow the same rules as
                    ' round shafts: 0.15 below the bottom level, and the terrain level.
                    If Okno_oblik(i_okno) = "CETVRTASTO" Then
                        Dim dimenzije() As String = Okno_dimenzije(i_okno).Split(";"c)
                        Dim sirina_okna As Double = CDbl(dimenzije(0))
                        sirina_okna = (sirina_okna + 30) * 0.01
                        Dim duljina_okna As Double = CDbl(dimenzije(1))
                        duljina_okna = (duljina_okna + 30) * 0.01
                        Dim tocka_dna As New Point3d(Okno_pozicija(i_okno).X, Okno_pozicija(i_okno).Y, CDbl(Okno_kota_dna(i_okno)) - 0.15)
                        Dim tocka_vrha As New Point3d(Okno_pozicija(i_okno).X, Okno_pozicija(i_okno).Y, CDbl(Okno_kota_terena(i_okno)))
                        ' Corners are reached by walking with PolarPoint from the bottom point:
                        ' half the length along kut270, then width along kut180, length along
                        ' kut90, width along kut0 and length along kut270. Each angle is offset by
                        ' the block rotation. The first corner is repeated at the end so the
                        ' profile closes.
                        Dim tocka_stranice As Point3d = PolarPoint(tocka_dna, kut270 + Okno_rotacija(i_okno), duljina_okna / 2)
                        Dim kutna_tocka1 As Point3d = PolarPoint(tocka_stranice, kut180 + Okno_rotacija(i_okno), sirina_okna)
                        Dim kutna_tocka2 As Point3d = PolarPoint(kutna_tocka1, kut90 + Okno_rotacija(i_okno), duljina_okna)
                        Dim kutna_tocka3 As Point3d = PolarPoint(kutna_tocka2, kut0 + Okno_rotacija(i_okno), sirina_okna)
                        Dim kutna_tocka4 As Point3d = PolarPoint(kutna_tocka3, kut270 + Okno_rotacija(i_okno), duljina_okna)
                        Dim tocke() As Point3d = New Point3d() {kutna_tocka1, kutna_tocka2, kutna_tocka3, kutna_tocka4, kutna_tocka1}
                        Dim kolekcija_tocaka As New Point3dCollection(tocke)
                        ' The polyline is appended to model space before any vertex, because
                        ' AppendVertex on a Polyline3d needs a database-resident polyline. Each
                        ' vertex is then registered with the transaction.
                        Dim poligon As New Polyline3d()
                        model_prostor.AppendEntity(poligon)
                        trans.AddNewlyCreatedDBObject(poligon, True)
                        For Each tocka As Point3d In kolekcija_tocaka
                            Dim vrh As New PolylineVertex3d(tocka)
                            poligon.AppendVertex(vrh)
                            trans.AddNewlyCreatedDBObject(vrh, True)
                        Next
                        Dim os_okna As New Line(tocka_dna, tocka_vrha)
                        os_okna.SetDatabaseDefaults(db)
                        model_prostor.AppendEntity(os_okna)
                        trans.AddNewlyCreatedDBObject(os_okna, True)
                        Dim srednja_tocka As New Point3d((tocka_dna.X + tocka_vrha.X) / 2, (tocka_dna.Y + tocka_vrha.Y) / 2, (tocka_dna.Z + tocka_vrha.Z) / 2)
                        Dim doc_solida As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                        Dim db_solida As Database = doc_solida.Database
                        Dim ed_solida As Editor = doc_solida.Editor
                        ' The closed polyline replaces the circle as the profile. The sweep,
                        ' translation, channel lookup and BIM steps follow the round-shaft
                        ' pattern.
                        Dim profil_id As ObjectId = poligon.ObjectId
                        Dim putanja_id As ObjectId = os_okna.ObjectId
                        Using trans_solida As Transaction = db_solida.TransactionManager.StartTransaction()
                            Try
                                Dim profil As Entity = TryCast(trans_solida.GetObject(profil_id, OpenMode.ForRead), Entity)
                                Dim putanja As Curve = TryCast(trans_solida.GetObject(putanja_id, OpenMode.ForRead), Curve)
                                If profil Is Nothing OrElse putanja Is Nothing Then
                                    ed_solida.WriteMessage(vbLf & "Problem opening the selected entities.")
                                    Exit Sub
                                End If
                                Dim sweep_opcije As New SweepOptionsBuilder()
                                sweep_opcije.Align = SweepOptionsAlignOption.AlignSweepEntityToPath
                                sweep_opcije.BasePoint = putanja.StartPoint
                                sweep_opcije.Bank = True
                                Dim solid As New Solid3d()
                                solid.CreateSweptSolid(profil, putanja, sweep_opcije.ToSweepOptions())
                                Dim osX As New Vector3d(1, 0, 0)
                                Dim osY As New Vector3d(0, 1, 0)
                                Dim osZ As New Vector3d(0, 0, 1)
                                Dim matrica As Matrix3d = Matrix3d.AlignCoordinateSystem(solid.MassProperties.Centroid, osY, osX, osZ, srednja_tocka, osY, osX, osZ)
                                solid.TransformBy(matrica)
                                Dim blok_tablica_solida As BlockTable = trans_solida.GetObject(db_solida.BlockTableId, OpenMode.ForRead)
                                Dim model_prostor_solida As BlockTableRecord = trans_solida.GetObject(blok_tablica_solida(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                                model_prostor_solida.AppendEntity(solid)
                                trans_solida.AddNewlyCreatedDBObject(solid, True)

                                Dim ime_kanala As String = ""
                                Dim naziv_kanala As String = Right(Okno_sloj(i_okno), Okno_sloj(i_okno).Length - 10)
                                Dim Objekti_kanala As New ObjectIdCollection()
                                Dim Vrijednosti_kanala(1) As TypedValue
                                Vrijednosti_kanala.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                                Vrijednosti_kanala.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & naziv_kanala), 1)
                                Dim Filter_kanala As New SelectionFilter(Vrijednosti_kanala)
                                Dim ed_kanala As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim Odabir_kanala As PromptSelectionResult = ed_kanala.SelectAll(Filter_kanala)
                                If Odabir_kanala.Status = PromptStatus.OK Then
                                    Dim Skup_kanala As SelectionSet = Odabir_kanala.Value
                                    Objekti_kanala = New ObjectIdCollection(Skup_kanala.GetObjectIds())
                                    For Each Objekt_kanala As Object In Objekti_kanala
                                        Dim ent_kanala As Entity = trans.GetObject(Objekt_kanala, OpenMode.ForRead)
                                        Dim brojac_kanala As Integer = 0
                                        Dim rb_kanala As ResultBuffer = ent_kanala.GetXDataForApplication("ESScad_KANAL_POSTAVKE_" & naziv_kanala)
                                        If rb_kanala Is Nothing Then
                                            trans.Dispose()
                                            Exit Sub
                                        End If
                                        For Each tv_kanala As TypedValue In rb_kanala
                                            If brojac_kanala = 1 Then ime_kanala = tv_kanala.Value.ToString()
                                            brojac_kanala = brojac_kanala + 1
                                        Next
                                    Next
                                End If

                                izmjena_lejer_solida(solid.ObjectId, Okno_sloj(i_okno))

                                ' The size is written as width x length in centimetres as entered,
                                ' e.g. "vel.: 80x100 cm".
                                Dim naziv_bim As String = "KONTROLNO OKNO: " & Okno_naziv(i_okno) & ", vel.: " & dimenzije(0) & "x" & dimenzije(1) & " cm, naziv kanala: " & ime_kanala
                                Dim opis_bim As String = ""
                                opis_bim = "KT=" & Okno_kota_terena(i_okno) & " m.n.m., "
                                If InStr(1, Okno_kote_ulaza(i_okno), ";") = 0 Then
                                    opis_bim = opis_bim & " KU=" & Okno_kote_ulaza(i_okno) & " m.n.m., "
                                Else
                                    Dim kote_ulaza() As String = Okno_kote_ulaza(i_okno).Split(";"c)
                                    Dim redni_broj As Integer = 0
                                    For i_ku As Integer = 0 To UBound(kote_ulaza)
                                        redni_broj = i_ku + 1
                                        opis_bim = opis_bim & "KU" & redni_broj.ToString() & "=" & kote_ulaza(i_ku) & " m.n.m., "
                                    Next
                                End If
                                opis_bim = opis_bim & "KI=" & Okno_kota_izlaza(i_okno) & " m.n.m., "
                                opis_bim = opis_bim & "KD=" & Okno_kota_dna(i_okno) & " m.n.m."
                                If Okno_vrsta(i_okno) = "S" Then
                                    naziv_bim = "SLIVNIK: " & Okno_naziv(i_okno) & ", vel.: " & dimenzije(0) & "x" & dimenzije(1) & " cm, naziv kanala: " & ime_kanala
                                End If
                                If Environment.Is64BitProcess Then
                                    Dim verzija As String = CStr(Bricscad.ApplicationServices.Application.GetSystemVariable("ACADVER"))
                                    If Left(verzija, 2) = "20" Then ESSbim.cmdMyBimClassifyESSv17(solid.ObjectId, 9, naziv_bim, opis_bim)
                                    If Left(verzija, 2) = "21" Then ESSbim.cmdMyBimClassifyESSv18(solid.ObjectId, 35, naziv_bim, opis_bim)
                                End If
                                trans_solida.Commit()
                            Catch ex As System.Exception
                                ed_solida.WriteMessage(vbLf & ex.Message)
                            End Try
                        End Using
                        ' The temporary polyline and axis are erased through the outer
                        ' transaction, as for round shafts.
                        poligon.Erase()
                        os_okna.Erase()
                    End If
                    ' Each shaft commits separately, which keeps its solid and makes its temporary
                    ' erasures permanent.
                    trans.Commit()
                    trans.Dispose()
                End Using
            End If
        Next

    End Sub

End Module
