Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Globalization.CultureInfo
Imports System.Math
Imports Teigha.Colors
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Partial Module Module2
    ''' <summary>
    ''' Draws one numbered cross-section. It asks for the section number, the zero-station ESScad
    ''' pipe, a selection of pipes and installations, the two section points and an insertion point.
    ''' It then draws the header table, the height scale, the section line with its end marks, the
    ''' terrain line, and each crossing with its circle and three row values.
    ''' </summary>
    Sub poprecni()
        ' The one terrain polyline of the section. Only one of the two terrain branches further
        ' down fills and appends it, so a single instance serves the whole run.
        Dim pl_prof As New Polyline
        ' DN values of the accepted pipes, added in the same order as their ids in
        ' id_cijevi_uz_prof, so index i of both lists refers to the same pipe.
        Dim sloj_cijevi_uz_prof As New List(Of String)
        ' Filled during the selection scan for each installation line, in step with id_cijevi. The
        ' value added is whatever Rezultat_string holds at that moment.
        Dim sloj_cijevi As New List(Of String)
        ' Same as sloj_cijevi but for installation polylines, kept in step with id_cijevi_pol.
        Dim sloj_cijevi_pol As New List(Of String)
        ' Ids of installation polylines. The last drawing loop walks this list and reads each
        ' entity's ESScad_INSTALACIJE xdata again.
        Dim id_cijevi_pol As New List(Of ObjectId)
        ' Ids of installation lines. They are drawn by their own loop after the pipes, with their
        ' levels taken from the Z of the line ends.
        Dim id_cijevi As New List(Of ObjectId)
        ' Ids of pipes that passed the CIJEV test, in selection order. The pipe loop reopens them
        ' by index, and in 2D terrain mode the last index of this list triggers the two closing
        ' terrain points.
        Dim id_cijevi_uz_prof As New List(Of ObjectId)
        ' Terrain vertices, already in drawing coordinates. X is pozicija_presjeka.X plus the
        ' distance along the section, and Y is pozicija_presjeka.Y plus the level minus pos. Both
        ' terrain branches fill this list before pl_prof is built from it.
        Dim prof_teren_tocke As New List(Of Point2d)
        ' Holds xdata slot 1. For ESScad pipes it feeds the manhole key lookups. For installations
        ' it is read as the diameter in millimetres, so there it must be numeric text or CDbl
        ' throws.
        Dim Rezultat_string As String = "0"
        ' Each of the thirty slot holders lives for the whole command and is shared by every
        ' record read, so each read overwrites only the slots its record actually has. They all
        ' start as "0", which keeps numeric conversions working for short records.
        Dim orijentir_string, povrsina_string, stacionaza_string_pik, ID_pik, trasa_pik, OD_pik, SDR_pik, vrsta_pik,
          Istezanje_pik, sirina_pik As String
        Dim ID_sloj As String = "0"
        Dim DN_pik, ktU_pik, ktI_pik, trasaKU_pik, trasaKI_pik, p12_2005, p13_2005, niveleta_pik,
          stacionaza_ppik, debljina_pik As String
        Dim trasa_string As String = "0"
        Dim ID_OD_pik As String
        Dim OD_string As String = "0"
        Dim DN_string As String = "0"
        Dim SDR_string As String = "0"
        Dim vrsta_string As String = "0"
        Dim Istezanje_string As String = "0"
        Dim sirina_string As String = "0"
        orijentir_string = "0"
        povrsina_string = "0"
        stacionaza_string_pik = "0"
        ID_pik = "0"
        trasa_pik = "0"
        OD_pik = "0"
        SDR_pik = "0"
        vrsta_pik = "0"
        Istezanje_pik = "0"
        sirina_pik = "0"
        DN_pik = "0"
        ktU_pik = "0"
        ktI_pik = "0"
        trasaKU_pik = "0"
        trasaKI_pik = "0"
        p12_2005 = "0"
        p13_2005 = "0"
        niveleta_pik = "0"
        stacionaza_ppik = "0"
        debljina_pik = "0"
        ID_OD_pik = "0"

        ' Terrain level at the manhole found for the last accepted pipe. It sizes the height scale
        ' and sets pos. In 2D mode it is also the terrain level used for every installation.
        Dim kota_terena As Double = 0.0
        ' Level of the same manhole read with "KN". Only the scale height depends on it.
        Dim kota_niveleta As Double = 0.0
        ' Becomes 1 once any pipe passes the CIJEV test. Every prompt and drawing step after the
        ' selection depends on it.
        Dim brojac As Integer = 0
        ' 1 when the current selected entity carries ESScad xdata. 0 when it passed the filter
        ' only through ESScad_INSTALACIJE.
        Dim provjeri_CIJEV As Integer = 0

        ' Every prompt and the database come from the document that is active when the command
        ' starts.
        Dim WorkingDoc As Document =
                        Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = WorkingDoc.Database
        ' Elevation that maps onto the section's base line. It is assigned once, after the height
        ' scale, and read by every later terrain, pipe and installation point.
        Dim pos As Integer
        ' j walks the terrain vertex list during ordered insertion and cnt walks the palette rows.
        ' Both are reused for every pipe.
        Dim j, cnt As Integer
        ' Starts as the picked pipe's start point and is later replaced by the crossing of the
        ' section with the zero-station axis. Every printed offset is measured relative to it.
        Dim Pocetna_tocka As Teigha.Geometry.Point3d
        ' Kept from the first pick. It is opened through acTransOsi, which stays open to the end,
        ' so its end points can still be read when the flattened axis copy is built.
        Dim linija_cijevi As Line
        ' Reused each time the zero-station pick is repeated through the label below.
        Dim promptOptiona As PromptEntityOptions

        ' Zero is accepted, negative numbers are rejected, and an empty reply is not allowed, so a
        ' number is always available for the title and end marks.
        Dim brojPresjeka As New PromptIntegerOptions("")
        brojPresjeka.Message = vbCrLf & "Upisite broj presjeka: "
        brojPresjeka.AllowZero = True
        brojPresjeka.AllowNegative = False
        brojPresjeka.AllowNone = False

        ' Blocks until the user enters a number or cancels. The options above rule out empty and
        ' negative replies.
        Dim brojacPresjeka As PromptIntegerResult = WorkingDoc.Editor.GetInteger(brojPresjeka)
        ' Cancelling here returns before any transaction has started, so the drawing is untouched.
        If brojacPresjeka.Status <> PromptStatus.OK Then Return
        Dim brojacPresjekaS As String
        ' This string form goes into the title text and both end marks.
        brojacPresjekaS = brojacPresjeka.Value.ToString

' Target of the GoTo jumps that restart the zero-station pick after an unsuitable line.
KOTA_RJESENJA_NIVELETE:

        ' Runs once: Exit While at the bottom ends it, and only the GoTo back to
        ' KOTA_RJESENJA_NIVELETE repeats the pick.
        While (1)

            ' The prompt asks for the zero-station object. That pick fixes the axis that later
            ' becomes the origin of all offsets.
            promptOptiona = New PromptEntityOptions(vbLf & "Oznacite ESScad cijev (objekat nulte stacionaze) :")
            Dim edtr As Editor = WorkingDoc.Editor
            promptOptiona.SetRejectMessage("Niste oznacili cijev:" & vbCrLf)
            ' Exact matching is set to True, so only Line objects are accepted. Any other pick
            ' shows the reject message and the editor asks again.
            promptOptiona.AddAllowedClass(GetType(Line), True)
            ' Declared as Object, so status and objectid below are late-bound and compile only
            ' with Option Strict Off.
            Dim entity As Object = edtr.GetEntity(promptOptiona)
            ' Only OK, Cancel and Error are handled. Any other status falls through to Exit While
            ' and ends the command without drawing.
            Select Case entity.status
                Case PromptStatus.OK

                    ' Outer transaction for the whole command. acTrans1, acTrans and the profile
                    ' transactions are nested in it, so nothing drawn is kept unless this one
                    ' reaches its Commit. Any Return inside it discards the run.
                    Using acTransOsi As Transaction = acCurDb.TransactionManager.StartTransaction
                        ' entity is late-bound here, and ObjectId.GetObject opens the object
                        ' through the top transaction, which is acTransOsi.
                        Dim acEnt As Entity = entity.objectid.getobject(OpenMode.ForRead)
                        ' Guards the cast below. A non-Line skips every step and goes straight to
                        ' the outer Commit.
                        If TypeOf acEnt Is Line Then
                            linija_cijevi = acEnt
                            Dim acRegAppTbl As RegAppTable
                            ' ESScad is registered inside acTransOsi, so the registration is kept
                            ' only if the outer Commit is reached.
                            acRegAppTbl = acTransOsi.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                            If Not acRegAppTbl.Has("ESScad") Then
                                acRegAppTbl.UpgradeOpen()
                                Dim acRegAppTblRcd As New RegAppTableRecord
                                acRegAppTblRcd.Name = "ESScad"
                                acRegAppTbl.Add(acRegAppTblRcd)
                                acTransOsi.AddNewlyCreatedDBObject(acRegAppTblRcd, True)
                            End If
                            Dim rb As ResultBuffer
                            ' Nothing is returned when the line has no xdata under ESScad. Only
                            ' its presence is tested here, and the values are not read.
                            rb = acEnt.GetXDataForApplication("ESScad")
                            ' A line without ESScad xdata, or one on ESS_S_CIJEV, is not accepted
                            ' as the zero-station pipe. The jump leaves both Using blocks,
                            ' disposing the transaction, and asks for the pick again.
                            If rb Is Nothing Then
                                acRegAppTbl.Dispose()
                                acTransOsi.Dispose()
                                GoTo KOTA_RJESENJA_NIVELETE
                            Else
                                If acEnt.Layer = "ESS_S_CIJEV" Then
                                    acRegAppTbl.Dispose()
                                    acTransOsi.Dispose()
                                    GoTo KOTA_RJESENJA_NIVELETE
                                End If
                            End If
                            Pocetna_tocka = linija_cijevi.StartPoint
                            ' Four slots, 0 to 3, holding the opening operator, two application
                            ' names and the closing operator.
                            Dim values(3) As TypedValue
                            ' The <or ... or> pair lets through entities with xdata for either
                            ' application: ESScad pipes and ESScad_INSTALACIJE installations.
                            ' Entities with neither never reach the loop below.
                            values.SetValue(New TypedValue(DxfCode.Operator, "<or"), 0)
                            values.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_INSTALACIJE"), 1)
                            values.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 2)
                            values.SetValue(New TypedValue(DxfCode.Operator, "or>"), 3)
                            ' The filter is applied while the user selects, so entities without
                            ' either application never enter the selection set.
                            Dim filter As SelectionFilter = New SelectionFilter(values)
                            Dim psr As PromptSelectionResult = WorkingDoc.Editor.GetSelection(filter)
                            ' A cancelled or empty selection skips the scan and leaves brojac at
                            ' 0, so no further prompts follow.
                            If psr.Status = PromptStatus.OK Then
                                ' Nested in acTransOsi. It only reads entities and may register
                                ' ESScad, and its commit passes changes up to the outer
                                ' transaction.
                                Using acTrans1 As Transaction = acCurDb.TransactionManager.StartTransaction
                                    Dim Presjek As SelectionSet = psr.Value
                                    Dim idArrayPresjeka As New ObjectIdCollection
                                    ' Copies the selected ids into a collection that For Each can
                                    ' walk.
                                    idArrayPresjeka = New ObjectIdCollection(Presjek.GetObjectIds)
                                    Dim acObjIdPresjeka As ObjectId
                                    Dim acEntPresjeka As Entity
                                    For Each acObjIdPresjeka In idArrayPresjeka
                                        ' Opened for read only, because the scan changes no
                                        ' selected entity.
                                        acEntPresjeka = acTrans1.GetObject(acObjIdPresjeka, OpenMode.ForRead)
                                        Dim acRegAppTblP As RegAppTable
                                        ' The table is fetched and checked for every entity. After
                                        ' the first registration Has returns True and the upgrade
                                        ' is skipped.
                                        acRegAppTblP = acTrans1.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                        If Not acRegAppTblP.Has("ESScad") Then
                                            acRegAppTblP.UpgradeOpen()
                                            Dim acRegAppTblRcd As New RegAppTableRecord
                                            acRegAppTblRcd.Name = "ESScad"
                                            acRegAppTblP.Add(acRegAppTblRcd)
                                            acTrans1.AddNewlyCreatedDBObject(acRegAppTblRcd, True)
                                        End If
                                        Dim pozicija As Integer
                                        Dim rbP As ResultBuffer

                                        ' Reset for each entity, so slot numbering starts at the
                                        ' application name every time.
                                        pozicija = 0

                                        ' Nothing here means the entity passed the filter only
                                        ' through its ESScad_INSTALACIJE xdata.
                                        rbP = acEntPresjeka.GetXDataForApplication("ESScad")

                                        ' An entity without ESScad xdata passed the filter only by
                                        ' carrying ESScad_INSTALACIJE xdata, so it is treated as a
                                        ' crossing installation. Lines and polylines go to
                                        ' separate lists, and any other entity type is ignored.
                                        If rbP Is Nothing Then
                                            provjeri_CIJEV = 0
                                            If TypeOf acEntPresjeka Is Polyline Then
                                                Dim acLinePresjeka As Polyline
                                                acLinePresjeka = acEntPresjeka
                                                ' Polyline installations are drawn in the last loop,
                                                ' where their level is the terrain plus the polyline
                                                ' Elevation.
                                                id_cijevi_pol.Add(acEntPresjeka.ObjectId)
                                            End If
                                            If TypeOf acEntPresjeka Is Line Then
                                                ' Line installations get their level from the Z
                                                ' values of their end points in their own loop.
                                                id_cijevi.Add(acEntPresjeka.ObjectId)
                                            End If
                                        Else
                                            ' ESScad entities are parsed below and then tested for
                                            ' the CIJEV tag before they count as pipes.
                                            provjeri_CIJEV = 1
                                        End If
                                        '1. Detektiraj importovanu ESScad cijev - dio vezan eksplicitno za ESScad cijev

                                        If provjeri_CIJEV = 1 Then
                                            ' GetXDataForApplication returns the application name
                                            ' as the first value, so slot 0 is skipped and slots 1
                                            ' to 30 fill the fields in a fixed order. DN comes
                                            ' from slot 5, ID_sloj from slot 2, the wall thickness
                                            ' from slot 29 and the ID/OD flag from slot 30. The
                                            ' fields are not cleared between entities. A record
                                            ' with fewer values leaves its later fields as the
                                            ' previous entity set them, or as "0".
                                            For Each TV As TypedValue In rbP
                                                If pozicija = 1 Then Rezultat_string = TV.Value.ToString
                                                If pozicija = 2 Then ID_sloj = TV.Value.ToString
                                                If pozicija = 3 Then trasa_string = TV.Value.ToString
                                                If pozicija = 4 Then OD_string = TV.Value.ToString
                                                If pozicija = 5 Then DN_string = TV.Value.ToString
                                                If pozicija = 6 Then SDR_string = TV.Value.ToString
                                                If pozicija = 7 Then vrsta_string = TV.Value.ToString
                                                If pozicija = 8 Then Istezanje_string = TV.Value.ToString
                                                If pozicija = 9 Then sirina_string = TV.Value.ToString
                                                If pozicija = 10 Then orijentir_string = TV.Value.ToString
                                                If pozicija = 11 Then povrsina_string = TV.Value.ToString
                                                If pozicija = 12 Then stacionaza_string_pik = TV.Value.ToString
                                                If pozicija = 13 Then ID_pik = TV.Value.ToString
                                                If pozicija = 14 Then trasa_pik = TV.Value.ToString
                                                If pozicija = 15 Then OD_pik = TV.Value.ToString
                                                If pozicija = 16 Then SDR_pik = TV.Value.ToString
                                                If pozicija = 17 Then vrsta_pik = TV.Value.ToString
                                                If pozicija = 18 Then Istezanje_pik = TV.Value.ToString
                                                If pozicija = 19 Then sirina_pik = TV.Value.ToString
                                                If pozicija = 20 Then DN_pik = TV.Value.ToString
                                                If pozicija = 21 Then ktU_pik = TV.Value.ToString
                                                If pozicija = 22 Then ktI_pik = TV.Value.ToString
                                                If pozicija = 23 Then trasaKU_pik = TV.Value.ToString
                                                If pozicija = 24 Then trasaKI_pik = TV.Value.ToString
                                                If pozicija = 25 Then p12_2005 = TV.Value.ToString
                                                If pozicija = 26 Then p13_2005 = TV.Value.ToString
                                                If pozicija = 27 Then niveleta_pik = TV.Value.ToString
                                                If pozicija = 28 Then stacionaza_ppik = TV.Value.ToString
                                                If pozicija = 29 Then debljina_pik = TV.Value.ToString
                                                If pozicija = 30 Then ID_OD_pik = TV.Value.ToString

                                                pozicija = pozicija + 1
                                            Next
                                            Dim rastavljac As Double
                                            rastavljac = 0.6
                                            ' 0.6 formatted in the current culture gives "0.6" or
                                            ' "0,6", so its second character is the decimal
                                            ' separator CDbl will expect here. Every field is
                                            ' rewritten to use that separator so values stored
                                            ' under either culture still parse: on a "." system
                                            ' "2,5" becomes "2.5". All 30 fields are converted,
                                            ' text fields included, so any comma or dot inside a
                                            ' text field is changed too.
                                            If Mid(rastavljac.ToString, 2, 1) = "." Then
                                                Rezultat_string = Rezultat_string.Replace(",", ".")
                                                ID_sloj = ID_sloj.Replace(",", ".")
                                                trasa_string = trasa_string.Replace(",", ".")
                                                OD_string = OD_string.Replace(",", ".")
                                                DN_string = DN_string.Replace(",", ".")
                                                SDR_string = SDR_string.Replace(",", ".")
                                                vrsta_string = vrsta_string.Replace(",", ".")
                                                Istezanje_string = Istezanje_string.Replace(",", ".")
                                                sirina_string = sirina_string.Replace(",", ".")
                                                orijentir_string = orijentir_string.Replace(",", ".")
                                                povrsina_string = povrsina_string.Replace(",", ".")
                                                stacionaza_string_pik = stacionaza_string_pik.Replace(",", ".")
                                                ID_pik = ID_pik.Replace(",", ".")
                                                trasa_pik = trasa_pik.Replace(",", ".")
                                                OD_pik = OD_pik.Replace(",", ".")
                                                SDR_pik = SDR_pik.Replace(",", ".")
                                                vrsta_pik = vrsta_pik.Replace(",", ".")
                                                Istezanje_pik = Istezanje_pik.Replace(",", ".")
                                                sirina_pik = sirina_pik.Replace(",", ".")
                                                DN_pik = DN_pik.Replace(",", ".")
                                                ktU_pik = ktU_pik.Replace(",", ".")
                                                ktI_pik = ktI_pik.Replace(",", ".")
                                                trasaKU_pik = trasaKU_pik.Replace(",", ".")
                                                trasaKI_pik = trasaKI_pik.Replace(",", ".")
                                                p12_2005 = p12_2005.Replace(",", ".")
                                                p13_2005 = p13_2005.Replace(",", ".")
                                                niveleta_pik = niveleta_pik.Replace(",", ".")
                                                stacionaza_ppik = stacionaza_ppik.Replace(",", ".")
                                                debljina_pik = debljina_pik.Replace(",", ".")
                                                ID_OD_pik = ID_OD_pik.Replace(",", ".")
                                            End If

                                            If Mid(rastavljac.ToString, 2, 1) = "," Then
                                                Rezultat_string = Rezultat_string.Replace(".", ",")
                                                ID_sloj = ID_sloj.Replace(".", ",")
                                                trasa_string = trasa_string.Replace(".", ",")
                                                OD_string = OD_string.Replace(".", ",")
                                                DN_string = DN_string.Replace(".", ",")
                                                SDR_string = SDR_string.Replace(".", ",")
                                                vrsta_string = vrsta_string.Replace(".", ",")
                                                Istezanje_string = Istezanje_string.Replace(".", ",")
                                                sirina_string = sirina_string.Replace(".", ",")
                                                orijentir_string = orijentir_string.Replace(".", ",")
                                                povrsina_string = povrsina_string.Replace(".", ",")
                                                stacionaza_string_pik = stacionaza_string_pik.Replace(".", ",")
                                                ID_pik = ID_pik.Replace(".", ",")
                                                trasa_pik = trasa_pik.Replace(".", ",")
                                                OD_pik = OD_pik.Replace(".", ",")
                                                SDR_pik = SDR_pik.Replace(".", ",")
                                                vrsta_pik = vrsta_pik.Replace(".", ",")
                                                Istezanje_pik = Istezanje_pik.Replace(".", ",")
                                                sirina_pik = sirina_pik.Replace(".", ",")
                                                DN_pik = DN_pik.Replace(".", ",")
                                                ktU_pik = ktU_pik.Replace(".", ",")
                                                ktI_pik = ktI_pik.Replace(".", ",")
                                                trasaKU_pik = trasaKU_pik.Replace(".", ",")
                                                trasaKI_pik = trasaKI_pik.Replace(".", ",")
                                                p12_2005 = p12_2005.Replace(".", ",")
                                                p13_2005 = p13_2005.Replace(".", ",")
                                                niveleta_pik = niveleta_pik.Replace(".", ",")
                                                stacionaza_ppik = stacionaza_ppik.Replace(".", ",")
                                                debljina_pik = debljina_pik.Replace(".", ",")
                                                ID_OD_pik = ID_OD_pik.Replace(".", ",")
                                            End If

                                        End If
                                        ' Each installation records the current Rezultat_string in
                                        ' the list that matches its type.
                                        If provjeri_CIJEV = 0 Then
                                            If TypeOf acEntPresjeka Is Polyline Then sloj_cijevi_pol.Add(Rezultat_string)
                                            If TypeOf acEntPresjeka Is Line Then sloj_cijevi.Add(Rezultat_string)
                                        End If


                                        If provjeri_CIJEV = 1 Then

                                            ' Only ESScad entities tagged CIJEV in slot 2 and not
                                            ' on ESS_S_CIJEV are drawn as pipes. Each one sets
                                            ' brojac and overwrites kota_terena and kota_niveleta,
                                            ' so the scale is sized from the last such pipe in the
                                            ' selection.
                                            If ID_sloj = "CIJEV" And acEntPresjeka.Layer <> "ESS_S_CIJEV" Then
                                                brojac = 1
                                                ' Only the id is kept. The drawing loop reopens each
                                                ' pipe and reads its xdata again.
                                                id_cijevi_uz_prof.Add(acEntPresjeka.ObjectId)
                                                ' Stays parallel to id_cijevi_uz_prof: entry i holds
                                                ' the DN of pipe i.
                                                sloj_cijevi_uz_prof.Add(DN_string)
                                                Dim oznaka_sloja, oznaka_cijevi As String
                                                Dim vratiPoz As Teigha.Geometry.Point3d

                                                ' Drops the first 10 characters of the layer name to
                                                ' get the pipe mark, so a 14-character layer name
                                                ' keeps its last 4. A layer name shorter than 10
                                                ' characters gives Right a negative length, which
                                                ' throws.
                                                oznaka_sloja = Right(acEntPresjeka.Layer, acEntPresjeka.Layer.Length - 10)
                                                ' The returned string is the key for the manhole
                                                ' lookups. It is built from slot 1 and the layer
                                                ' suffix of this pipe.
                                                oznaka_cijevi = crtanje_uzduznog_module.oib_cijevi_prije(Rezultat_string, oznaka_sloja)
                                                ' Only the Z of the returned point is used here, as
                                                ' the terrain level that sizes the scale.
                                                vratiPoz = vrati_poziciju_i_kt_okna(oznaka_cijevi)
                                                kota_terena = vratiPoz.Z
                                                ' kota_niveleta is the KN level of the manhole found
                                                ' for this pipe. Together with kota_terena it sets
                                                ' how tall the height scale is drawn.
                                                kota_niveleta = vrati_kotu_uljeva_ili_izljeva(oznaka_cijevi, acEntPresjeka.Layer, "KN")
                                            End If
                                        End If
                                    Next

                                    ' Commit hands any ESScad registration up to acTransOsi before
                                    ' the point prompts below start.
                                    acTrans1.Commit()
                                    acTrans1.Dispose()
                                End Using
                            End If
                            ' Nothing more is asked or drawn unless the selection held at least
                            ' one pipe accepted above. A cancelled or empty selection ends at the
                            ' outer Commit with no change drawn.
                            If brojac = 1 Then

                                ' A single result variable is reused for all three point prompts,
                                ' so each status test must follow its own prompt.
                                Dim PromtPoints4 As PromptPointResult
                                Dim promptOpcije_osa As New PromptPointOptions("")

                                ' The first point has no base point, so no rubber band is drawn
                                ' while it is chosen.
                                promptOpcije_osa.Message = vbLf & "Oznacite prvu tocku linije presjeka (ili pritisnite ESC za izlaz): "
                                promptOpcije_osa.UseBasePoint = False
                                PromtPoints4 = WorkingDoc.Editor.GetPoint(promptOpcije_osa)
                                Dim tocka_presjeka_1_RAC As Teigha.Geometry.Point3d
                                Dim tocka_presjeka_1 As Teigha.Geometry.Point3d
                                tocka_presjeka_1_RAC = PromtPoints4.Value
                                ' Z is dropped so the section line lies in the XY plane, matching
                                ' the flattened copies used later for intersections.
                                tocka_presjeka_1 = New Teigha.Geometry.Point3d(tocka_presjeka_1_RAC.X, tocka_presjeka_1_RAC.Y, 0)

                                ' Value is read before this test but only used after it. Returning
                                ' here disposes acTransOsi uncommitted, so nothing from this run
                                ' is kept.
                                If PromtPoints4.Status <> PromptStatus.OK Then Return
                                ' The message is changed on the same options object, so the next
                                ' prompt reuses its other settings.
                                promptOpcije_osa.Message = vbLf & "Oznacite drugu tocku linije presjeka (ili pritisnite ESC za izlaz): "


                                ' The second point rubber-bands from the first, which is already
                                ' flattened to Z = 0.
                                promptOpcije_osa.UseBasePoint = True
                                promptOpcije_osa.BasePoint = tocka_presjeka_1

                                ' Second prompt. Its result replaces the first one in
                                ' PromtPoints4.
                                PromtPoints4 = WorkingDoc.Editor.GetPoint(promptOpcije_osa)
                                Dim tocka_presjeka_2_RAC As Teigha.Geometry.Point3d
                                Dim tocka_presjeka_2 As Teigha.Geometry.Point3d

                                tocka_presjeka_2_RAC = PromtPoints4.Value
                                ' Flattened the same way as the first point, so both ends share Z
                                ' = 0.
                                tocka_presjeka_2 = New Teigha.Geometry.Point3d(tocka_presjeka_2_RAC.X, tocka_presjeka_2_RAC.Y, 0)

                                ' Same rule as for the first point: a cancel leaves the drawing
                                ' unchanged.
                                If PromtPoints4.Status <> PromptStatus.OK Then Return

                                'Projekcija osi u liniju presjeka
                                Dim ddX As Double
                                Dim ddY As Double
                                Dim ddPRES As Double
                                ' Plan distance between the two points. Points (0,0) and (15,20)
                                ' give sqrt(225 + 400) = 25.00.
                                ddX = Math.Pow(tocka_presjeka_1.X - tocka_presjeka_2.X, 2)
                                ddY = Math.Pow(tocka_presjeka_1.Y - tocka_presjeka_2.Y, 2)
                                ddPRES = Math.Sqrt(ddX + ddY)
                                Dim duzina_pres As Double
                                ' The section length is rounded to 0.01 before it sizes the table
                                ' rows. duljina_presjeka_zaokruzena further down is the same rounded value, used for
                                ' the terrain samples and the terrain end point.
                                duzina_pres = Math.Round(ddPRES, 2)
                                'Insert presjeka
                                promptOpcije_osa.Message = vbLf & "Oznacite tocku iscrtavanja presjeka (ili pritisnite ESC za izlaz): "
                                ' Switched off again so the insertion prompt does not rubber-band
                                ' from the first section point.
                                promptOpcije_osa.UseBasePoint = False

                                PromtPoints4 = WorkingDoc.Editor.GetPoint(promptOpcije_osa)
                                Dim pozicija_presjeka_RAC As Teigha.Geometry.Point3d
                                Dim pozicija_presjeka As Teigha.Geometry.Point3d

                                ' The insertion point becomes the top of the table and the base
                                ' line of the section drawing.
                                pozicija_presjeka_RAC = PromtPoints4.Value
                                ' The insertion point is also flattened to Z = 0 so the whole
                                ' drawn section lies in the XY plane.
                                pozicija_presjeka = New Teigha.Geometry.Point3d(pozicija_presjeka_RAC.X, pozicija_presjeka_RAC.Y, 0)


                                ' Cancelling the insertion point still ends the run before any
                                ' table or section geometry is created.
                                If PromtPoints4.Status <> PromptStatus.OK Then Return

                                ' Nested in acTransOsi. Every table line, text, ellipse and the
                                ' section line are created in this transaction.
                                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction

                                    Dim blkTbl As BlockTable
                                    ' The block table is opened only to look up the model space
                                    ' record.
                                    blkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

                                    ' Open the current space ("model space") 
                                    Dim acBlkTblRec As BlockTableRecord
                                    ' Section geometry goes to model space. The terrain polyline
                                    ' further down is added to the database's current space, and
                                    ' the two are the same record only while model space is
                                    ' current.
                                    acBlkTblRec = acTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                                    Dim tocka_2_LIN_BOCNO, tocka_3_LIN_BOCNO, tocka_4_LIN_BOCNO As Teigha.Geometry.Point3d
                                    Dim linija_bocna As Line
                                    ' This is the table's header cell: a rectangle 4 by 4.5 with
                                    ' pozicija_presjeka as one corner. The two lines drawn 1.5 and
                                    ' 3 in divide it into three rows of 1.5 each.
                                    tocka_4_LIN_BOCNO = PolarPoint(pozicija_presjeka, kut270, 4.5)
                                    tocka_3_LIN_BOCNO = PolarPoint(tocka_4_LIN_BOCNO, kut180, 4)
                                    tocka_2_LIN_BOCNO = PolarPoint(tocka_3_LIN_BOCNO, kut90, 4.5)

                                    ' The four lines close the header cell: bottom edge, outer
                                    ' side, top edge back to pozicija_presjeka, and the side at
                                    ' pozicija_presjeka.
                                    linija_bocna = New Line(tocka_4_LIN_BOCNO, tocka_3_LIN_BOCNO)
                                    linija_bocna.SetDatabaseDefaults(acCurDb)
                                    linija_bocna.ColorIndex = 7
                                    acBlkTblRec.AppendEntity(linija_bocna)
                                    acTrans.AddNewlyCreatedDBObject(linija_bocna, True)

                                    linija_bocna = New Line(tocka_3_LIN_BOCNO, tocka_2_LIN_BOCNO)
                                    linija_bocna.SetDatabaseDefaults(acCurDb)
                                    linija_bocna.ColorIndex = 7
                                    acBlkTblRec.AppendEntity(linija_bocna)
                                    acTrans.AddNewlyCreatedDBObject(linija_bocna, True)
                                    linija_bocna = New Line(tocka_2_LIN_BOCNO, pozicija_presjeka)
                                    linija_bocna.SetDatabaseDefaults(acCurDb)
                                    linija_bocna.ColorIndex = 7
                                    acBlkTblRec.AppendEntity(linija_bocna)
                                    acTrans.AddNewlyCreatedDBObject(linija_bocna, True)
                                    linija_bocna = New Line(pozicija_presjeka, tocka_4_LIN_BOCNO)
                                    linija_bocna.SetDatabaseDefaults(acCurDb)
                                    linija_bocna.ColorIndex = 7
                                    acBlkTblRec.AppendEntity(linija_bocna)
                                    acTrans.AddNewlyCreatedDBObject(linija_bocna, True)

                                    Dim tocka_LT_L1, tocka_LT_L2, tocka_LT_L3, tocka_LT_IR1 As Teigha.Geometry.Point3d
                                    Dim tocka_LT_P1, tocka_LT_P2, tocka_LT_P3, tocka_LT_PT1, tocka_LT_PT2, tocka_LT_PT3,
                                        tocka_LT_PT4, tocka_LT_PT5, tocka_LT_PT6 As Teigha.Geometry.Point3d
                                    Dim tekstP, tekstT, tekstN, tekstpresjeka As DBText

                                    ' PT2 and PT3 lie 1.5 and 3 below pozicija_presjeka. PT4 and
                                    ' PT5 sit at the same depths on the outer side of the cell, so
                                    ' the two lines drawn next are the row dividers.
                                    tocka_LT_PT2 = PolarPoint(pozicija_presjeka, kut270, 1.5)
                                    tocka_LT_PT3 = PolarPoint(pozicija_presjeka, kut270, 3)
                                    tocka_LT_PT4 = PolarPoint(tocka_2_LIN_BOCNO, kut270, 1.5)
                                    tocka_LT_PT5 = PolarPoint(tocka_2_LIN_BOCNO, kut270, 3)

                                    ' Upper divider, between the first and second rows.
                                    linija_bocna = New Line(tocka_LT_PT4, tocka_LT_PT2)
                                    linija_bocna.SetDatabaseDefaults(acCurDb)
                                    linija_bocna.ColorIndex = 7
                                    acBlkTblRec.AppendEntity(linija_bocna)
                                    acTrans.AddNewlyCreatedDBObject(linija_bocna, True)
                                    ' Lower divider, between the second and third rows.
                                    linija_bocna = New Line(tocka_LT_PT5, tocka_LT_PT3)
                                    linija_bocna.SetDatabaseDefaults(acCurDb)
                                    linija_bocna.ColorIndex = 7
                                    acBlkTblRec.AppendEntity(linija_bocna)
                                    acTrans.AddNewlyCreatedDBObject(linija_bocna, True)

                                    ' Caption column, 0.3 in from the outer corner of the cell.
                                    ' The three caption positions are measured down from this
                                    ' point.
                                    tocka_LT_PT6 = PolarPoint(tocka_2_LIN_BOCNO, kut0, 0.3)
                                    ' The row captions sit at 0.75, 2.25 and 3.75, the middles of
                                    ' the three rows, and 0.3 in from the cell edge.
                                    tocka_LT_P2 = PolarPoint(tocka_LT_PT6, kut270, 0.75)
                                    tocka_LT_P3 = PolarPoint(tocka_LT_PT6, kut270, 2.25)
                                    tocka_LT_PT1 = PolarPoint(tocka_LT_PT6, kut270, 3.75)

                                    ' The title centre lies 2 units to the outer side of
                                    ' pozicija_presjeka, half the 4-unit cell width, and 0.2 above
                                    ' its top edge.
                                    tocka_LT_P1 = New Teigha.Geometry.Point3d(pozicija_presjeka.X - 2, pozicija_presjeka.Y + 0.2, 0)
                                    tekstpresjeka = New DBText
                                    tekstpresjeka.SetDatabaseDefaults(acCurDb)
                                    tekstpresjeka.VerticalMode = TextVerticalMode.TextVerticalMid
                                    tekstpresjeka.HorizontalMode = TextHorizontalMode.TextCenter
                                    tekstpresjeka.AlignmentPoint = tocka_LT_P1
                                    tekstpresjeka.Rotation = 0
                                    tekstpresjeka.Height = 0.2
                                    tekstpresjeka.WidthFactor = 0.8
                                    ' The title repeats the section number on both sides: number 3
                                    ' gives "Poprecni presjek: 3-3".
                                    tekstpresjeka.TextString = "Poprecni presjek: " & brojacPresjekaS & "-" & brojacPresjekaS
                                    tekstpresjeka.ColorIndex = 1
                                    acBlkTblRec.AppendEntity(tekstpresjeka)
                                    acTrans.AddNewlyCreatedDBObject(tekstpresjeka, True)

                                    ' The three captions name the rows that each crossing later
                                    ' fills: offset from the axis, terrain level and pipe level,
                                    ' in that order from the top.
                                    tekstP = New DBText
                                    tekstP.SetDatabaseDefaults(acCurDb)
                                    tekstP.VerticalMode = TextVerticalMode.TextVerticalMid
                                    tekstP.HorizontalMode = TextHorizontalMode.TextLeft
                                    tekstP.AlignmentPoint = tocka_LT_P2
                                    tekstP.Rotation = 0
                                    ' Captions use height 0.25, slightly larger than the 0.2 used
                                    ' for the row values.
                                    tekstP.Height = 0.25
                                    tekstP.WidthFactor = 1
                                    tekstP.TextString = "STACIONAZA"
                                    tekstP.ColorIndex = 50
                                    acBlkTblRec.AppendEntity(tekstP)
                                    acTrans.AddNewlyCreatedDBObject(tekstP, True)
                                    tekstT = New DBText
                                    tekstT.SetDatabaseDefaults(acCurDb)
                                    tekstT.VerticalMode = TextVerticalMode.TextVerticalMid
                                    tekstT.HorizontalMode = TextHorizontalMode.TextLeft
                                    tekstT.AlignmentPoint = tocka_LT_P3
                                    tekstT.Rotation = 0
                                    tekstT.Height = 0.25
                                    tekstT.WidthFactor = 1
                                    tekstT.TextString = "KOTA TERENA"
                                    tekstT.ColorIndex = 50
                                    acBlkTblRec.AppendEntity(tekstT)
                                    acTrans.AddNewlyCreatedDBObject(tekstT, True)
                                    tekstN = New DBText
                                    tekstN.SetDatabaseDefaults(acCurDb)
                                    tekstN.VerticalMode = TextVerticalMode.TextVerticalMid
                                    tekstN.HorizontalMode = TextHorizontalMode.TextLeft
                                    tekstN.AlignmentPoint = tocka_LT_PT1
                                    tekstN.Rotation = 0
                                    tekstN.Height = 0.25
                                    tekstN.WidthFactor = 1
                                    tekstN.TextString = "KOTA NIVELETE"
                                    tekstN.ColorIndex = 50
                                    acBlkTblRec.AppendEntity(tekstN)
                                    acTrans.AddNewlyCreatedDBObject(tekstN, True)
                                    ' Each row line is carried on for the rounded section length
                                    ' so the table spans the whole section. The last line closes
                                    ' the far end of the table.
                                    tocka_LT_L1 = PolarPoint(pozicija_presjeka, kut0, duzina_pres)
                                    tocka_LT_L2 = PolarPoint(tocka_LT_PT2, kut0, duzina_pres)
                                    tocka_LT_L3 = PolarPoint(tocka_LT_PT3, kut0, duzina_pres)
                                    tocka_LT_IR1 = PolarPoint(tocka_4_LIN_BOCNO, kut0, duzina_pres)

                                    ' The top line, both dividers and the bottom line all run
                                    ' along kut0 from the cell for duzina_pres.
                                    linija_bocna = New Line(pozicija_presjeka, tocka_LT_L1)
                                    linija_bocna.SetDatabaseDefaults(acCurDb)
                                    linija_bocna.ColorIndex = 7
                                    acBlkTblRec.AppendEntity(linija_bocna)
                                    acTrans.AddNewlyCreatedDBObject(linija_bocna, True)
                                    linija_bocna = New Line(tocka_LT_PT2, tocka_LT_L2)
                                    linija_bocna.SetDatabaseDefaults(acCurDb)
                                    linija_bocna.ColorIndex = 7
                                    acBlkTblRec.AppendEntity(linija_bocna)
                                    acTrans.AddNewlyCreatedDBObject(linija_bocna, True)
                                    linija_bocna = New Line(tocka_LT_PT3, tocka_LT_L3)
                                    linija_bocna.SetDatabaseDefaults(acCurDb)
                                    linija_bocna.ColorIndex = 7
                                    acBlkTblRec.AppendEntity(linija_bocna)
                                    acTrans.AddNewlyCreatedDBObject(linija_bocna, True)
                                    linija_bocna = New Line(tocka_4_LIN_BOCNO, tocka_LT_IR1)
                                    linija_bocna.SetDatabaseDefaults(acCurDb)
                                    linija_bocna.ColorIndex = 7
                                    acBlkTblRec.AppendEntity(linija_bocna)
                                    acTrans.AddNewlyCreatedDBObject(linija_bocna, True)
                                    ' The closing edge joins the far ends of the top and bottom
                                    ' lines.
                                    linija_bocna = New Line(tocka_LT_L1, tocka_LT_IR1)
                                    linija_bocna.SetDatabaseDefaults(acCurDb)
                                    linija_bocna.ColorIndex = 7
                                    acBlkTblRec.AppendEntity(linija_bocna)
                                    acTrans.AddNewlyCreatedDBObject(linija_bocna, True)

                                    ' The minimum of 7 whole units is kept when the terrain-to-KN
                                    ' difference is smaller.
                                    Dim brojacPovNiz As Integer
                                    brojacPovNiz = 7
                                    ' A negative difference, with KN above terrain, also falls
                                    ' into this branch and keeps 7.
                                    If kota_terena - kota_niveleta < 7 Then
                                        brojacPovNiz = 7
                                    Else
                                        ' The scale height is in whole units: at least 7,
                                        ' otherwise the terrain-to-invert difference rounded by
                                        ' CInt, plus one. Example: 105.40 and 96.10 differ by
                                        ' 9.30, giving 10. CInt rounds halves to even, so a
                                        ' difference of 8.50 gives 9 and 9.50 gives 11.
                                        brojacPovNiz = CInt(kota_terena - kota_niveleta) + 1
                                    End If


                                    Dim Pt1_MJERIL_niz, Pt1m_MJERIL_niz As Teigha.Geometry.Point3d
                                    Dim L1_MJERIL_niz, L2_MJERIL_niz As Line


                                    ' Pt1 and Pt1m bound the first tick segment, one unit tall,
                                    ' starting at pozicija_presjeka.
                                    Pt1_MJERIL_niz = New Teigha.Geometry.Point3d((pozicija_presjeka.X), (pozicija_presjeka.Y), 0)

                                    Pt1m_MJERIL_niz = New Teigha.Geometry.Point3d((pozicija_presjeka.X), (pozicija_presjeka.Y + 1), 0)
                                    Dim Pt2_MJERIL_niz, Pt3_MJERIL_niz As Teigha.Geometry.Point3d
                                    ' Pt2 is the end of the 0.3 stub. Pt3 is the right edge of the
                                    ' label, 0.4 from the scale.
                                    Pt2_MJERIL_niz = New Teigha.Geometry.Point3d((pozicija_presjeka.X - 0.3), (pozicija_presjeka.Y + 1), 0)
                                    Pt3_MJERIL_niz = New Teigha.Geometry.Point3d((pozicija_presjeka.X - 0.4), (pozicija_presjeka.Y + 1), 0)


                                    ' Draws brojacPovNiz + 1 ticks one unit apart, the first
                                    ' spanning pozicija_presjeka.Y to Y + 1. Each tick is a
                                    ' vertical segment with a 0.3 stub toward negative X, and its
                                    ' label is right-aligned 0.4 from the scale.
                                    For i As Integer = 0 To brojacPovNiz
                                        ' Vertical segment of the scale for this step.
                                        L1_MJERIL_niz = New Line(Pt1_MJERIL_niz, Pt1m_MJERIL_niz)
                                        L1_MJERIL_niz.SetDatabaseDefaults(acCurDb)
                                        L1_MJERIL_niz.ColorIndex = 7
                                        acBlkTblRec.AppendEntity(L1_MJERIL_niz)
                                        acTrans.AddNewlyCreatedDBObject(L1_MJERIL_niz, True)
                                        ' Short horizontal stub at the top of the segment, level
                                        ' with the tick label.
                                        L2_MJERIL_niz = New Line(Pt1m_MJERIL_niz, Pt2_MJERIL_niz)
                                        L2_MJERIL_niz.SetDatabaseDefaults(acCurDb)
                                        L2_MJERIL_niz.ColorIndex = 7
                                        acBlkTblRec.AppendEntity(L2_MJERIL_niz)
                                        acTrans.AddNewlyCreatedDBObject(L2_MJERIL_niz, True)
                                        Dim brojKotaH As Integer
                                        ' Tick labels count up from pos + 1, so each label matches
                                        ' the elevation that pos maps to that tick's height.
                                        ' Example: kota_terena 105.40 with 10 steps gives labels
                                        ' 96 at the first tick up to 106 at the last.
                                        brojKotaH = CInt(kota_terena - brojacPovNiz + 1 + i)
                                        ' The label is right aligned, so its end sits at Pt3
                                        ' whatever the number of digits.
                                        Dim tekstbr As DBText
                                        tekstbr = New DBText
                                        tekstbr.SetDatabaseDefaults(acCurDb)
                                        tekstbr.VerticalMode = TextVerticalMode.TextVerticalMid
                                        tekstbr.HorizontalMode = TextHorizontalMode.TextRight
                                        tekstbr.AlignmentPoint = Pt3_MJERIL_niz
                                        tekstbr.Rotation = 0
                                        tekstbr.Height = 0.2
                                        tekstbr.WidthFactor = 1
                                        tekstbr.TextString = (brojKotaH).ToString
                                        tekstbr.ColorIndex = 50

                                        acBlkTblRec.AppendEntity(tekstbr)
                                        acTrans.AddNewlyCreatedDBObject(tekstbr, True)


                                        ' All four points move up one unit for the next tick, so
                                        ' the segments join end to end into one continuous scale.
                                        Pt1_MJERIL_niz = PolarPoint(Pt1_MJERIL_niz, kut90, 1)
                                        Pt1m_MJERIL_niz = PolarPoint(Pt1m_MJERIL_niz, kut90, 1)
                                        Pt2_MJERIL_niz = PolarPoint(Pt2_MJERIL_niz, kut90, 1)
                                        Pt3_MJERIL_niz = PolarPoint(Pt3_MJERIL_niz, kut90, 1)
                                    Next

                                    ' pos is the elevation that maps onto pozicija_presjeka.Y.
                                    ' Every level in the section is drawn at pozicija_presjeka.Y +
                                    ' (level - pos), so heights and horizontal distances share one
                                    ' drawing unit. With kota_terena 105.40 and 10 steps, pos is
                                    ' 95 and a level of 98.30 is drawn 3.30 above the base line.
                                    ' pos must be set before any terrain or pipe point is placed.
                                    pos = CInt(kota_terena - brojacPovNiz)

                                    ' Called only after pos is assigned, because pos is passed in
                                    ' together with the header cell corner level with
                                    ' pozicija_presjeka.
                                    crtanje_uzduznog_module.POINTER_POPRECNI(tocka_2_LIN_BOCNO, pos)

                                    Dim liniija_presjeka As Line
                                    ' Drawn at the picked location in plan, from the first to the
                                    ' second point. Every crossing is intersected with this line.
                                    liniija_presjeka = New Line(tocka_presjeka_1, tocka_presjeka_2)
                                    liniija_presjeka.SetDatabaseDefaults(acCurDb)
                                    ' The layer must exist before Layer is assigned, because
                                    ' setting a name missing from the layer table fails.
                                    kreiraj_lejer("ESS_OZNAKA_POP_PROFILA")
                                    provjera_SP_lejera("ESS_OZNAKA_POP_PROFILA")
                                    liniija_presjeka.Layer = "ESS_OZNAKA_POP_PROFILA"
                                    acBlkTblRec.AppendEntity(liniija_presjeka)
                                    acTrans.AddNewlyCreatedDBObject(liniija_presjeka, True)


                                    Dim pt2_pres, pt1_pres As Point2d
                                    Dim kut_presjeka_r As Vector2d
                                    Dim alfa_pres As Double

                                    ' 2D copies of the picked points. Only the direction between
                                    ' them is needed.
                                    pt1_pres = New Point2d(tocka_presjeka_1.X, tocka_presjeka_1.Y)
                                    pt2_pres = New Point2d(tocka_presjeka_2.X, tocka_presjeka_2.Y)


                                    ' alfa_pres is the direction from the first to the second
                                    ' picked point, in radians from the X axis. Both end marks and
                                    ' the 3D terrain samples use it.
                                    kut_presjeka_r = pt1_pres.GetVectorTo(pt2_pres)
                                    ' Angle of the vector in radians from the X axis. A section
                                    ' picked from right to left gives an angle near PI.
                                    alfa_pres = CType(kut_presjeka_r.Angle, Double)

                                    ' Both marks get the same angle and section number, one at
                                    ' each picked end.
                                    crtanje_uzduznog_module.OZNAKA_POPRECNOG_PRESJEKA(tocka_presjeka_1, alfa_pres, brojacPresjekaS)
                                    crtanje_uzduznog_module.OZNAKA_POPRECNOG_PRESJEKA(tocka_presjeka_2, alfa_pres, brojacPresjekaS)

                                    ' The section line starts at tocka_presjeka_1, so this is the
                                    ' fallback origin when no axis crossing is found.
                                    Pocetna_tocka = liniija_presjeka.StartPoint

                                    Dim linija_osi As Line
                                    ' This is a flattened copy of the picked pipe. The section
                                    ' points were set to Z = 0, and a line kept at its true
                                    ' elevation would not meet them in 3D. The copy is erased
                                    ' again as soon as the crossing is known.
                                    linija_osi = New Line(New Teigha.Geometry.Point3d((linija_cijevi.StartPoint.X), (linija_cijevi.StartPoint.Y), 0), New Teigha.Geometry.Point3d((linija_cijevi.EndPoint.X), (linija_cijevi.EndPoint.Y), 0))
                                    ' The copy is appended to model space inside acTrans. It must
                                    ' be erased before acTrans commits, or it would stay in the
                                    ' drawing.
                                    linija_osi.SetDatabaseDefaults(acCurDb)
                                    linija_osi.ColorIndex = 8
                                    acBlkTblRec.AppendEntity(linija_osi)
                                    acTrans.AddNewlyCreatedDBObject(linija_osi, True)

                                    Dim dCollection As New Point3dCollection
                                    ' Intersect.ExtendBoth treats both lines as unbounded, so the
                                    ' zero-station axis is found even when the picked section does
                                    ' not reach it. Of several points, the one nearest
                                    ' tocka_presjeka_1 by distance rounded to 0.01 is kept. When
                                    ' the lines are parallel the collection is empty and
                                    ' Pocetna_tocka stays at tocka_presjeka_1, so offsets are then
                                    ' measured from the first picked point.
                                    liniija_presjeka.IntersectWith(linija_osi, Intersect.ExtendBoth, dCollection, IntPtr.Zero, IntPtr.Zero)
                                    If dCollection.Count > 0 Then
                                        Pocetna_tocka = dCollection(0)
                                        For I As Integer = 0 To dCollection.Count - 1
                                            Dim x_pt11 As Double
                                            Dim y_pt11 As Double
                                            Dim d_pt11 As Double
                                            Dim Zd_pt11 As Double
                                            ' Distance of the current best point. It is recomputed
                                            ' on each pass because the best point can change.
                                            x_pt11 = Math.Pow(Pocetna_tocka.X - tocka_presjeka_1.X, 2)
                                            y_pt11 = Math.Pow(Pocetna_tocka.Y - tocka_presjeka_1.Y, 2)
                                            d_pt11 = Math.Sqrt(x_pt11 + y_pt11)
                                            Zd_pt11 = Math.Round(d_pt11, 2)
                                            Dim x_pt12 As Double
                                            Dim y_pt12 As Double
                                            Dim d_pt12 As Double
                                            Dim Zd_pt12 As Double
                                            ' Distance of the candidate point. Both distances are
                                            ' rounded to 0.01 before they are compared.
                                            x_pt12 = Math.Pow(dCollection(I).X - tocka_presjeka_1.X, 2)
                                            y_pt12 = Math.Pow(dCollection(I).Y - tocka_presjeka_1.Y, 2)
                                            d_pt12 = Math.Sqrt(x_pt12 + y_pt12)
                                            Zd_pt12 = Math.Round(d_pt12, 2)
                                            ' The test is strictly smaller, so of two points at
                                            ' the same rounded distance the earlier one stays.
                                            If Zd_pt12 < Zd_pt11 Then Pocetna_tocka = dCollection(I)
                                        Next
                                    End If
                                    ' Erased right after use, so the copy never survives the
                                    ' commit.
                                    linija_osi.Erase()

                                    Dim weq12 As Double
                                    Dim weq22 As Double
                                    Dim duljina_presjeka As Double
                                    Dim duljina_presjeka_zaokruzena As Double
                                    ' The same plan length as duzina_pres, computed again from the
                                    ' flattened points, so rounded they are equal.
                                    weq12 = Math.Pow(tocka_presjeka_2.X - tocka_presjeka_1.X, 2)
                                    weq22 = Math.Pow(tocka_presjeka_2.Y - tocka_presjeka_1.Y, 2)
                                    duljina_presjeka = Math.Sqrt(weq12 + weq22)
                                    ' This rounded length sets the terrain sampling step and the X
                                    ' of the terrain end point in 2D mode.
                                    duljina_presjeka_zaokruzena = Math.Round(duljina_presjeka, 2)


                                    ' 3D mode samples the terrain model at 101 evenly spaced
                                    ' points, from 0 % to 100 % of the rounded section length, and
                                    ' draws the profile before the pipes. Without the model, the
                                    ' profile is built from the pipe crossings and drawn after the
                                    ' pipe loop. Only one of the two branches runs, so pl_prof is
                                    ' appended once.
                                    If ESS_3D_TEREN = 1 Then
                                        ' Percentage counter for the 101 terrain samples.
                                        Dim postotak As Integer

                                        postotak = 0
                                        Dim duz_prof_pres, koo_Z As Double
                                        Dim koo_teren As Teigha.Geometry.Point3d

                                        For postotak = 0 To 100
                                            ' Example: a section 25.00 long is sampled every 0.25,
                                            ' stepping along alfa_pres from tocka_presjeka_1.
                                            duz_prof_pres = duljina_presjeka_zaokruzena * 0.01 * postotak
                                            koo_teren = PolarPoint(tocka_presjeka_1, alfa_pres, duz_prof_pres)
                                            ' The model is queried at the plan point, and the
                                            ' returned value is taken as the terrain level there.
                                            koo_Z = Class_tri.visina_uredenog_terena_3D(koo_teren)
                                            ' Stored directly in drawing coordinates. With
                                            ' pozicija_presjeka (500, 200), pos 95, a sample 5.00
                                            ' along and a level of 101.20, the vertex is (505.00,
                                            ' 206.20).
                                            prof_teren_tocke.Add(New Point2d(pozicija_presjeka.X + duz_prof_pres, pozicija_presjeka.Y + (koo_Z - pos)))
                                        Next
                                        ' This transaction is nested inside acTrans, so its commit
                                        ' only becomes permanent when the outer transactions
                                        ' commit. Any exception in the block is caught and the
                                        ' transaction ends uncommitted. The section is then drawn
                                        ' without a terrain line and the command carries on.
                                        Using acTransProf As Transaction = acCurDb.TransactionManager.StartTransaction()

                                            ' Only the code inside Try is covered. The sampling
                                            ' loop above runs outside it, so an exception there is
                                            ' not caught by this block.
                                            Try
                                                Dim acBlkTbl As BlockTableRecord
                                                ' The current space is opened for write, and TryCast
                                                ' yields Nothing if the id does not refer to a block
                                                ' table record.
                                                acBlkTbl = TryCast(acTransProf.GetObject(acCurDb.CurrentSpaceId, Teigha.DatabaseServices.OpenMode.ForWrite), Teigha.DatabaseServices.BlockTableRecord)
                                                Dim acDBObjCol As Point3dCollection = New Point3dCollection
                                                ' Defaults come from the current database before any
                                                ' vertex is added.
                                                pl_prof.SetDatabaseDefaults(acCurDb)
                                                'Stavi AddVertexAt funkciju! Visita je promjenljiva!!!
                                                Dim indeks_vrha As Integer
                                                indeks_vrha = 0
                                                ' Indexes run from 0 to Count - 1 in order, so each
                                                ' vertex is appended at the end. Zero bulge and
                                                ' widths give straight, thin segments.
                                                For indeks_vrha = 0 To prof_teren_tocke.Count - 1
                                                    pl_prof.AddVertexAt(indeks_vrha, prof_teren_tocke(indeks_vrha), 0, 0, 0)
                                                Next
                                                ' Left open, because the terrain runs from one end
                                                ' of the section to the other.
                                                pl_prof.Closed = False

                                                ' Elevation 0 keeps the profile in the same plane as
                                                ' the rest of the drawn section.
                                                pl_prof.Elevation = 0
                                                ' Colour index 3 sets the terrain line apart from
                                                ' the table lines at index 7.
                                                pl_prof.ColorIndex = 3
                                                acBlkTbl.AppendEntity(pl_prof)
                                                acTransProf.AddNewlyCreatedDBObject(pl_prof, True)


                                                ' The commit hands pl_prof up to acTrans. Without it
                                                ' the polyline is discarded when the Using block
                                                ' ends.
                                                acTransProf.Commit()

                                            Catch ex As Exception

                                            Finally

                                            End Try

                                        End Using

                                    End If


                                    ' One pass for each accepted pipe, in selection order. Each
                                    ' pass draws the circles, a vertical guide, a label and three
                                    ' row values.
                                    For i As Integer = 0 To id_cijevi_uz_prof.Count - 1

                                        Dim ent_cijevi As Teigha.DatabaseServices.Entity
                                        ' Reopened in acTrans, because the scan transaction that
                                        ' first read it has already ended.
                                        ent_cijevi = acTrans.GetObject(id_cijevi_uz_prof(i), OpenMode.ForRead)

                                        Dim linija_c As Line
                                        ' The pipe as a Line, used below for the intersection with
                                        ' the section line.
                                        linija_c = ent_cijevi

                                        ' All drawing for this pipe sits inside this check.
                                        If TypeOf ent_cijevi Is Line Then
                                            Dim acRegAppTblC As RegAppTable
                                            ' Same registration guard as in the scan. Inside
                                            ' acTrans it finds ESScad already present after the
                                            ' first run.
                                            acRegAppTblC = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                            If Not acRegAppTblC.Has("ESScad") Then
                                                acRegAppTblC.UpgradeOpen()
                                                Dim acRegAppTblRcd As New RegAppTableRecord
                                                acRegAppTblRcd.Name = "ESScad"
                                                acRegAppTblC.Add(acRegAppTblRcd)
                                                acTrans.AddNewlyCreatedDBObject(acRegAppTblRcd, True)
                                            End If
                                            Dim pozicija1 As Integer
                                            Dim rb_l As ResultBuffer

                                            pozicija1 = 0

                                            ' Read again, because the shared slot fields still
                                            ' hold whatever the last selected entity left in them.
                                            rb_l = ent_cijevi.GetXDataForApplication("ESScad")
                                            For Each TV As TypedValue In rb_l
                                                If pozicija1 = 1 Then Rezultat_string = TV.Value.ToString
                                                If pozicija1 = 2 Then ID_sloj = TV.Value.ToString
                                                If pozicija1 = 3 Then trasa_string = TV.Value.ToString
                                                If pozicija1 = 4 Then OD_string = TV.Value.ToString
                                                If pozicija1 = 5 Then DN_string = TV.Value.ToString
                                                If pozicija1 = 6 Then SDR_string = TV.Value.ToString
                                                If pozicija1 = 7 Then vrsta_string = TV.Value.ToString
                                                If pozicija1 = 8 Then Istezanje_string = TV.Value.ToString
                                                If pozicija1 = 9 Then sirina_string = TV.Value.ToString
                                                If pozicija1 = 10 Then orijentir_string = TV.Value.ToString
                                                If pozicija1 = 11 Then povrsina_string = TV.Value.ToString
                                                If pozicija1 = 12 Then stacionaza_string_pik = TV.Value.ToString
                                                If pozicija1 = 13 Then ID_pik = TV.Value.ToString
                                                If pozicija1 = 14 Then trasa_pik = TV.Value.ToString
                                                If pozicija1 = 15 Then OD_pik = TV.Value.ToString
                                                If pozicija1 = 16 Then SDR_pik = TV.Value.ToString
                                                If pozicija1 = 17 Then vrsta_pik = TV.Value.ToString
                                                If pozicija1 = 18 Then Istezanje_pik = TV.Value.ToString
                                                If pozicija1 = 19 Then sirina_pik = TV.Value.ToString
                                                If pozicija1 = 20 Then DN_pik = TV.Value.ToString
                                                If pozicija1 = 21 Then ktU_pik = TV.Value.ToString
                                                If pozicija1 = 22 Then ktI_pik = TV.Value.ToString
                                                If pozicija1 = 23 Then trasaKU_pik = TV.Value.ToString
                                                If pozicija1 = 24 Then trasaKI_pik = TV.Value.ToString
                                                If pozicija1 = 25 Then p12_2005 = TV.Value.ToString
                                                If pozicija1 = 26 Then p13_2005 = TV.Value.ToString
                                                If pozicija1 = 27 Then niveleta_pik = TV.Value.ToString
                                                If pozicija1 = 28 Then stacionaza_ppik = TV.Value.ToString
                                                If pozicija1 = 29 Then debljina_pik = TV.Value.ToString
                                                If pozicija1 = 30 Then ID_OD_pik = TV.Value.ToString

                                                pozicija1 = pozicija1 + 1
                                            Next
                                            Dim rastavljac As Double
                                            rastavljac = 0.6
                                            ' Same separator normalisation as in the selection
                                            ' scan, so DN_string and debljina_pik parse under the
                                            ' current culture.
                                            If Mid(rastavljac.ToString, 2, 1) = "." Then
                                                Rezultat_string = Rezultat_string.Replace(",", ".")
                                                ID_sloj = ID_sloj.Replace(",", ".")
                                                trasa_string = trasa_string.Replace(",", ".")
                                                OD_string = OD_string.Replace(",", ".")
                                                DN_string = DN_string.Replace(",", ".")
                                                SDR_string = SDR_string.Replace(",", ".")
                                                vrsta_string = vrsta_string.Replace(",", ".")
                                                Istezanje_string = Istezanje_string.Replace(",", ".")
                                                sirina_string = sirina_string.Replace(",", ".")
                                                orijentir_string = orijentir_string.Replace(",", ".")
                                                povrsina_string = povrsina_string.Replace(",", ".")
                                                stacionaza_string_pik = stacionaza_string_pik.Replace(",", ".")
                                                ID_pik = ID_pik.Replace(",", ".")
                                                trasa_pik = trasa_pik.Replace(",", ".")
                                                OD_pik = OD_pik.Replace(",", ".")
                                                SDR_pik = SDR_pik.Replace(",", ".")
                                                vrsta_pik = vrsta_pik.Replace(",", ".")
                                                Istezanje_pik = Istezanje_pik.Replace(",", ".")
                                                sirina_pik = sirina_pik.Replace(",", ".")
                                                DN_pik = DN_pik.Replace(",", ".")
                                                ktU_pik = ktU_pik.Replace(",", ".")
                                                ktI_pik = ktI_pik.Replace(",", ".")
                                                trasaKU_pik = trasaKU_pik.Replace(",", ".")
                                                trasaKI_pik = trasaKI_pik.Replace(",", ".")
                                                p12_2005 = p12_2005.Replace(",", ".")
                                                p13_2005 = p13_2005.Replace(",", ".")
                                                niveleta_pik = niveleta_pik.Replace(",", ".")
                                                stacionaza_ppik = stacionaza_ppik.Replace(",", ".")
                                                debljina_pik = debljina_pik.Replace(",", ".")
                                                ID_OD_pik = ID_OD_pik.Replace(",", ".")
                                            End If

                                            If Mid(rastavljac.ToString, 2, 1) = "," Then
                                                Rezultat_string = Rezultat_string.Replace(".", ",")
                                                ID_sloj = ID_sloj.Replace(".", ",")
                                                trasa_string = trasa_string.Replace(".", ",")
                                                OD_string = OD_string.Replace(".", ",")
                                                DN_string = DN_string.Replace(".", ",")
                                                SDR_string = SDR_string.Replace(".", ",")
                                                vrsta_string = vrsta_string.Replace(".", ",")
                                                Istezanje_string = Istezanje_string.Replace(".", ",")
                                                sirina_string = sirina_string.Replace(".", ",")
                                                orijentir_string = orijentir_string.Replace(".", ",")
                                                povrsina_string = povrsina_string.Replace(".", ",")
                                                stacionaza_string_pik = stacionaza_string_pik.Replace(".", ",")
                                                ID_pik = ID_pik.Replace(".", ",")
                                                trasa_pik = trasa_pik.Replace(".", ",")
                                                OD_pik = OD_pik.Replace(".", ",")
                                                SDR_pik = SDR_pik.Replace(".", ",")
                                                vrsta_pik = vrsta_pik.Replace(".", ",")
                                                Istezanje_pik = Istezanje_pik.Replace(".", ",")
                                                sirina_pik = sirina_pik.Replace(".", ",")
                                                DN_pik = DN_pik.Replace(".", ",")
                                                ktU_pik = ktU_pik.Replace(".", ",")
                                                ktI_pik = ktI_pik.Replace(".", ",")
                                                trasaKU_pik = trasaKU_pik.Replace(".", ",")
                                                trasaKI_pik = trasaKI_pik.Replace(".", ",")
                                                p12_2005 = p12_2005.Replace(".", ",")
                                                p13_2005 = p13_2005.Replace(".", ",")
                                                niveleta_pik = niveleta_pik.Replace(".", ",")
                                                stacionaza_ppik = stacionaza_ppik.Replace(".", ",")
                                                debljina_pik = debljina_pik.Replace(".", ",")
                                                ID_OD_pik = ID_OD_pik.Replace(".", ",")
                                            End If

                                            Dim oznaka_cij As String
                                            Dim poziz_cij, poziz_cij_pos As String
                                            Dim vratiST, vratiSTp As Double
                                            Dim vratiPozP As Teigha.Geometry.Point3d
                                            Dim vratiPozPp As Teigha.Geometry.Point3d
                                            Dim kotauljeva, kotaizljeva As Double
                                            ' Same layer-suffix rule as in the scan: the first 10
                                            ' characters are dropped.
                                            oznaka_cij = Right(ent_cijevi.Layer, ent_cijevi.Layer.Length - 10)
                                            ' Keys of the manholes before and after the pipe, both
                                            ' built from slot 1 and the layer suffix.
                                            poziz_cij = crtanje_uzduznog_module.oib_cijevi_prije(Rezultat_string, oznaka_cij)
                                            poziz_cij_pos = crtanje_uzduznog_module.oib_cijevi_poslije(Rezultat_string, oznaka_cij)
                                            ' vratiSTp belongs to the manhole before and vratiST
                                            ' to the one after. Their difference is the divisor of
                                            ' omjer.
                                            vratiSTp = vrati_STACIONAZu_okna(poziz_cij, ent_cijevi.Layer)
                                            vratiST = vrati_STACIONAZu_okna(poziz_cij_pos, ent_cijevi.Layer)
                                            ' Plan position of the manhole before. Its X and Y
                                            ' start the distance Zd_pp, and its Z is one end of
                                            ' the terrain interpolation.
                                            vratiPozPp = vrati_poziciju_i_kt_okna(poziz_cij)
                                            ' Position of the manhole after. Its Z is the other
                                            ' end of the terrain interpolation.
                                            vratiPozP = vrati_poziciju_i_kt_okna(poziz_cij_pos)
                                            ' KU at the manhole before and KN at the manhole after
                                            ' are the two ends of the invert interpolation.
                                            kotauljeva = vrati_kotu_uljeva_ili_izljeva(poziz_cij, ent_cijevi.Layer, "KU")
                                            kotaizljeva = vrati_kotu_uljeva_ili_izljeva(poziz_cij_pos, ent_cijevi.Layer, "KN")


                                            Dim tocka_okna_ro As Teigha.Geometry.Point3d
                                            ' Fallback crossing, kept when the lines do not meet.
                                            tocka_okna_ro = tocka_presjeka_1
                                            Dim dCollection1 As New Point3dCollection
                                            ' The pipe line is intersected as it is, extended both
                                            ' ways. The crossing nearest tocka_presjeka_1 is kept,
                                            ' as for the axis.
                                            liniija_presjeka.IntersectWith(linija_c, Intersect.ExtendBoth, dCollection1, IntPtr.Zero, IntPtr.Zero)
                                            If dCollection1.Count > 0 Then
                                                tocka_okna_ro = dCollection1(0)
                                                For indeks As Integer = 0 To dCollection1.Count - 1
                                                    Dim x_pt As Double
                                                    Dim y_pt As Double
                                                    Dim d_pt As Double
                                                    Dim Zd_pt As Double
                                                    x_pt = Math.Pow(tocka_okna_ro.X - tocka_presjeka_1.X, 2)
                                                    y_pt = Math.Pow(tocka_okna_ro.Y - tocka_presjeka_1.Y, 2)
                                                    d_pt = Math.Sqrt(x_pt + y_pt)
                                                    Zd_pt = Math.Round(d_pt, 2)
                                                    Dim x_pt1 As Double
                                                    Dim y_pt1 As Double
                                                    Dim d_pt1 As Double
                                                    Dim Zd_pt1 As Double
                                                    x_pt1 = Math.Pow(dCollection1(indeks).X - tocka_presjeka_1.X, 2)
                                                    y_pt1 = Math.Pow(dCollection1(indeks).Y - tocka_presjeka_1.Y, 2)
                                                    d_pt1 = Math.Sqrt(x_pt1 + y_pt1)
                                                    Zd_pt1 = Math.Round(d_pt1, 2)
                                                    If Zd_pt1 < Zd_pt Then tocka_okna_ro = dCollection1(indeks)
                                                Next
                                            End If

                                            ' Plan distance from the manhole before to the
                                            ' crossing. It is the numerator of omjer.
                                            Dim x_pp, y_pp, d_pp, Zd_pp As Double
                                            x_pp = Math.Pow(tocka_okna_ro.X - vratiPozPp.X, 2)
                                            y_pp = Math.Pow(tocka_okna_ro.Y - vratiPozPp.Y, 2)
                                            d_pp = Math.Sqrt(x_pp + y_pp)
                                            Zd_pp = Math.Round(d_pp, 2)
                                            ' Plan distance from the manhole after to the
                                            ' crossing.
                                            Dim x_pn, y_pn, d_pn, Zd_pn As Double
                                            x_pn = Math.Pow(tocka_okna_ro.X - vratiPozP.X, 2)
                                            y_pn = Math.Pow(tocka_okna_ro.Y - vratiPozP.Y, 2)
                                            d_pn = Math.Sqrt(x_pn + y_pn)
                                            Zd_pn = Math.Round(d_pn, 2)
                                            Dim kota_okna_prije, kota_okna_poslije As Double
                                            ' Z values of the two returned manhole points,
                                            ' interpolated below for the terrain level.
                                            kota_okna_prije = vratiPozPp.Z
                                            kota_okna_poslije = vratiPozP.Z
                                            Dim x_pr, y_pr, d_pr, Zd_pr As Double
                                            ' Distance from the first picked point along the
                                            ' section. It becomes this pipe's X offset in the
                                            ' drawing.
                                            x_pr = Math.Pow(tocka_okna_ro.X - tocka_presjeka_1.X, 2)
                                            y_pr = Math.Pow(tocka_okna_ro.Y - tocka_presjeka_1.Y, 2)
                                            d_pr = Math.Sqrt(x_pr + y_pr)
                                            Zd_pr = Math.Round(d_pr, 2)
                                            Dim omjer As Double
                                            ' omjer is the fraction of the run between the two
                                            ' manholes at which the section crosses the pipe. It
                                            ' is the plan distance from the poziz_cij manhole
                                            ' position to the crossing, divided by the station
                                            ' difference between the poziz_cij_pos and poziz_cij
                                            ' manholes. Example: stations 120.00 and 160.00, with
                                            ' the crossing 10.00 from the poziz_cij manhole, give
                                            ' 0.25. The two stations must differ, because equal
                                            ' stations give no finite ratio.
                                            omjer = Zd_pp / (vratiST - vratiSTp)

                                            Dim visina_cijevi_pres As Double
                                            ' This is the level printed in the KOTA TERENA row,
                                            ' interpolated linearly between the Z values returned
                                            ' for the two manholes. With omjer 0.25 and levels
                                            ' 102.00 and 104.00 the result is 102.50. In 3D
                                            ' terrain mode the next step replaces it with the
                                            ' model height at the crossing.
                                            visina_cijevi_pres = kota_okna_prije + (kota_okna_poslije - kota_okna_prije) * omjer

                                            ' With the terrain model, the terrain at the crossing
                                            ' comes from the model at the plan intersection and
                                            ' replaces the manhole interpolation. It is also what
                                            ' the row prints.
                                            If ESS_3D_TEREN = 1 Then
                                                visina_cijevi_pres = Class_tri.visina_uredenog_terena_3D(tocka_okna_ro)
                                            End If
                                            ' Only in 2D mode do the pipe crossings build the
                                            ' terrain line.
                                            If ESS_3D_TEREN = 0 Then
                                                ' The first crossing starts the list; later ones are
                                                ' placed by X so the polyline stays ordered.
                                                If prof_teren_tocke.Count > 0 Then
                                                    ' Becomes 1 when the point is inserted inside the
                                                    ' list rather than appended.
                                                    Dim indexs As Integer
                                                    indexs = 0

                                                    For j = 0 To prof_teren_tocke.Count - 1
                                                        ' Keeps the terrain vertices ordered by X so the
                                                        ' polyline runs left to right whatever order the
                                                        ' pipes were selected in. A point goes before the
                                                        ' first vertex with a larger X, so a point with an
                                                        ' equal X lands after the existing one.
                                                        If Zd_pr + pozicija_presjeka.X < prof_teren_tocke.Item(j).X Then
                                                            indexs = 1
                                                            ' With existing vertex offsets 10.00 and 20.00, a
                                                            ' crossing at 15.00 is inserted at index 1, between
                                                            ' them.
                                                            prof_teren_tocke.Insert(j, New Point2d(pozicija_presjeka.X + Zd_pr, pozicija_presjeka.Y + (visina_cijevi_pres - pos)))
                                                            Exit For
                                                        End If
                                                    Next
                                                    ' No vertex has a larger X, so the point goes to the
                                                    ' end of the list.
                                                    If indexs = 0 Then prof_teren_tocke.Add(New Point2d(pozicija_presjeka.X + Zd_pr, pozicija_presjeka.Y + (visina_cijevi_pres - pos)))

                                                Else
                                                    ' The first crossing seen starts the list.
                                                    prof_teren_tocke.Add(New Point2d(pozicija_presjeka.X + Zd_pr, pozicija_presjeka.Y + (visina_cijevi_pres - pos)))
                                                End If
                                                ' After the last pipe, the terrain is carried to
                                                ' both ends of the section at the level of the
                                                ' outermost crossings: one point at X + duljina_presjeka_zaokruzena with
                                                ' the Y of the last vertex, then one at X + 0 with
                                                ' the Y of the first. The end point is added before
                                                ' the start point is inserted, so index Count - 1
                                                ' still refers to the last crossing. This holds
                                                ' while every entry of id_cijevi_uz_prof has added
                                                ' exactly one vertex.
                                                If i = id_cijevi_uz_prof.Count - 1 Then
                                                    prof_teren_tocke.Add(New Point2d(pozicija_presjeka.X + duljina_presjeka_zaokruzena, prof_teren_tocke.Item(id_cijevi_uz_prof.Count - 1).Y))
                                                    prof_teren_tocke.Insert(0, New Point2d(pozicija_presjeka.X + 0, prof_teren_tocke.Item(0).Y))

                                                End If
                                            End If

                                            Dim tocka_vise_pres As Double
                                            ' The invert at the crossing uses the same omjer,
                                            ' between the KU level of the poziz_cij manhole and
                                            ' the KN level of the poziz_cij_pos manhole. For
                                            ' example, 98.40 and 98.00 with omjer 0.25 give 98.30.
                                            ' This value places the circles and fills the KOTA
                                            ' NIVELETE row.
                                            tocka_vise_pres = kotauljeva + (kotaizljeva - kotauljeva) * omjer

                                            Dim x_ten, y_ten As Double
                                            Dim tocka_terena As Teigha.Geometry.Point3d
                                            ' Terrain point above the pipe in drawing coordinates.
                                            ' The guide line, the DN label and the row values
                                            ' align to its X.
                                            x_ten = pozicija_presjeka.X + Zd_pr
                                            y_ten = pozicija_presjeka.Y + (visina_cijevi_pres - pos)
                                            tocka_terena = New Teigha.Geometry.Point3d(x_ten, y_ten, 0)

                                            Dim mjera_cijevi, debljina_cijevi As String
                                            ' Defaults used for any flag other than "ID" or "OD":
                                            ' the label stays "ID" and the wall stays "0".
                                            mjera_cijevi = "ID"
                                            debljina_cijevi = "0"
                                            If ID_OD_pik = "ID" Then mjera_cijevi = "ID"
                                            If ID_OD_pik = "OD" Then mjera_cijevi = "OD"
                                            ' The wall thickness from slot 29 is used only with a
                                            ' recognised flag.
                                            If ID_OD_pik = "ID" Or ID_OD_pik = "OD" Then
                                                debljina_cijevi = debljina_pik
                                            Else
                                                debljina_cijevi = "0"
                                            End If

                                            Dim promjer_cijevi, promjer_cijevi_pr As Double
                                            ' DN is in millimetres, and multiplying by 0.001 and
                                            ' 0.5 gives the radius in drawing units: DN 300 gives
                                            ' 0.150. With the "ID" flag, DN is the inside diameter
                                            ' and the wall is added for the outer circle (0.150
                                            ' and 0.168 for an 18 mm wall). With "OD", DN is the
                                            ' outside diameter and the wall is subtracted for the
                                            ' inner circle (0.132 and 0.150). Any other flag
                                            ' leaves the wall at "0", so both radii are equal.
                                            promjer_cijevi = CDbl(DN_string) * 0.001 * 0.5
                                            ' Default radii for any other flag. With the wall at
                                            ' "0" the two come out equal.
                                            promjer_cijevi_pr = CDbl(DN_string) * 0.001 * 0.5 + CDbl(debljina_cijevi) * 0.001
                                            If ID_OD_pik = "ID" Then
                                                promjer_cijevi = CDbl(DN_string) * 0.001 * 0.5
                                                promjer_cijevi_pr = CDbl(DN_string) * 0.001 * 0.5 + CDbl(debljina_cijevi) * 0.001
                                            End If
                                            If ID_OD_pik = "OD" Then
                                                promjer_cijevi = CDbl(DN_string) * 0.001 * 0.5 - CDbl(debljina_cijevi) * 0.001
                                                promjer_cijevi_pr = CDbl(DN_string) * 0.001 * 0.5
                                            End If

                                            Dim x_okna, y_okna As Double
                                            Dim tocka_okna_pr As Teigha.Geometry.Point3d
                                            x_okna = pozicija_presjeka.X + Zd_pr
                                            ' The circle centre sits one inner radius above the
                                            ' invert, so the inside bottom of the pipe rests on
                                            ' the invert level. Example: invert 98.30, pos 95 and
                                            ' DN 300 put the centre 3.30 + 0.15 = 3.45 above
                                            ' pozicija_presjeka.Y.
                                            y_okna = pozicija_presjeka.Y + (tocka_vise_pres - pos) + promjer_cijevi
                                            tocka_okna_pr = New Teigha.Geometry.Point3d(x_okna, y_okna, 0)

                                            Dim uxdir1, uydir1 As Vector3d
                                            Dim mZxy1, mezxy1 As Vector3d
                                            ' The ellipse normal is the unit cross product of the
                                            ' drawing's UCS X and Y axes. For the world UCS it is
                                            ' +Z.
                                            uxdir1 = acCurDb.Ucsxdir
                                            uydir1 = acCurDb.Ucsydir
                                            mZxy1 = uxdir1.CrossProduct(uydir1)
                                            mezxy1 = mZxy1.GetNormal()


                                            If promjer_cijevi <> 0 Then
                                                Dim eell, eell1 As Ellipse

                                                ' A radius ratio of 1 makes the ellipse a circle.
                                                ' Its major axis lies along Y, so the normal built
                                                ' from the UCS X and Y axes must be perpendicular to
                                                ' it. A zero radius cannot form an ellipse, which is
                                                ' why only the lines and labels are drawn in that
                                                ' case.
                                                eell = New Ellipse(tocka_okna_pr, mezxy1, New Vector3d(0, promjer_cijevi, 0), 1, 0.0, 2 * PI)
                                                eell.SetDatabaseDefaults(acCurDb)
                                                ' Both circles take the layer of the pipe they show.
                                                eell.Layer = ent_cijevi.Layer
                                                acBlkTblRec.AppendEntity(eell)
                                                acTrans.AddNewlyCreatedDBObject(eell, True)
                                                eell1 = New Ellipse(tocka_okna_pr, mezxy1, New Vector3d(0, promjer_cijevi_pr, 0), 1, 0.0, 2 * PI)
                                                eell1.SetDatabaseDefaults(acCurDb)
                                                eell1.Layer = ent_cijevi.Layer
                                                acBlkTblRec.AppendEntity(eell1)
                                                acTrans.AddNewlyCreatedDBObject(eell1, True)
                                            End If

                                            Dim linija_okc As Line
                                            ' Vertical line from the base of the table up to the
                                            ' terrain point above the pipe, joining the circle to
                                            ' its column in the rows.
                                            linija_okc = New Line(New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y, 0), tocka_terena)
                                            linija_okc.SetDatabaseDefaults(acCurDb)
                                            linija_okc.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_okc)
                                            acTrans.AddNewlyCreatedDBObject(linija_okc, True)

                                            Dim tekstDN As DBText
                                            Dim tekstDN_kota As DBText
                                            Dim tekstDNnivelete As DBText

                                            tekstDN = New DBText
                                            tekstDN.SetDatabaseDefaults(acCurDb)
                                            tekstDN.VerticalMode = TextVerticalMode.TextVerticalMid
                                            tekstDN.HorizontalMode = TextHorizontalMode.TextLeft
                                            ' The DN label is rotated by kut90 and left aligned
                                            ' 0.3 above the terrain point, so it reads upward from
                                            ' the terrain.
                                            tekstDN.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_terena.X, tocka_terena.Y + 0.3, 0)
                                            tekstDN.Rotation = kut90
                                            tekstDN.Height = 0.2
                                            tekstDN.WidthFactor = 0.8
                                            ' Default label. It is replaced below when the palette
                                            ' has a row for this pipe.
                                            tekstDN.TextString = "DN" & DN_string
                                            'foreach from list of names
                                            For cnt = 0 To mypalleteWD.ListView1.Items.Count - 1
                                                ' The first column is compared with the layer suffix
                                                ' oznaka_cij, and the second column becomes the
                                                ' prefix before DN.
                                                If oznaka_cij = mypalleteWD.ListView1.Items.Item(cnt).SubItems(0).Text Then
                                                    tekstDN.TextString = mypalleteWD.ListView1.Items.Item(cnt).SubItems(1).Text & " DN" & DN_string
                                                End If
                                            Next

                                            ' The label takes the pipe's layer, like the circles.
                                            tekstDN.Layer = ent_cijevi.Layer
                                            acBlkTblRec.AppendEntity(tekstDN)
                                            acTrans.AddNewlyCreatedDBObject(tekstDN, True)

                                            Dim antiDN, visina_cijevi_POV As String
                                            visina_cijevi_POV = "0"
                                            antiDN = "0"
                                            Dim eeW, eeW1, Zd_pix, zd_pam As Double
                                            ' Distance from the first picked point to the axis
                                            ' crossing, rounded like Zd_pr so their difference is
                                            ' exact to 0.01.
                                            eeW = Math.Pow(Pocetna_tocka.X - tocka_presjeka_1.X, 2)
                                            eeW1 = Math.Pow(Pocetna_tocka.Y - tocka_presjeka_1.Y, 2)
                                            zd_pam = Math.Sqrt(eeW + eeW1)
                                            Zd_pix = Math.Round(zd_pam, 2)

                                            Dim distanca_pres As Double
                                            ' This is the signed offset from the zero-station axis
                                            ' along the section. Both distances are measured from
                                            ' tocka_presjeka_1, so a crossing between
                                            ' tocka_presjeka_1 and the axis gets a negative value:
                                            ' axis at 4.20 and pipe at 2.75 give -1.45m.
                                            distanca_pres = Zd_pr - Zd_pix
                                            Dim distanca_dec As Decimal
                                            ' Format uses the current culture, so the distance
                                            ' prints with the same decimal separator the xdata
                                            ' fields were converted to.
                                            distanca_dec = distanca_pres
                                            Dim tekstd As DBText

                                            tekstd = New DBText
                                            tekstd.SetDatabaseDefaults(acCurDb)
                                            tekstd.VerticalMode = TextVerticalMode.TextBottom
                                            tekstd.HorizontalMode = TextHorizontalMode.TextMid
                                            ' The three row values sit 0.75, 2.25 and 3.75 below
                                            ' the base, the centres of the header rows, and 0.2 to
                                            ' one side of the pipe's vertical line.
                                            tekstd.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_terena.X - 0.2, pozicija_presjeka.Y - 0.75, 0)
                                            tekstd.Rotation = kut90
                                            tekstd.Height = 0.2
                                            tekstd.WidthFactor = 0.8
                                            ' A value of -1.45 prints as "-1.45m".
                                            tekstd.TextString = Format(distanca_dec, "0.00") & "m"
                                            tekstd.Layer = ent_cijevi.Layer
                                            acBlkTblRec.AppendEntity(tekstd)
                                            acTrans.AddNewlyCreatedDBObject(tekstd, True)
                                            ' Rounded to two places for the KOTA TERENA row, which
                                            ' sits 1.5 below the offset row.
                                            visina_cijevi_pres = Math.Round(visina_cijevi_pres, 2)
                                            tekstDN_kota = New DBText
                                            tekstDN_kota.SetDatabaseDefaults(acCurDb)
                                            tekstDN_kota.VerticalMode = TextVerticalMode.TextBottom
                                            tekstDN_kota.HorizontalMode = TextHorizontalMode.TextMid
                                            tekstDN_kota.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_terena.X - 0.2, pozicija_presjeka.Y - 0.75 - 1.5, 0)
                                            tekstDN_kota.Rotation = kut90
                                            tekstDN_kota.Height = 0.2
                                            tekstDN_kota.WidthFactor = 0.8
                                            ' Two decimals are always shown: 102.5 prints as
                                            ' "102.50".
                                            tekstDN_kota.TextString = Format((visina_cijevi_pres), "0.00")
                                            tekstDN_kota.Layer = ent_cijevi.Layer
                                            acBlkTblRec.AppendEntity(tekstDN_kota)
                                            acTrans.AddNewlyCreatedDBObject(tekstDN_kota, True)
                                            ' The invert is rounded only now, after it has already
                                            ' placed the circle centre at full precision.
                                            tocka_vise_pres = Math.Round(tocka_vise_pres, 2)
                                            tekstDNnivelete = New DBText
                                            tekstDNnivelete.SetDatabaseDefaults(acCurDb)
                                            tekstDNnivelete.VerticalMode = TextVerticalMode.TextBottom
                                            tekstDNnivelete.HorizontalMode = TextHorizontalMode.TextMid
                                            ' Third row, 3 below the first row value.
                                            tekstDNnivelete.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_terena.X - 0.2, pozicija_presjeka.Y - 0.75 - 3, 0)
                                            tekstDNnivelete.Rotation = kut90
                                            tekstDNnivelete.Height = 0.2
                                            tekstDNnivelete.WidthFactor = 0.8
                                            tekstDNnivelete.TextString = Format((tocka_vise_pres), "0.00")
                                            tekstDNnivelete.Layer = ent_cijevi.Layer
                                            acBlkTblRec.AppendEntity(tekstDNnivelete)
                                            acTrans.AddNewlyCreatedDBObject(tekstDNnivelete, True)

                                            ' Three lines of length 1.5, 3 and 4.5 drawn from the
                                            ' base overlap and mark the pipe's column through all
                                            ' three rows.
                                            linija_okc = New Line(New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y, 0), New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y - 1.5, 0))
                                            linija_okc.SetDatabaseDefaults(acCurDb)
                                            linija_okc.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_okc)
                                            acTrans.AddNewlyCreatedDBObject(linija_okc, True)

                                            linija_okc = New Line(New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y, 0), New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y - 3, 0))
                                            linija_okc.SetDatabaseDefaults(acCurDb)
                                            linija_okc.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_okc)
                                            acTrans.AddNewlyCreatedDBObject(linija_okc, True)

                                            linija_okc = New Line(New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y, 0), New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y - 4.5, 0))
                                            linija_okc.SetDatabaseDefaults(acCurDb)
                                            linija_okc.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_okc)
                                            acTrans.AddNewlyCreatedDBObject(linija_okc, True)
                                        End If

                                    Next i


                                    ' In 2D mode the terrain line needs every crossing, so it is
                                    ' built only after the pipe loop.
                                    If ESS_3D_TEREN = 0 Then

                                        ' Built after the pipe loop because the terrain vertices
                                        ' are only gathered inside it. The same empty Catch
                                        ' applies: a failure here drops only the terrain line.
                                        Using acTransProf As Transaction = acCurDb.TransactionManager.StartTransaction()

                                            Try
                                                Dim acBlkTbl As BlockTableRecord
                                                ' Same current-space target as in the 3D branch.
                                                acBlkTbl = TryCast(acTransProf.GetObject(acCurDb.CurrentSpaceId, Teigha.DatabaseServices.OpenMode.ForWrite), Teigha.DatabaseServices.BlockTableRecord)
                                                Dim acDBObjCol As Point3dCollection = New Point3dCollection
                                                pl_prof.SetDatabaseDefaults(acCurDb)
                                                'Stavi AddVertexAt funkciju! Visita je promjenljiva!!!
                                                Dim indeks_vrha As Integer
                                                indeks_vrha = 0
                                                For indeks_vrha = 0 To prof_teren_tocke.Count - 1
                                                    ' The vertices are already ordered by X through the
                                                    ' ordered insertion, so they are appended in list
                                                    ' order.
                                                    pl_prof.AddVertexAt(indeks_vrha, prof_teren_tocke(indeks_vrha), 0, 0, 0)
                                                Next
                                                pl_prof.Closed = False

                                                pl_prof.Elevation = 0
                                                pl_prof.ColorIndex = 3
                                                ' Appended under acTransProf, which passes it up
                                                ' through acTrans and acTransOsi.
                                                acBlkTbl.AppendEntity(pl_prof)
                                                acTransProf.AddNewlyCreatedDBObject(pl_prof, True)


                                                ' Without this commit the 2D terrain line is
                                                ' discarded with the rest of acTransProf.
                                                acTransProf.Commit()

                                            Catch ex As Exception

                                            Finally

                                            End Try

                                        End Using
                                    End If

                                    ' Line installations take their levels from the line's own Z
                                    ' values, not from manhole data, and use ESScad_INSTALACIJE
                                    ' xdata.
                                    For i As Integer = 0 To id_cijevi.Count - 1

                                        Dim ent_cijevi As Teigha.DatabaseServices.Entity
                                        ' Reopened in acTrans, like the pipes.
                                        ent_cijevi = acTrans.GetObject(id_cijevi(i), OpenMode.ForRead)

                                        If TypeOf ent_cijevi Is Line Then
                                            Dim linija_inst As Line
                                            ' The installation as a Line, whose end Z values give
                                            ' its level.
                                            linija_inst = ent_cijevi
                                            Dim acRegAppTblC As RegAppTable
                                            ' ESScad_INSTALACIJE is registered if absent, inside
                                            ' acTrans.
                                            acRegAppTblC = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                            If Not acRegAppTblC.Has("ESScad_INSTALACIJE") Then
                                                acRegAppTblC.UpgradeOpen()
                                                Dim acRegAppTblRcd As New RegAppTableRecord
                                                acRegAppTblRcd.Name = "ESScad_INSTALACIJE"
                                                acRegAppTblC.Add(acRegAppTblRcd)
                                                acTrans.AddNewlyCreatedDBObject(acRegAppTblRcd, True)
                                            End If
                                            Dim pozicija1 As Integer
                                            Dim rb_l As ResultBuffer

                                            pozicija1 = 0

                                            ' Installation lines are read under their own
                                            ' application name, into the same thirty slots.
                                            rb_l = ent_cijevi.GetXDataForApplication("ESScad_INSTALACIJE")
                                            For Each TV As TypedValue In rb_l
                                                If pozicija1 = 1 Then Rezultat_string = TV.Value.ToString
                                                If pozicija1 = 2 Then ID_sloj = TV.Value.ToString
                                                If pozicija1 = 3 Then trasa_string = TV.Value.ToString
                                                If pozicija1 = 4 Then OD_string = TV.Value.ToString
                                                If pozicija1 = 5 Then DN_string = TV.Value.ToString
                                                If pozicija1 = 6 Then SDR_string = TV.Value.ToString
                                                If pozicija1 = 7 Then vrsta_string = TV.Value.ToString
                                                If pozicija1 = 8 Then Istezanje_string = TV.Value.ToString
                                                If pozicija1 = 9 Then sirina_string = TV.Value.ToString
                                                If pozicija1 = 10 Then orijentir_string = TV.Value.ToString
                                                If pozicija1 = 11 Then povrsina_string = TV.Value.ToString
                                                If pozicija1 = 12 Then stacionaza_string_pik = TV.Value.ToString
                                                If pozicija1 = 13 Then ID_pik = TV.Value.ToString
                                                If pozicija1 = 14 Then trasa_pik = TV.Value.ToString
                                                If pozicija1 = 15 Then OD_pik = TV.Value.ToString
                                                If pozicija1 = 16 Then SDR_pik = TV.Value.ToString
                                                If pozicija1 = 17 Then vrsta_pik = TV.Value.ToString
                                                If pozicija1 = 18 Then Istezanje_pik = TV.Value.ToString
                                                If pozicija1 = 19 Then sirina_pik = TV.Value.ToString
                                                If pozicija1 = 20 Then DN_pik = TV.Value.ToString
                                                If pozicija1 = 21 Then ktU_pik = TV.Value.ToString
                                                If pozicija1 = 22 Then ktI_pik = TV.Value.ToString
                                                If pozicija1 = 23 Then trasaKU_pik = TV.Value.ToString
                                                If pozicija1 = 24 Then trasaKI_pik = TV.Value.ToString
                                                If pozicija1 = 25 Then p12_2005 = TV.Value.ToString
                                                If pozicija1 = 26 Then p13_2005 = TV.Value.ToString
                                                If pozicija1 = 27 Then niveleta_pik = TV.Value.ToString
                                                If pozicija1 = 28 Then stacionaza_ppik = TV.Value.ToString
                                                If pozicija1 = 29 Then debljina_pik = TV.Value.ToString
                                                If pozicija1 = 30 Then ID_OD_pik = TV.Value.ToString

                                                pozicija1 = pozicija1 + 1
                                            Next
                                            Dim rastavljac As Double
                                            rastavljac = 0.6
                                            ' Same normalisation. Rezultat_string must parse with
                                            ' CDbl further down.
                                            If Mid(rastavljac.ToString, 2, 1) = "." Then
                                                Rezultat_string = Rezultat_string.Replace(",", ".")
                                                ID_sloj = ID_sloj.Replace(",", ".")
                                                trasa_string = trasa_string.Replace(",", ".")
                                                OD_string = OD_string.Replace(",", ".")
                                                DN_string = DN_string.Replace(",", ".")
                                                SDR_string = SDR_string.Replace(",", ".")
                                                vrsta_string = vrsta_string.Replace(",", ".")
                                                Istezanje_string = Istezanje_string.Replace(",", ".")
                                                sirina_string = sirina_string.Replace(",", ".")
                                                orijentir_string = orijentir_string.Replace(",", ".")
                                                povrsina_string = povrsina_string.Replace(",", ".")
                                                stacionaza_string_pik = stacionaza_string_pik.Replace(",", ".")
                                                ID_pik = ID_pik.Replace(",", ".")
                                                trasa_pik = trasa_pik.Replace(",", ".")
                                                OD_pik = OD_pik.Replace(",", ".")
                                                SDR_pik = SDR_pik.Replace(",", ".")
                                                vrsta_pik = vrsta_pik.Replace(",", ".")
                                                Istezanje_pik = Istezanje_pik.Replace(",", ".")
                                                sirina_pik = sirina_pik.Replace(",", ".")
                                                DN_pik = DN_pik.Replace(",", ".")
                                                ktU_pik = ktU_pik.Replace(",", ".")
                                                ktI_pik = ktI_pik.Replace(",", ".")
                                                trasaKU_pik = trasaKU_pik.Replace(",", ".")
                                                trasaKI_pik = trasaKI_pik.Replace(",", ".")
                                                p12_2005 = p12_2005.Replace(",", ".")
                                                p13_2005 = p13_2005.Replace(",", ".")
                                                niveleta_pik = niveleta_pik.Replace(",", ".")
                                                stacionaza_ppik = stacionaza_ppik.Replace(",", ".")
                                                debljina_pik = debljina_pik.Replace(",", ".")
                                                ID_OD_pik = ID_OD_pik.Replace(",", ".")
                                            End If

                                            If Mid(rastavljac.ToString, 2, 1) = "," Then
                                                Rezultat_string = Rezultat_string.Replace(".", ",")
                                                ID_sloj = ID_sloj.Replace(".", ",")
                                                trasa_string = trasa_string.Replace(".", ",")
                                                OD_string = OD_string.Replace(".", ",")
                                                DN_string = DN_string.Replace(".", ",")
                                                SDR_string = SDR_string.Replace(".", ",")
                                                vrsta_string = vrsta_string.Replace(".", ",")
                                                Istezanje_string = Istezanje_string.Replace(".", ",")
                                                sirina_string = sirina_string.Replace(".", ",")
                                                orijentir_string = orijentir_string.Replace(".", ",")
                                                povrsina_string = povrsina_string.Replace(".", ",")
                                                stacionaza_string_pik = stacionaza_string_pik.Replace(".", ",")
                                                ID_pik = ID_pik.Replace(".", ",")
                                                trasa_pik = trasa_pik.Replace(".", ",")
                                                OD_pik = OD_pik.Replace(".", ",")
                                                SDR_pik = SDR_pik.Replace(".", ",")
                                                vrsta_pik = vrsta_pik.Replace(".", ",")
                                                Istezanje_pik = Istezanje_pik.Replace(".", ",")
                                                sirina_pik = sirina_pik.Replace(".", ",")
                                                DN_pik = DN_pik.Replace(".", ",")
                                                ktU_pik = ktU_pik.Replace(".", ",")
                                                ktI_pik = ktI_pik.Replace(".", ",")
                                                trasaKU_pik = trasaKU_pik.Replace(".", ",")
                                                trasaKI_pik = trasaKI_pik.Replace(".", ",")
                                                p12_2005 = p12_2005.Replace(".", ",")
                                                p13_2005 = p13_2005.Replace(".", ",")
                                                niveleta_pik = niveleta_pik.Replace(".", ",")
                                                stacionaza_ppik = stacionaza_ppik.Replace(".", ",")
                                                debljina_pik = debljina_pik.Replace(".", ",")
                                                ID_OD_pik = ID_OD_pik.Replace(".", ",")
                                            End If

                                            Dim kota_pocetka, kota_kraja As Double
                                            Dim tocka_pocetka, tocka_kraja As Teigha.Geometry.Point3d
                                            kota_pocetka = linija_inst.StartPoint.Z
                                            kota_kraja = linija_inst.EndPoint.Z
                                            tocka_pocetka = linija_inst.StartPoint
                                            tocka_kraja = linija_inst.EndPoint
                                            ' Orders the ends so that kota_pocetka holds the lower
                                            ' Z and kota_kraja the higher, with tocka_pocetka and
                                            ' tocka_kraja swapped to match.
                                            If linija_inst.StartPoint.Z > linija_inst.EndPoint.Z Then
                                                kota_pocetka = linija_inst.EndPoint.Z
                                                kota_kraja = linija_inst.StartPoint.Z
                                                tocka_pocetka = linija_inst.EndPoint
                                                tocka_kraja = linija_inst.StartPoint
                                            End If

                                            Dim tocka_okna_ro As Teigha.Geometry.Point3d
                                            ' Fallback crossing, as for pipes.
                                            tocka_okna_ro = tocka_presjeka_1
                                            ' Flattened to Z = 0 for the same reason as the
                                            ' zero-station axis, so it meets the section line in
                                            ' plan. It is erased once the crossing is taken.
                                            linija_osi = New Line(New Teigha.Geometry.Point3d(linija_inst.StartPoint.X, linija_inst.StartPoint.Y, 0), New Teigha.Geometry.Point3d(linija_inst.EndPoint.X, linija_inst.EndPoint.Y, 0))
                                            linija_osi.SetDatabaseDefaults(acCurDb)
                                            linija_osi.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_osi)
                                            acTrans.AddNewlyCreatedDBObject(linija_osi, True)
                                            Dim dCollection1 As New Point3dCollection
                                            ' The flattened copy is intersected, extended both
                                            ' ways, and the nearest crossing to tocka_presjeka_1
                                            ' is kept.
                                            liniija_presjeka.IntersectWith(linija_osi, Intersect.ExtendBoth, dCollection1, IntPtr.Zero, IntPtr.Zero)
                                            If dCollection1.Count > 0 Then
                                                tocka_okna_ro = dCollection1(0)
                                                For indeks As Integer = 0 To dCollection1.Count - 1
                                                    Dim x_pt As Double
                                                    Dim y_pt As Double
                                                    Dim d_pt As Double
                                                    Dim Zd_pt As Double
                                                    x_pt = Math.Pow(tocka_okna_ro.X - tocka_presjeka_1.X, 2)
                                                    y_pt = Math.Pow(tocka_okna_ro.Y - tocka_presjeka_1.Y, 2)
                                                    d_pt = Math.Sqrt(x_pt + y_pt)
                                                    Zd_pt = Math.Round(d_pt, 2)
                                                    Dim x_pt1 As Double
                                                    Dim y_pt1 As Double
                                                    Dim d_pt1 As Double
                                                    Dim Zd_pt1 As Double
                                                    x_pt1 = Math.Pow(dCollection1(indeks).X - tocka_presjeka_1.X, 2)
                                                    y_pt1 = Math.Pow(dCollection1(indeks).Y - tocka_presjeka_1.Y, 2)
                                                    d_pt1 = Math.Sqrt(x_pt1 + y_pt1)
                                                    Zd_pt1 = Math.Round(d_pt1, 2)
                                                    If Zd_pt1 < Zd_pt Then tocka_okna_ro = dCollection1(indeks)
                                                Next
                                            End If
                                            ' The copy is erased before acTrans commits, so it
                                            ' never stays in the drawing.
                                            linija_osi.Erase()

                                            Dim x_pp, y_pp, d_pp, Zd_pp As Double
                                            ' Plan distance to the lower end.
                                            x_pp = Math.Pow(tocka_okna_ro.X - tocka_pocetka.X, 2)
                                            y_pp = Math.Pow(tocka_okna_ro.Y - tocka_pocetka.Y, 2)
                                            d_pp = Math.Sqrt(x_pp + y_pp)
                                            Zd_pp = Math.Round(d_pp, 2)
                                            Dim x_pn, y_pn, d_pn, Zd_pn As Double
                                            ' Plan distance to the higher end.
                                            x_pn = Math.Pow(tocka_okna_ro.X - tocka_kraja.X, 2)
                                            y_pn = Math.Pow(tocka_okna_ro.Y - tocka_kraja.Y, 2)
                                            d_pn = Math.Sqrt(x_pn + y_pn)
                                            Zd_pn = Math.Round(d_pn, 2)
                                            Dim x_pr, y_pr, d_pr, Zd_pr As Double
                                            ' Distance along the section from the first picked
                                            ' point. It becomes the X offset in the drawing.
                                            x_pr = Math.Pow(tocka_okna_ro.X - tocka_presjeka_1.X, 2)
                                            y_pr = Math.Pow(tocka_okna_ro.Y - tocka_presjeka_1.Y, 2)
                                            d_pr = Math.Sqrt(x_pr + y_pr)
                                            Zd_pr = Math.Round(d_pr, 2)
                                            Dim x_ps, y_ps, d_ps, Zd_ps As Double
                                            ' Distance to the line's start point as stored, before
                                            ' any reordering of the ends.
                                            x_ps = Math.Pow(tocka_okna_ro.X - linija_inst.StartPoint.X, 2)
                                            y_ps = Math.Pow(tocka_okna_ro.Y - linija_inst.StartPoint.Y, 2)
                                            d_ps = Math.Sqrt(x_ps + y_ps)
                                            Zd_ps = Math.Round(d_ps, 2)

                                            Dim visina_terena_inst, visina_inst As Double
                                            visina_terena_inst = 0.0
                                            ' Interpolates between the end levels by the share of
                                            ' plan distance from the lower end. Ends 97.00 and
                                            ' 99.00 with distances 3.00 and 7.00 give 97.00 + 2.00
                                            ' × 0.3 = 97.60. The division is 0/0 only when both
                                            ' rounded distances are zero.
                                            visina_inst = kota_pocetka + (kota_kraja - kota_pocetka) * Zd_pp / (Zd_pp + Zd_pn)
                                            Dim promjer_inst As Double
                                            ' In installation records, slot 1 (Rezultat_string)
                                            ' holds the diameter in millimetres. A value of 0
                                            ' means no circle is drawn and the layer name becomes
                                            ' the label.
                                            promjer_inst = CDbl(Rezultat_string) * 0.001 * 0.5
                                            Dim x_inst, y_inst As Double
                                            Dim tocka_inst_pr As Teigha.Geometry.Point3d
                                            x_inst = pozicija_presjeka.X + Zd_pr
                                            ' The circle centre sits one radius above the level,
                                            ' as for pipes.
                                            y_inst = pozicija_presjeka.Y + (visina_inst - pos) + promjer_inst
                                            tocka_inst_pr = New Teigha.Geometry.Point3d(x_inst, y_inst, 0)
                                            ' Without the terrain model, every line installation
                                            ' uses the single kota_terena read for the last CIJEV
                                            ' entity in the selection, whatever its position along
                                            ' the section.
                                            If ESS_3D_TEREN = 0 Then visina_terena_inst = kota_terena
                                            ' With the terrain model, each installation reads the
                                            ' terrain at its own plan crossing instead of the
                                            ' shared kota_terena.
                                            If ESS_3D_TEREN = 1 Then visina_terena_inst = Class_tri.visina_uredenog_terena_3D(tocka_okna_ro)
                                            Dim x_inst_t, y_inst_t As Double
                                            Dim tocka_inst_offset As Teigha.Geometry.Point3d
                                            x_inst_t = pozicija_presjeka.X + Zd_pr
                                            ' Terrain point for this installation. The guide line
                                            ' and the labels align to it.
                                            y_inst_t = pozicija_presjeka.Y + (visina_terena_inst - pos)
                                            tocka_inst_offset = New Teigha.Geometry.Point3d(x_inst_t, y_inst_t, 0)

                                            Dim uxdir, uydir As Vector3d
                                            Dim mZxy, mezxy As Vector3d
                                            ' Same UCS-based normal as for the pipe circles.
                                            uxdir = acCurDb.Ucsxdir
                                            uydir = acCurDb.Ucsydir
                                            mZxy = uxdir.CrossProduct(uydir)
                                            mezxy = mZxy.GetNormal()

                                            ' A zero diameter draws no circle. The guide line and
                                            ' the labels still follow.
                                            If promjer_inst <> 0 Then
                                                Dim eell As Ellipse
                                                eell = New Ellipse(tocka_inst_pr, mezxy, New Vector3d(0, promjer_inst, 0), 1, 0.0, 2 * PI)
                                                eell.SetDatabaseDefaults(acCurDb)
                                                eell.Layer = ent_cijevi.Layer
                                                acBlkTblRec.AppendEntity(eell)
                                                acTrans.AddNewlyCreatedDBObject(eell, True)
                                            End If

                                            Dim linija_okc As Line
                                            ' Guide line from the base of the drawing up to the
                                            ' terrain point.
                                            linija_okc = New Line(New Teigha.Geometry.Point3d(tocka_inst_pr.X, pozicija_presjeka.Y, 0), tocka_inst_offset)
                                            linija_okc.SetDatabaseDefaults(acCurDb)
                                            linija_okc.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_okc)
                                            acTrans.AddNewlyCreatedDBObject(linija_okc, True)

                                            Dim tekstDN As DBText
                                            Dim tekstDN_kota As DBText
                                            Dim tekstDNnivelete As DBText

                                            tekstDN = New DBText
                                            tekstDN.SetDatabaseDefaults(acCurDb)
                                            tekstDN.VerticalMode = TextVerticalMode.TextVerticalMid
                                            tekstDN.HorizontalMode = TextHorizontalMode.TextLeft
                                            ' The label sits 0.3 above the terrain point, like a
                                            ' pipe label.
                                            tekstDN.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_inst_offset.X, tocka_inst_offset.Y + 0.3, 0)
                                            tekstDN.Rotation = kut90
                                            tekstDN.Height = 0.2
                                            tekstDN.WidthFactor = 0.8
                                            ' The default label uses slot 1 as the DN value.
                                            tekstDN.TextString = "DN" & Rezultat_string
                                            ' With no diameter, the layer name is the label.
                                            If promjer_inst = 0 Then
                                                tekstDN.TextString = linija_inst.Layer
                                            End If
                                            ' Layers named CP_INST_ are labelled with the text
                                            ' after that 8-character prefix, followed by DN when
                                            ' the diameter is not zero. This overrides both labels
                                            ' set just above.
                                            If Left(linija_inst.Layer, 8) = "CP_INST_" Then
                                                If promjer_inst <> 0 Then
                                                    tekstDN.TextString = (Mid(linija_inst.Layer, 9) & " DN" & Rezultat_string)
                                                Else
                                                    tekstDN.TextString = (Mid(linija_inst.Layer, 9))
                                                End If
                                            End If
                                            ' Labels take the installation's own layer.
                                            tekstDN.Layer = ent_cijevi.Layer
                                            acBlkTblRec.AppendEntity(tekstDN)
                                            acTrans.AddNewlyCreatedDBObject(tekstDN, True)

                                            Dim antiDN, visina_cijevi_POV As String
                                            visina_cijevi_POV = "0"
                                            antiDN = "0"
                                            Dim eeW, eeW1, Zd_pix, zd_pam As Double
                                            ' Offset of the axis crossing from the first picked
                                            ' point, rounded to 0.01.
                                            eeW = Math.Pow(Pocetna_tocka.X - tocka_presjeka_1.X, 2)
                                            eeW1 = Math.Pow(Pocetna_tocka.Y - tocka_presjeka_1.Y, 2)
                                            zd_pam = Math.Sqrt(eeW + eeW1)
                                            Zd_pix = Math.Round(zd_pam, 2)

                                            Dim distanca_pres As Double
                                            ' Same signed offset rule as for pipes.
                                            distanca_pres = Zd_pr - Zd_pix
                                            Dim distanca_dec As Decimal
                                            distanca_dec = distanca_pres
                                            Dim tekstd As DBText

                                            tekstd = New DBText
                                            tekstd.SetDatabaseDefaults(acCurDb)
                                            tekstd.VerticalMode = TextVerticalMode.TextBottom
                                            tekstd.HorizontalMode = TextHorizontalMode.TextMid
                                            ' The offset row value is placed 0.2 to one side of
                                            ' the guide line, as for pipes.
                                            tekstd.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_inst_offset.X - 0.2, pozicija_presjeka.Y - 0.75, 0)
                                            tekstd.Rotation = kut90
                                            tekstd.Height = 0.2
                                            tekstd.WidthFactor = 0.8
                                            tekstd.TextString = Format(distanca_dec, "0.00") & "m"
                                            tekstd.Layer = ent_cijevi.Layer
                                            acBlkTblRec.AppendEntity(tekstd)
                                            acTrans.AddNewlyCreatedDBObject(tekstd, True)
                                            ' In 2D mode this prints the shared kota_terena. In 3D
                                            ' mode it prints the model height at the crossing.
                                            visina_terena_inst = Math.Round(visina_terena_inst, 2)
                                            tekstDN_kota = New DBText
                                            tekstDN_kota.SetDatabaseDefaults(acCurDb)
                                            tekstDN_kota.VerticalMode = TextVerticalMode.TextBottom
                                            tekstDN_kota.HorizontalMode = TextHorizontalMode.TextMid
                                            tekstDN_kota.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_inst_offset.X - 0.2, pozicija_presjeka.Y - 0.75 - 1.5, 0)
                                            tekstDN_kota.Rotation = kut90
                                            tekstDN_kota.Height = 0.2
                                            tekstDN_kota.WidthFactor = 0.8
                                            ' KOTA TERENA row for this installation.
                                            tekstDN_kota.TextString = Format((visina_terena_inst), "0.00")
                                            tekstDN_kota.Layer = ent_cijevi.Layer
                                            acBlkTblRec.AppendEntity(tekstDN_kota)
                                            acTrans.AddNewlyCreatedDBObject(tekstDN_kota, True)
                                            ' Rounded only after it has placed the circle.
                                            visina_inst = Math.Round(visina_inst, 2)
                                            tekstDNnivelete = New DBText
                                            tekstDNnivelete.SetDatabaseDefaults(acCurDb)
                                            tekstDNnivelete.VerticalMode = TextVerticalMode.TextBottom
                                            tekstDNnivelete.HorizontalMode = TextHorizontalMode.TextMid
                                            tekstDNnivelete.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_inst_offset.X - 0.2, pozicija_presjeka.Y - 0.75 - 3, 0)
                                            tekstDNnivelete.Rotation = kut90
                                            tekstDNnivelete.Height = 0.2
                                            tekstDNnivelete.WidthFactor = 0.8
                                            ' KOTA NIVELETE row, holding the interpolated
                                            ' installation level.
                                            tekstDNnivelete.TextString = Format((visina_inst), "0.00")
                                            tekstDNnivelete.Layer = ent_cijevi.Layer
                                            acBlkTblRec.AppendEntity(tekstDNnivelete)
                                            acTrans.AddNewlyCreatedDBObject(tekstDNnivelete, True)

                                            ' Three stacked segments, 0 to 1.5, 1.5 to 3 and 3 to
                                            ' 4.5, together span all rows. The pipe loop draws
                                            ' overlapping lines from the base instead.
                                            linija_okc = New Line(New Teigha.Geometry.Point3d(tocka_inst_pr.X, pozicija_presjeka.Y, 0), New Teigha.Geometry.Point3d(tocka_inst_pr.X, pozicija_presjeka.Y - 1.5, 0))
                                            linija_okc.SetDatabaseDefaults(acCurDb)
                                            linija_okc.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_okc)
                                            acTrans.AddNewlyCreatedDBObject(linija_okc, True)

                                            linija_okc = New Line(New Teigha.Geometry.Point3d(tocka_inst_pr.X, pozicija_presjeka.Y - 1.5, 0), New Teigha.Geometry.Point3d(tocka_inst_pr.X, pozicija_presjeka.Y - 3, 0))
                                            linija_okc.SetDatabaseDefaults(acCurDb)
                                            linija_okc.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_okc)
                                            acTrans.AddNewlyCreatedDBObject(linija_okc, True)

                                            linija_okc = New Line(New Teigha.Geometry.Point3d(tocka_inst_pr.X, pozicija_presjeka.Y - 3, 0), New Teigha.Geometry.Point3d(tocka_inst_pr.X, pozicija_presjeka.Y - 4.5, 0))
                                            linija_okc.SetDatabaseDefaults(acCurDb)
                                            linija_okc.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_okc)
                                            acTrans.AddNewlyCreatedDBObject(linija_okc, True)
                                        End If
                                    Next

                                    ' Last loop, covering the polyline installations.
                                    For i As Integer = 0 To id_cijevi_pol.Count - 1

                                        Dim ent_cijevi As Teigha.DatabaseServices.Entity
                                        ' Reopened in acTrans for read.
                                        ent_cijevi = acTrans.GetObject(id_cijevi_pol(i), OpenMode.ForRead)

                                        ' Polyline installations have no end levels. Their level
                                        ' comes from the terrain plus the polyline Elevation,
                                        ' computed further down.
                                        If TypeOf ent_cijevi Is Polyline Then
                                            Dim linija_ce As Polyline
                                            ' The installation as a Polyline. Its Elevation and
                                            ' layer are read below.
                                            linija_ce = ent_cijevi
                                            Dim acRegAppTblC As RegAppTable
                                            ' Same registration guard as for installation lines.
                                            acRegAppTblC = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                            If Not acRegAppTblC.Has("ESScad_INSTALACIJE") Then
                                                acRegAppTblC.UpgradeOpen()
                                                Dim acRegAppTblRcd As New RegAppTableRecord
                                                acRegAppTblRcd.Name = "ESScad_INSTALACIJE"
                                                acRegAppTblC.Add(acRegAppTblRcd)
                                                acTrans.AddNewlyCreatedDBObject(acRegAppTblRcd, True)
                                            End If
                                            Dim pozicija1 As Integer
                                            Dim rb_l As ResultBuffer

                                            pozicija1 = 0

                                            ' Read under ESScad_INSTALACIJE into the shared slot
                                            ' fields.
                                            rb_l = ent_cijevi.GetXDataForApplication("ESScad_INSTALACIJE")
                                            For Each TV As TypedValue In rb_l
                                                If pozicija1 = 1 Then Rezultat_string = TV.Value.ToString
                                                If pozicija1 = 2 Then ID_sloj = TV.Value.ToString
                                                If pozicija1 = 3 Then trasa_string = TV.Value.ToString
                                                If pozicija1 = 4 Then OD_string = TV.Value.ToString
                                                If pozicija1 = 5 Then DN_string = TV.Value.ToString
                                                If pozicija1 = 6 Then SDR_string = TV.Value.ToString
                                                If pozicija1 = 7 Then vrsta_string = TV.Value.ToString
                                                If pozicija1 = 8 Then Istezanje_string = TV.Value.ToString
                                                If pozicija1 = 9 Then sirina_string = TV.Value.ToString
                                                If pozicija1 = 10 Then orijentir_string = TV.Value.ToString
                                                If pozicija1 = 11 Then povrsina_string = TV.Value.ToString
                                                If pozicija1 = 12 Then stacionaza_string_pik = TV.Value.ToString
                                                If pozicija1 = 13 Then ID_pik = TV.Value.ToString
                                                If pozicija1 = 14 Then trasa_pik = TV.Value.ToString
                                                If pozicija1 = 15 Then OD_pik = TV.Value.ToString
                                                If pozicija1 = 16 Then SDR_pik = TV.Value.ToString
                                                If pozicija1 = 17 Then vrsta_pik = TV.Value.ToString
                                                If pozicija1 = 18 Then Istezanje_pik = TV.Value.ToString
                                                If pozicija1 = 19 Then sirina_pik = TV.Value.ToString
                                                If pozicija1 = 20 Then DN_pik = TV.Value.ToString
                                                If pozicija1 = 21 Then ktU_pik = TV.Value.ToString
                                                If pozicija1 = 22 Then ktI_pik = TV.Value.ToString
                                                If pozicija1 = 23 Then trasaKU_pik = TV.Value.ToString
                                                If pozicija1 = 24 Then trasaKI_pik = TV.Value.ToString
                                                If pozicija1 = 25 Then p12_2005 = TV.Value.ToString
                                                If pozicija1 = 26 Then p13_2005 = TV.Value.ToString
                                                If pozicija1 = 27 Then niveleta_pik = TV.Value.ToString
                                                If pozicija1 = 28 Then stacionaza_ppik = TV.Value.ToString
                                                If pozicija1 = 29 Then debljina_pik = TV.Value.ToString
                                                If pozicija1 = 30 Then ID_OD_pik = TV.Value.ToString

                                                pozicija1 = pozicija1 + 1
                                            Next
                                            Dim rastavljac As Double
                                            rastavljac = 0.6
                                            ' Same normalisation before Rezultat_string is
                                            ' converted to a diameter.
                                            If Mid(rastavljac.ToString, 2, 1) = "." Then
                                                Rezultat_string = Rezultat_string.Replace(",", ".")
                                                ID_sloj = ID_sloj.Replace(",", ".")
                                                trasa_string = trasa_string.Replace(",", ".")
                                                OD_string = OD_string.Replace(",", ".")
                                                DN_string = DN_string.Replace(",", ".")
                                                SDR_string = SDR_string.Replace(",", ".")
                                                vrsta_string = vrsta_string.Replace(",", ".")
                                                Istezanje_string = Istezanje_string.Replace(",", ".")
                                                sirina_string = sirina_string.Replace(",", ".")
                                                orijentir_string = orijentir_string.Replace(",", ".")
                                                povrsina_string = povrsina_string.Replace(",", ".")
                                                stacionaza_string_pik = stacionaza_string_pik.Replace(",", ".")
                                                ID_pik = ID_pik.Replace(",", ".")
                                                trasa_pik = trasa_pik.Replace(",", ".")
                                                OD_pik = OD_pik.Replace(",", ".")
                                                SDR_pik = SDR_pik.Replace(",", ".")
                                                vrsta_pik = vrsta_pik.Replace(",", ".")
                                                Istezanje_pik = Istezanje_pik.Replace(",", ".")
                                                sirina_pik = sirina_pik.Replace(",", ".")
                                                DN_pik = DN_pik.Replace(",", ".")
                                                ktU_pik = ktU_pik.Replace(",", ".")
                                                ktI_pik = ktI_pik.Replace(",", ".")
                                                trasaKU_pik = trasaKU_pik.Replace(",", ".")
                                                trasaKI_pik = trasaKI_pik.Replace(",", ".")
                                                p12_2005 = p12_2005.Replace(",", ".")
                                                p13_2005 = p13_2005.Replace(",", ".")
                                                niveleta_pik = niveleta_pik.Replace(",", ".")
                                                stacionaza_ppik = stacionaza_ppik.Replace(",", ".")
                                                debljina_pik = debljina_pik.Replace(",", ".")
                                                ID_OD_pik = ID_OD_pik.Replace(",", ".")
                                            End If

                                            If Mid(rastavljac.ToString, 2, 1) = "," Then
                                                Rezultat_string = Rezultat_string.Replace(".", ",")
                                                ID_sloj = ID_sloj.Replace(".", ",")
                                                trasa_string = trasa_string.Replace(".", ",")
                                                OD_string = OD_string.Replace(".", ",")
                                                DN_string = DN_string.Replace(".", ",")
                                                SDR_string = SDR_string.Replace(".", ",")
                                                vrsta_string = vrsta_string.Replace(".", ",")
                                                Istezanje_string = Istezanje_string.Replace(".", ",")
                                                sirina_string = sirina_string.Replace(".", ",")
                                                orijentir_string = orijentir_string.Replace(".", ",")
                                                povrsina_string = povrsina_string.Replace(".", ",")
                                                stacionaza_string_pik = stacionaza_string_pik.Replace(".", ",")
                                                ID_pik = ID_pik.Replace(".", ",")
                                                trasa_pik = trasa_pik.Replace(".", ",")
                                                OD_pik = OD_pik.Replace(".", ",")
                                                SDR_pik = SDR_pik.Replace(".", ",")
                                                vrsta_pik = vrsta_pik.Replace(".", ",")
                                                Istezanje_pik = Istezanje_pik.Replace(".", ",")
                                                sirina_pik = sirina_pik.Replace(".", ",")
                                                DN_pik = DN_pik.Replace(".", ",")
                                                ktU_pik = ktU_pik.Replace(".", ",")
                                                ktI_pik = ktI_pik.Replace(".", ",")
                                                trasaKU_pik = trasaKU_pik.Replace(".", ",")
                                                trasaKI_pik = trasaKI_pik.Replace(".", ",")
                                                p12_2005 = p12_2005.Replace(".", ",")
                                                p13_2005 = p13_2005.Replace(".", ",")
                                                niveleta_pik = niveleta_pik.Replace(".", ",")
                                                stacionaza_ppik = stacionaza_ppik.Replace(".", ",")
                                                debljina_pik = debljina_pik.Replace(".", ",")
                                                ID_OD_pik = ID_OD_pik.Replace(".", ",")
                                            End If

                                            Dim tocka_okna_ro As Teigha.Geometry.Point3d
                                            Dim visina_cijevi_r As Double
                                            ' Fallback crossing when the polyline does not meet
                                            ' the section.
                                            tocka_okna_ro = tocka_presjeka_1

                                            Dim pokusno_pres As Polyline
                                            ' The clone gets Elevation 0 so it lies in the plane
                                            ' of the section line. It is used only for the
                                            ' intersection and is never added to the database,
                                            ' so it is disposed once the crossing is taken.
                                            pokusno_pres = linija_ce.Clone

                                            ' Setting Elevation on the clone leaves the selected
                                            ' polyline itself unchanged.
                                            pokusno_pres.Elevation = 0
                                            Dim dCollection1 As New Point3dCollection
                                            ' Each segment of the flattened clone is tested,
                                            ' extended both ways, and the crossing nearest
                                            ' tocka_presjeka_1 is kept.
                                            liniija_presjeka.IntersectWith(pokusno_pres, Intersect.ExtendBoth, dCollection1, IntPtr.Zero, IntPtr.Zero)
                                            If dCollection1.Count > 0 Then
                                                tocka_okna_ro = dCollection1(0)
                                                For indeks As Integer = 0 To dCollection1.Count - 1
                                                    Dim x_pt As Double
                                                    Dim y_pt As Double
                                                    Dim d_pt As Double
                                                    Dim Zd_pt As Double
                                                    x_pt = Math.Pow(tocka_okna_ro.X - tocka_presjeka_1.X, 2)
                                                    y_pt = Math.Pow(tocka_okna_ro.Y - tocka_presjeka_1.Y, 2)
                                                    d_pt = Math.Sqrt(x_pt + y_pt)
                                                    Zd_pt = Math.Round(d_pt, 2)
                                                    Dim x_pt1 As Double
                                                    Dim y_pt1 As Double
                                                    Dim d_pt1 As Double
                                                    Dim Zd_pt1 As Double
                                                    x_pt1 = Math.Pow(dCollection1(indeks).X - tocka_presjeka_1.X, 2)
                                                    y_pt1 = Math.Pow(dCollection1(indeks).Y - tocka_presjeka_1.Y, 2)
                                                    d_pt1 = Math.Sqrt(x_pt1 + y_pt1)
                                                    Zd_pt1 = Math.Round(d_pt1, 2)
                                                    If Zd_pt1 < Zd_pt Then tocka_okna_ro = dCollection1(indeks)
                                                Next
                                            End If
                                            ' The clone was never added to the database, so it is
                                            ' disposed here rather than erased.
                                            pokusno_pres.Dispose()

                                            Dim df, dy1, dy, dy_lijeva As Double
                                            ' Distance along the section from the first picked
                                            ' point. It serves as this installation's X offset.
                                            df = Math.Pow(tocka_okna_ro.X - tocka_presjeka_1.X, 2)
                                            dy1 = Math.Pow(tocka_okna_ro.Y - tocka_presjeka_1.Y, 2)
                                            dy = Math.Sqrt(df + dy1)
                                            dy_lijeva = Math.Round(dy, 2)

                                            ' Reset for each polyline before the terrain source is
                                            ' chosen.
                                            visina_cijevi_r = 0.0
                                            Dim promjer_cijevi_v As Double
                                            ' Slot 1 as a diameter in millimetres: "110" gives a
                                            ' radius of 0.055.
                                            promjer_cijevi_v = CDbl(Rezultat_string) * 0.001 * 0.5
                                            Dim tocka_okna_o, tocka_okna_offset, tocka_okna_pr As Teigha.Geometry.Point3d
                                            tocka_okna_o = New Teigha.Geometry.Point3d(pozicija_presjeka.X + dy_lijeva, pozicija_presjeka.Y, 0)
                                            ' Without the model, the shared kota_terena serves as
                                            ' terrain here too.
                                            If ESS_3D_TEREN = 0 Then visina_cijevi_r = kota_terena
                                            ' Without the model, the terrain here is again the
                                            ' single kota_terena shared by every crossing.
                                            If ESS_3D_TEREN = 1 Then visina_cijevi_r = Class_tri.visina_uredenog_terena_3D(tocka_okna_ro)
                                            Dim visina_cijevi_pr As Double
                                            ' The polyline's Elevation is treated as an offset
                                            ' from the terrain at the crossing, not as an absolute
                                            ' level. Terrain 100.00 with Elevation -1.20 gives
                                            ' 98.80, and Elevation 6.00 gives 106.00.
                                            visina_cijevi_pr = visina_cijevi_r + linija_ce.Elevation

                                            Dim x_okna, y_okna As Double
                                            ' The circle centre sits one radius above the level.
                                            ' Level 98.80, pos 95 and radius 0.055 put it 3.855
                                            ' above pozicija_presjeka.Y.
                                            x_okna = pozicija_presjeka.X + dy_lijeva
                                            y_okna = pozicija_presjeka.Y + (visina_cijevi_pr - pos) + promjer_cijevi_v
                                            tocka_okna_pr = New Teigha.Geometry.Point3d(x_okna, y_okna, 0)
                                            Dim x_off, y_off As Double
                                            ' Terrain point for this installation, where the guide
                                            ' line ends.
                                            x_off = pozicija_presjeka.X + dy_lijeva
                                            y_off = pozicija_presjeka.Y + (visina_cijevi_r - pos)
                                            tocka_okna_offset = New Teigha.Geometry.Point3d(x_off, y_off, 0)

                                            Dim uxdir, uydir As Vector3d
                                            Dim mZxy, mezxy As Vector3d
                                            ' Same UCS-based normal as for the other circles.
                                            uxdir = acCurDb.Ucsxdir
                                            uydir = acCurDb.Ucsydir
                                            mZxy = uxdir.CrossProduct(uydir)
                                            mezxy = mZxy.GetNormal()

                                            ' At or below terrain, the installation is drawn as a
                                            ' circle resting on its level. Above terrain it
                                            ' becomes a vertical line from the terrain up to that
                                            ' level, and its label moves 0.3 above the top of that
                                            ' line.
                                            If visina_cijevi_r >= visina_cijevi_pr Then
                                                If promjer_cijevi_v <> 0 Then
                                                    Dim eell As Ellipse
                                                    eell = New Ellipse(tocka_okna_pr, mezxy, New Vector3d(0, promjer_cijevi_v, 0), 1, 0.0, 2 * PI)
                                                    eell.SetDatabaseDefaults(acCurDb)
                                                    eell.Layer = ent_cijevi.Layer
                                                    acBlkTblRec.AppendEntity(eell)
                                                    acTrans.AddNewlyCreatedDBObject(eell, True)
                                                End If
                                            Else
                                                Dim linija_cijeviK As Line
                                                ' Runs from the installation's level down to the
                                                ' terrain point, on the installation's own layer.
                                                linija_cijeviK = New Line(New Teigha.Geometry.Point3d(tocka_okna_offset.X, pozicija_presjeka.Y + visina_cijevi_pr - pos, 0), tocka_okna_offset)
                                                linija_cijeviK.SetDatabaseDefaults(acCurDb)
                                                linija_cijeviK.Layer = linija_ce.Layer
                                                acBlkTblRec.AppendEntity(linija_cijeviK)
                                                acTrans.AddNewlyCreatedDBObject(linija_cijeviK, True)
                                            End If

                                            Dim linija_okc As Line
                                            ' Guide line from the base up to terrain. For
                                            ' installations above terrain the vertical line drawn
                                            ' above continues it.
                                            linija_okc = New Line(New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y, 0), tocka_okna_offset)
                                            linija_okc.SetDatabaseDefaults(acCurDb)
                                            linija_okc.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_okc)
                                            acTrans.AddNewlyCreatedDBObject(linija_okc, True)

                                            Dim tekstDN As DBText
                                            Dim tekstDN_kota As DBText
                                            Dim tekstDNnivelete As DBText

                                            tekstDN = New DBText
                                            tekstDN.SetDatabaseDefaults(acCurDb)
                                            tekstDN.VerticalMode = TextVerticalMode.TextVerticalMid
                                            tekstDN.HorizontalMode = TextHorizontalMode.TextLeft
                                            ' At or below terrain the label sits 0.3 above the
                                            ' terrain point. Above terrain it sits 0.3 above the
                                            ' installation level.
                                            If visina_cijevi_r >= visina_cijevi_pr Then
                                                tekstDN.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_okna_offset.X, tocka_okna_offset.Y + 0.3, 0)
                                            Else
                                                tekstDN.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_okna_offset.X, pozicija_presjeka.Y + visina_cijevi_pr - pos + 0.3, 0)
                                            End If
                                            tekstDN.Rotation = kut90
                                            tekstDN.Height = 0.2
                                            tekstDN.WidthFactor = 0.8
                                            ' Same label rules as for installation lines,
                                            ' including the CP_INST_ override below.
                                            tekstDN.TextString = "DN" & Rezultat_string
                                            If promjer_cijevi_v = 0 Then
                                                tekstDN.TextString = linija_ce.Layer
                                            End If
                                            If Left(linija_ce.Layer, 8) = "CP_INST_" Then
                                                If promjer_cijevi_v <> 0 Then
                                                    tekstDN.TextString = (Mid(linija_ce.Layer, 9) & " DN" & Rezultat_string)
                                                Else
                                                    tekstDN.TextString = (Mid(linija_ce.Layer, 9))
                                                End If
                                            End If

                                            ' The label takes the polyline's layer.
                                            tekstDN.Layer = ent_cijevi.Layer
                                            acBlkTblRec.AppendEntity(tekstDN)
                                            acTrans.AddNewlyCreatedDBObject(tekstDN, True)

                                            Dim antiDN, visina_cijevi_POV As String
                                            visina_cijevi_POV = "0"
                                            antiDN = "0"
                                            Dim eeW, eeW1, Zd_pix, zd_pam As Double
                                            ' Offset of the axis crossing from the first picked
                                            ' point, rounded to 0.01.
                                            eeW = Math.Pow(Pocetna_tocka.X - tocka_presjeka_1.X, 2)
                                            eeW1 = Math.Pow(Pocetna_tocka.Y - tocka_presjeka_1.Y, 2)
                                            zd_pam = Math.Sqrt(eeW + eeW1)
                                            Zd_pix = Math.Round(zd_pam, 2)

                                            Dim distanca_pres As Double
                                            ' Signed offset as for pipes, with dy_lijeva as the
                                            ' crossing's distance.
                                            distanca_pres = dy_lijeva - Zd_pix
                                            Dim distanca_dec As Decimal
                                            distanca_dec = distanca_pres
                                            Dim tekstd As DBText

                                            tekstd = New DBText
                                            tekstd.SetDatabaseDefaults(acCurDb)
                                            tekstd.VerticalMode = TextVerticalMode.TextBottom
                                            tekstd.HorizontalMode = TextHorizontalMode.TextMid
                                            ' The offset row value sits 0.2 to one side of the
                                            ' guide line.
                                            tekstd.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_okna_offset.X - 0.2, pozicija_presjeka.Y - 0.75, 0)
                                            tekstd.Rotation = kut90
                                            tekstd.Height = 0.2
                                            tekstd.WidthFactor = 0.8
                                            tekstd.TextString = Format(distanca_dec, "0.00") & "m"
                                            tekstd.Layer = ent_cijevi.Layer
                                            acBlkTblRec.AppendEntity(tekstd)
                                            acTrans.AddNewlyCreatedDBObject(tekstd, True)
                                            ' Rounded before both the terrain row and the
                                            ' comparison below.
                                            visina_cijevi_r = Math.Round(visina_cijevi_r, 2)
                                            tekstDN_kota = New DBText
                                            tekstDN_kota.SetDatabaseDefaults(acCurDb)
                                            tekstDN_kota.VerticalMode = TextVerticalMode.TextBottom
                                            tekstDN_kota.HorizontalMode = TextHorizontalMode.TextMid
                                            tekstDN_kota.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_okna_offset.X - 0.2, pozicija_presjeka.Y - 0.75 - 1.5, 0)
                                            tekstDN_kota.Rotation = kut90
                                            tekstDN_kota.Height = 0.2
                                            tekstDN_kota.WidthFactor = 0.8
                                            ' KOTA TERENA row for this polyline installation.
                                            tekstDN_kota.TextString = Format((visina_cijevi_r), "0.00")
                                            tekstDN_kota.Layer = ent_cijevi.Layer
                                            acBlkTblRec.AppendEntity(tekstDN_kota)
                                            acTrans.AddNewlyCreatedDBObject(tekstDN_kota, True)
                                            ' Rounded so the comparison below uses two-place
                                            ' values on both sides.
                                            visina_cijevi_pr = Math.Round(visina_cijevi_pr, 2)
                                            ' The level row is filled only when the rounded level
                                            ' is strictly below the rounded terrain. A level equal
                                            ' to the terrain still gets its circle but no KOTA
                                            ' NIVELETE value.
                                            If visina_cijevi_r > visina_cijevi_pr Then
                                                tekstDNnivelete = New DBText
                                                tekstDNnivelete.SetDatabaseDefaults(acCurDb)
                                                tekstDNnivelete.VerticalMode = TextVerticalMode.TextBottom
                                                tekstDNnivelete.HorizontalMode = TextHorizontalMode.TextMid
                                                tekstDNnivelete.AlignmentPoint = New Teigha.Geometry.Point3d(tocka_okna_offset.X - 0.2, pozicija_presjeka.Y - 0.75 - 3, 0)
                                                tekstDNnivelete.Rotation = kut90
                                                tekstDNnivelete.Height = 0.2
                                                tekstDNnivelete.WidthFactor = 0.8
                                                tekstDNnivelete.TextString = Format((visina_cijevi_pr), "0.00")
                                                tekstDNnivelete.Layer = ent_cijevi.Layer
                                                acBlkTblRec.AppendEntity(tekstDNnivelete)
                                                acTrans.AddNewlyCreatedDBObject(tekstDNnivelete, True)
                                            End If

                                            ' Same three stacked segments as for installation
                                            ' lines.
                                            linija_okc = New Line(New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y, 0), New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y - 1.5, 0))
                                            linija_okc.SetDatabaseDefaults(acCurDb)
                                            linija_okc.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_okc)
                                            acTrans.AddNewlyCreatedDBObject(linija_okc, True)

                                            linija_okc = New Line(New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y - 1.5, 0), New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y - 3, 0))
                                            linija_okc.SetDatabaseDefaults(acCurDb)
                                            linija_okc.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_okc)
                                            acTrans.AddNewlyCreatedDBObject(linija_okc, True)

                                            linija_okc = New Line(New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y - 3, 0), New Teigha.Geometry.Point3d(tocka_okna_pr.X, pozicija_presjeka.Y - 4.5, 0))
                                            linija_okc.SetDatabaseDefaults(acCurDb)
                                            linija_okc.ColorIndex = 8
                                            acBlkTblRec.AppendEntity(linija_okc)
                                            acTrans.AddNewlyCreatedDBObject(linija_okc, True)
                                        End If
                                    Next
                                    ' Commits the section geometry into the outer transaction. It
                                    ' becomes permanent only with the acTransOsi commit.
                                    acTrans.Commit()
                                    ' The transaction is disposed right after its commit, before
                                    ' the End Using.
                                    acTrans.Dispose()
                                End Using
                            End If
                        End If
                        ' The only point at which the run's drawing changes are kept.
                        acTransOsi.Commit()
                        ' Disposed right after the commit. The Using block ends at the next line.
                        acTransOsi.Dispose()
                    End Using
                ' Cancelling the zero-station pick ends the command with nothing changed.
                Case PromptStatus.Cancel
                    Return
                ' An error on the zero-station pick also ends the command without drawing.
                Case PromptStatus.Error
                    Return
            End Select
            ' Reached after one pass. Only the GoTo back to the label repeats the zero-station
            ' pick.
            Exit While

        End While

    End Sub

End Module
